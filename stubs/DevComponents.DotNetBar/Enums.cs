// Stand-in for DotNetBar (DevComponents.DotNetBar): the enums, with the member names the project uses (plus the
// "none" default where the stand-in's behaviour needs one).
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// Each enum holds only some of DotNetBar's members, so a member's number here need not match
    /// the library's, and these values should be stored or compared by name.
    /// </summary>
    public enum eDotNetBarStyle { Office2000, Office2003, Office2007, Office2010, Windows7, VS2010, OfficeMobile2014, StyleManagerControlled }
    public enum eStyle { Office2010Silver, Office2010Blue, Office2010Black, Office2013, OfficeMobile2014, Office2016 }
    public enum eButtonColor { OrangeWithBackground, BlueWithBackground, Magenta, BlueOrb, Office2007WithBackground, Flat }
    public enum eButtonStyle { Default, ImageAndText }
    public enum eImagePosition { Left, Right, Top }
    public enum eItemAlignment { Near, Far }
    public enum eButtonImageListSelection { Medium, MediumImages }
    public enum eButtonTextAlignment { Center, Left }
    public enum eCheckBoxStyle { CheckBox, RadioButton }
    public enum eCheckBoxPosition { Left }
    public enum eCornerType { Square }
    public enum eBorderType { None, SingleLine, Sunken }
    public enum eBorderSide { None = 0, All = 15 }
    public enum eBarType { StatusBar }
    public enum eGrabHandleStyle { ResizeHandle }
    public enum eOrientation { Horizontal, Vertical }
    public enum eDockSide { None, Document }
    public enum eTabStripAlignment { Top }
    public enum eSuperTabStyle { Office2007 }
    public enum eSplitterStyle { Office2007, Office2010, Mozilla }
    public enum eColorSchemePart
    {
        BarBackground, BarBackground2, BarDockedBackground, BarDockedBorder, BarItemImageSeparator, BarSeparatorBorderLight,
        ButtonSplitHoverBackground, ButtonSplitHoverBackground2, ItemBackground, ItemBorder, ItemHotPressedBackground, ItemHotPressedBackground2,
        ItemPressedBackground, ItemPressedBackground2, ItemText, ItemTextAccelerator, PanelBackground, PanelBackground2, PanelBorder, PanelText,
        SplitterBackground, SplitterBackground2
    }
    public enum eCircularProgressType { Dot }
    public enum eBallonStyle { Office2007Alert }
    public enum eAlertAnimation { TopToBottom }
    public enum eTooltipColor { Yellow, Lemon }

    /// <summary>Keyboard shortcuts; each value is the matching Keys value, so a Keys value casts to it.</summary>
    public enum eShortcut
    {
        None = 0,
        F1 = Keys.F1, F2 = Keys.F2,
        Del = Keys.Delete, Ins = Keys.Insert,
        CtrlA = Keys.Control | Keys.A, CtrlC = Keys.Control | Keys.C, CtrlI = Keys.Control | Keys.I, CtrlV = Keys.Control | Keys.V,
        CtrlX = Keys.Control | Keys.X, CtrlY = Keys.Control | Keys.Y, CtrlZ = Keys.Control | Keys.Z, CtrlDel = Keys.Control | Keys.Delete,
        CtrlShiftC = Keys.Control | Keys.Shift | Keys.C,
        ShiftDel = Keys.Shift | Keys.Delete, ShiftIns = Keys.Shift | Keys.Insert
    }
}
