// Stand-in for the ComponentOne C1FlexGrid library (C1.Win.C1FlexGrid): the enums the project names.
using System;

namespace C1.Win.C1FlexGrid
{
    public enum AllowSortingEnum { None, SingleColumn, MultiColumn }
    public enum AllowDraggingEnum { None, Rows }
    /// <summary>
    /// Only three members, with no None, unlike the library's AllowMergingEnum, which also has None
    /// and Free.
    /// </summary>
    [Flags] public enum AllowMergingEnum { RestrictRows = 2, RestrictCols = 4, FixedOnly = 8 }
    public enum SelectionModeEnum { Default, Cell, CellRange, Row, ListBox }
    public enum FocusRectEnum { None, Light }
    public enum ShowButtonsEnum { WithFocus, Always }
    public enum ShowSortPositionEnum { Top }
    public enum KeyActionEnum { None, MoveDown }
    public enum HighLightEnum { Always, Never }
    [Flags] public enum EditFlags { All = 0xFFFF }
    [Flags] public enum ClearFlags { Content = 1, Style = 2, UserData = 4, All = 7 }
    [Flags] public enum SortFlags { Ascending = 1, Descending = 2 }
    public enum NodeTypeEnum { Parent, FirstChild, LastChild, FirstSibling, NextSibling, PreviousSibling }
    public enum BorderStyleEnum { None, Flat }
    public enum BorderDirEnum { Both, Horizontal, Vertical }
    public enum TextAlignEnum { LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom, RightTop, RightCenter, RightBottom, GeneralTop, GeneralCenter, GeneralBottom }
    public enum ImageAlignEnum { LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom, RightTop, RightCenter, RightBottom }
}

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
    /// <summary>Border of the whole grid control.</summary>
    public enum BorderStyleEnum { None, FixedSingle, Fixed3D }
}

namespace C1.Util.Localization
{
    [Flags] public enum Language { English = 1, German = 2, French = 4, Russian = 8 }
}
