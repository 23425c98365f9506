using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.PartEditor
{
  public enum EDIT_MODE
  {
    //for querying
    EMPTY = -1,
    //no changes possible, display mode
    EDIT_NONE = 0,
    EDIT_DATA = 1, EM_EDIT = 2, eMProperties = 3,
    /// <summary>
    /// Values rise with permission, so a mode can be compared numerically against another.
    /// </summary>
    EDIT_NONGEN = 5, //for some of the attributes
    EDIT_VAL = 8, EDIT_XLATE = 9,
    EDIT_FILEPROPS = 10, //for some of the attributes
    EDIT_STREAMS = 11, EM_UPDATING = 12, ENG_START = 13, EDIT_REPLACING = 14,
    EDIT_SMAP_NOCHAR = 15,
    PROP_CHANGE = 16, EDIT_SMAP_EDITEMPTY = 17, PM_MODULE = 18, EDIT_FULL = 19,
    EDIT_ALL = 20
  }

  public enum EDIT_RESULT
  {
    /// <summary>
    /// Failure and no-change are negative, so a positive result means something changed.
    /// </summary>
    NO_CHANGE = -1, FAILED = -2, ABORT = -3, VAL_CHANGE = 1, NEW_CAT = 2
  }
}
