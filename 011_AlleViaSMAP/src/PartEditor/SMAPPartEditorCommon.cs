using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.PartEditor
{
  public enum EDIT_MODE
  {
    //for querying
    EMPTY = -1,
    //no changes possible, display mode
    READ_ONLY = 0,
    /// <summary>
    /// Values rise with permission, so a mode can be compared numerically against another.
    /// </summary>
    EDIT_NONGEN = 5, //for some of the attributes
    EDIT_FILEPROPS = 10, //for some of the attributes
    EDIT_SMAP_NOCHAR = 15,
    EDIT_ALL = 20
  }

  public enum EDIT_RESULT
  {
    /// <summary>
    /// Failure and no-change are negative, so a positive result means something changed.
    /// </summary>
    NO_CHANGE = -1, FAILED = -2, VAL_CHANGE = 1, NEW_CAT = 2
  }
}
