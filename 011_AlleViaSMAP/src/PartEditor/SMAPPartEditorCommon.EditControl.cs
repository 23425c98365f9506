using System;
using System.Linq;

using AD = System.Windows.Forms;

using AlleVia.SMAP.Base;


namespace AlleVia.SMAP.PartEditor
{
  [Flags]
  public enum PART_TYPE
  {
    /// <summary>
    /// Every category includes the SMAP bit 1, so testing that bit matches any non-NONE value.
    /// </summary>
    NONE=0,
    SMAP=1,
    PIPING= 2+1,
    FASTENER_SYSTEM=4+1,
    FRAME_PROFILE=8+1,
    /// <summary>
    /// Validated variants add 128 plus their own bit, e.g. VAL_PIPING = 256+128+2+1 = 387.
    /// </summary>
    VAL_SMAP=128+1,
    VAL_PIPING=256+128+2+1,
    VAL_FASTENER_SYSTEM=512+128+4+1,
    VAL_FRAME_PROFILE=1024+128+8+1,
    SMAP_SW=2048+1,
    SMAP_SWTABLE=4096+1,
    SMAP_SW_ONEPART=8192+1,
    /// <summary>
    /// ANY is 15, the four base bits only, so it excludes the validated bits.
    /// </summary>
    ANY=15
  }

  /// <summary>
  /// controls pass to I_EditControl are valid variable sources
  /// type to return might be deduced from control
  /// linking:
  /// data access class -> edit controls -> edit form
  /// </summary>
  public interface I_EditControl
  {
    /// <summary>
    /// Read by Validate, LoadData and SaveData, so assign it before calling them.
    /// </summary>
    EditReport Report { set; get; }
    void SetMode(EDIT_MODE em, PART_TYPE pt);
    /// <summary>
    /// populate from UI
    /// </summary>
    /// <param name="pt">Piping- some data stays fixed(can be disabled)</param>
    /// <returns>true if all ok</returns>
    bool Validate(PART_TYPE pt, LogMan lm);
    void UpdateView();
    /// <summary>
    /// collect data from data source, populate to UI
    /// </summary>
    void LoadData();
    void SaveData();
    /// <summary>
    /// void cluttering the form and controls with fields which dont
    /// exist on this form
    /// </summary>
    bool ReloadOnSwitch { get; }

    /// <summary>
    /// Call only when CanShowInfo returns true.
    /// </summary>
    void ShowInfo();
    bool CanShowInfo();
  }
}
