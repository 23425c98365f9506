/*
 * Shows a report's property rows in an editable grid, filtered to a fixed set of property classes
 * and kept in a stable order. When the grid is built, it collects standard characteristic names
 * per supported language from the file set and the database into keyed lists and pipe-separated
 * combo strings. Selecting a row records its `_idProp`, raises `ActRowChange` and `PropSelected`,
 * and loads the unit and name combos that fit the row's class. `OnEnterCell` re-attaches
 * `OnBeforeEdit`, which decides whether a cell may be edited. `OnAfterEdit` validates or undoes
 * the change, then writes back through the report and restyles the rows.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Text;
using System.Windows.Forms;
using System.Data;
using C1.Win.C1FlexGrid;
using Microsoft.VisualBasic;
using System.Drawing;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.Common;
using AlleVia.Common.Streams;

namespace AlleVia.SMAP.BulkPartAdder {
	public class EditPropGrid : C1.Win.C1FlexGrid.C1FlexGrid, I_SingleLangConsumer {
		#region members
		private System.ComponentModel.IContainer components;
		protected SingleLangEditReport er;
		protected int m_nVisCols;

		/// <summary>
		/// Both collections are keyed by `lang.ToString()`. The first holds a `SortedList` from
		/// characteristic key to `I_Property`; the second holds the same keys joined as a combo
		/// string such as "|A (u)|B (u)|".
		/// </summary>
		protected Collection colDefCharsList = new Collection();
		protected Collection colDefCharsStr = new Collection();

		/// <summary>
		/// This is -1 when no row is selected or the row's `_idProp` can't be read, and
		/// `SelectedProp` then returns null.
		/// </summary>
		private int m_SelectedID = -1;
		/// <summary>
		/// These hold the cell values captured in `OnBeforeEdit`, so that `OnAfterEdit` can put
		/// them back when an edit is rejected.
		/// </summary>
		private string strLastPropName = "";
		private string prevVariable = "";
		#endregion

		#region events
		public delegate void ActRowChangeEventHandler(int rowOld, int rowNew);
		public delegate void PropSelectedEventHandler(PROP_CLASS nPropClass);

		public event ActRowChangeEventHandler ActRowChange;
		public event PropSelectedEventHandler PropSelected;
		#endregion

		#region construction - destruction
		/// <summary>
		/// c'tor
		/// </summary>
		public EditPropGrid() {
			// event handlers
			this.EnterCell += new EventHandler(this.OnEnterCell);
			
			InitializeComponent();

			// Scales the minimum row height by the vertical screen ratio.
			this.Rows.MinSize = (int)(15d * Base.Utils.GetScreenRatioY2());

			// A failure while adding styles is ignored, so the grid is still built with its
			// default styles.
			try {
				Base.Controls.Utils.AddGridStyles(this);
			}
			catch(Exception) { }
			// Runs a database read while the control is being built.
			fillCharComboStrings();
	}

		public static string GetCharKey(I_Property p) {
			return EditPropGrid.GetCharKey(p.Name, UnitMan.UnitClassToString(p.UnitClass), p.SmapType);
		}

		/// <summary>
		/// Builds the text used both as a combo entry and as a lookup key. For example, name "W"
		/// with unit class "U" gives "W (U)" for SMAP, and "W (U, " plus the localized
		/// "strVariable" text plus ")" for SMAPVAR. Names ending in "_dia", and classes not listed
		/// here, give the bare name.
		/// </summary>
		public static string GetCharKey(string pName, string pUnitClass, PROP_CLASS pSmapType) {
			string sKey = pName;

				//add the unit info to the list
			if (!sKey.EndsWith("_dia")) {
				switch (pSmapType) {
					case PROP_CLASS.PROP_NONE:
					case PROP_CLASS.PROP_SAP:
					case PROP_CLASS.SMAP: {
						sKey += " (" + pUnitClass + ")";
						break;
					}
					case PROP_CLASS.SMAPVAR: {
						sKey += " (" + pUnitClass + ", " + LocalLRS.GetStr("strVariable") + ")";
						break;
					}
					case PROP_CLASS.PROP_PARM: {
						sKey += " (" + pUnitClass + ", " + LocalLRS.GetStr("strInterval") + ")";
						break;
					}
				}
			}
			return sKey;
		}

		/// <summary>
		/// The file set comes first: a database property is added only when its ID is not already
		/// present.
		/// </summary>
		private void fillCharComboStrings() {
			PropsDict charsFromFile = DefCharSet.GetAllDefChars();

			//add chars from database
			// get all props from DB
			PropsDict moreProps = new PropsDict();
			Base.DB.DBProp.ReadAllProperties(moreProps);
			foreach (DictionaryEntry de in moreProps) {
				I_Property dbProp = (I_Property)de.Value;
				if (!charsFromFile.Contains(dbProp.ID)) {
					charsFromFile.Add(dbProp);
				}
			}

			
			// for each supported lang
			foreach (Language lang in Settings.SupportedLanguages) {
				// fill collections str and list
				StringBuilder colStr = new StringBuilder("|");
				SortedList colList = new SortedList();
				foreach (DictionaryEntry de in charsFromFile) {
					I_Property p = (I_Property) de.Value;
					// Only SMAP, PROP_PARM and SMAPVAR properties become standard characteristics.
					// When two of them produce the same key, the first one enumerated is kept.
					if (p.SmapType == PROP_CLASS.SMAP || p.SmapType == PROP_CLASS.PROP_PARM
						|| p.SmapType == PROP_CLASS.SMAPVAR) {
						((I_MultiLang)p).Lang = lang;
						string sKey = GetCharKey(p);
						if (!colList.Contains(sKey)) {
							colList.Add(sKey,p);
						}
					}
				}
				foreach (DictionaryEntry de in colList) {
					// The `SortedList` enumerates in key order, so the combo entries come out
					// sorted.
					colStr.AppendFormat("{0}|", Convert.ToString(de.Key));
				}
				colDefCharsList.Add(colList,lang.ToString());
				colDefCharsStr.Add(colStr.ToString(),lang.ToString());
			}
		}

		private void InitializeComponent() {
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			// 
			// mPropGrid
			// 
			this.BackColor = System.Drawing.SystemColors.Window;
			this.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
			this.ColumnInfo = "2,0,0,0,0,90,Columns:0{Width:122;}\t1{Width:124;}\t";
			this.ExtendLastCol = true;
			this.ForeColor = System.Drawing.SystemColors.WindowText;
			this.Rows.Count = 1;
			this.Size = new System.Drawing.Size(452, 253);
			this.Styles = new C1.Win.C1FlexGrid.CellStyleCollection("Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Bo" +
			"th;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tSearch{BackColor:" +
			"Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tEmptyArea{BackCol" +
			"or:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;" +
			"ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtota" +
			"l1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkD" +
			"ark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSub" +
			"total4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDa" +
			"rkDark;ForeColor:White;}\t");
			this.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
			this.AllowAddNew = false;
			this.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell;
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
		}
		#endregion

		#region control events
		/// <summary>
		/// manually launches selection change events since cell focus is not visible
		/// </summary>
		/// <param name="e"></param>
		protected override void OnAfterRowColChange(RangeEventArgs e) {
			base.OnAfterRowColChange (e);
			// A row below 1 is the fixed header, so no selection handling is done for it.
			if (e.NewRange.r1 < 1) {
				return;
			}
			try {
				m_SelectedID = Convert.ToInt32(this.Rows[e.NewRange.r1]["_idProp"]);
			}
			catch (System.Exception){
				m_SelectedID = -1;
			}
			if (ActRowChange != null) {
				ActRowChange(e.OldRange.r1,e.NewRange.r1);
			}

			//set availabe units and chars
			try{
				// If nothing is selected, `SelectedProp` is null and the exception is caught
				// below. In that case the combos keep their previous lists and `PropSelected` is
				// not raised.
				PROP_CLASS nPropClass = (PROP_CLASS)((short)this.SelectedProp._nPropClass);
				switch (nPropClass) {
					case PROP_CLASS.SMAP:
					case PROP_CLASS.SMAPVAR:
					case PROP_CLASS.PROP_PARM: {
						Cols["strUnitClass"].ComboList = UnitMan.AllUnitClassStrings();
						UNIT_CLASS unitclass = UnitMan.UnitClassFromString(SelectedProp.strUnitClass);
						Cols["strUnit"].ComboList = UnitMan.AllUnitStrings(unitclass);

						// Standard names are offered only for characteristic classes, and only in
						// the report's language.
						Cols["strName"].ComboList = Convert.ToString(colDefCharsStr[er.Lang.ToString()]);
						break;
					}
					case PROP_CLASS.PROP_ULIMIT:
					// For limit rows the unit class combo is left unchanged; only the unit and
					// name combos are set.
					case PROP_CLASS.PROP_MLIMIT: {
						UNIT_CLASS unitclass = UnitMan.UnitClassFromString(SelectedProp.strUnitClass);
						Cols["strUnit"].ComboList = UnitMan.AllUnitStrings(unitclass);

						Cols["strName"].ComboList = "";
						break;
					}
					default: {
						Cols["strUnitClass"].ComboList = "";
						Cols["strUnit"].ComboList = "";

						Cols["strName"].ComboList = "";
						break;
					}
				}

				//notitfy parent
				if (this.Focused) {
					if (PropSelected != null) {
						PropSelected(nPropClass);
					}
				}
				else {
					if (PropSelected != null) {
						PropSelected(PROP_CLASS.PROP_NONE);
					}
				}
			}
			catch (Exception){
				return;
			}
		}
		#endregion
 
		#region properties
		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual SingleLangEditReport Report {
			get {
				return er;
			}

			set {
				er = value;
				// Rebinds now, and again whenever the report raises `PropsChanged`.
				er.PropsChanged += new SingleLangEditReport.PropsChangedEventHandler(this.RebindReport);
				RebindReport();
			}
		}
		#endregion

		#region methods
		public void RebindReport() {
			this.Redraw = false;

			DataView my = new DataView(er.Props);
			// Builds a filter that keeps rows of the classes SMAP, PROP_PARM, SMAPVAR, PROP_DEF,
			// PROP_ULIMIT and PROP_MLIMIT.
			my.RowFilter = "_nPropClass = " + ((short)PROP_CLASS.SMAP).ToString() + " OR _nPropClass = " + ((short)PROP_CLASS.PROP_PARM).ToString()
				+ " OR _nPropClass = " + ((short)PROP_CLASS.SMAPVAR).ToString()
				+ " OR _nPropClass = " + ((short)PROP_CLASS.PROP_DEF).ToString()
				+ " OR _nPropClass = " + ((short)PROP_CLASS.PROP_ULIMIT).ToString()
				+ " OR _nPropClass = " + ((short)PROP_CLASS.PROP_MLIMIT).ToString();

			this.DataSource = my;

			// Freezes the order by writing each row's position into `_nSort` and then sorting on
			// that column. For example, two SMAP rows with ids 7 and 3 get `_nSort` 1 and 0, so
			// later edits to other columns don't move them.
			my.Sort = "_nPropClass,_idProp";
			for (int i = 0; i <= my.Count-1; i++) {
				my[i].Row["_nSort"] = i;
			}
			my.Sort = "_nSort";

			SetGrid();
			this.Redraw = true;
		}

		/// <summary>
		/// `onPrev` is not read, and the result is always true.
		/// </summary>
		public bool UpdateReport(bool onPrev) {
			er.UpdateProps(false);
			return true;
		}

		protected virtual void SetGrid() {
			m_nVisCols = 0;
			foreach (Column col in Cols) {
				// Columns whose names contain '_' are internal (`_idProp`, `_nPropClass`,
				// `_nSort`) and are hidden. Visible columns take their captions from the
				// resources, looked up by column name.
				col.Visible = (col.Name.IndexOf('_') < 0);
				if (col.Visible) {
					col.Caption = LocalLRS.GetStr(col.Name);
					m_nVisCols++;
				}
			}
			UpdateView();
		}

		public virtual void UpdateView() {
			//adjust styles
			if (this.DataSource != null) {
				foreach (Row row in this.Rows) {
					if (row.Index >= this.Rows.Fixed) {
						try {
							// Picks a style named after the row's class in upper case, for example
							// "SMAP". If this fails, the row keeps the style it has, or falls back
							// to Normal when it has none.
							row.Style = (Styles[((PROP_CLASS)((short)(int)row["_nPropClass"])).ToString().ToUpper()]);
						}
						catch (Exception) {
							if (row.Style == null) {
								row.Style = this.Styles.Normal;
							}
						}
					}
				}
			}
			this.OnResize(new EventArgs());
		}

		protected override void OnResize(EventArgs e) {
			base.OnResize(e);
		}
		#endregion

		#region access
		public SingleLangEditSet.PropsRow SelectedProp {
			get {
				if (m_SelectedID < 0) {
					return null;
				}
				// Looks the row up by id on every access, so the result is null if the row is
				// gone.
				return er.Props.FindBy_idProp(m_SelectedID);
			}
		}
		#endregion

		#region control events
		protected override void OnAfterEdit(RowColEventArgs e) {
			base.OnAfterEdit(e);

			try {
				// Each rejected edit restores the previous value. `UpdateProps` and `UpdateView`
				// still run after the switch, even when an exception was logged.
				string colName = Cols[e.Col].Name;
				switch (colName) {
						//only one row with this name must be present
					case "strName": {
						string sName = Convert.ToString(Rows[e.Row]["strName"]);
						if (sName.Length == 0) {
							Rows[e.Row][e.Col] = strLastPropName;
							break;
						}

						//check custom name
						if (!PropMan.CheckCustomName(sName,BulkPartApp.lm)) {
							Rows[e.Row][e.Col] = strLastPropName;
							break;
						}

						//duplicate check
						bool bFoundDup = false;
						// A duplicate is a row other than this one with the same name and the same
						// class; the same name under a different class is allowed.
						for (int i = 0; i <= Rows.Count-1; i++) {
							if (i != e.Row && Convert.ToString(Rows[i]["strName"]) == sName 
								&& Convert.ToInt32(Rows[e.Row]["_nPropClass"]) == Convert.ToInt32(Rows[i]["_nPropClass"])) {
								bFoundDup = true;
								break;
							}
						}
						if (bFoundDup) {
							BulkPartApp.lm.Log(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaDuplicatePropName", "#<bpaDuplicatePropName>"] + "\r\n\r\n'" + sName + "'",MsgBoxStyle.Exclamation,LogMan.LOG_MODE.ALL);
							Rows[e.Row][e.Col] = strLastPropName;
							break;
						}

						//standard chars
						PROP_CLASS nPropClass = (PROP_CLASS)((short)SelectedProp._nPropClass);
						switch (nPropClass) {
							case PROP_CLASS.SMAP:
							case PROP_CLASS.SMAPVAR:
							case PROP_CLASS.PROP_PARM: {
								Collection col = this.colDefCharsList;
								SortedList slDefChars = (SortedList)col[er.Lang.ToString()];
								if (!slDefChars.Contains(sName)) {
									break;
								}
								er.DataSource.SetProp(SelectedProp._idProp,(I_Property) slDefChars[sName]);
								break;
							}
						}
						break;
					}
					case "strVariable":	{
						// The variable is checked only for standard characteristics. SMAPVAR must
						// keep a non-empty value, and every other class must keep an empty one.
						if (!IsStandardChar(SelectedProp)) {
							break;
						}
						string val = Convert.ToString(Rows[e.Row]["strVariable"]);
						switch((short)SelectedProp._nPropClass) {
							case (short)PROP_CLASS.SMAPVAR: {
								e.Cancel = (val.Length == 0);
								if (e.Cancel) {
									Rows[e.Row]["strVariable"] = prevVariable;
								}
								break;
							}
							default: {
								e.Cancel = (val.Length > 0);
								if (e.Cancel) {
									Rows[e.Row]["strVariable"] = "";
								}
								break;
							}
						}
						break;
					}
					case "strUnitClass": {
						UNIT_CLASS unitclass = UnitMan.UnitClassFromString(Convert.ToString(Rows[e.Row]["strUnitClass"]));
						//unit factor, combo box is set 
						Rows[e.Row]["strUnit"] = UnitMan.UnitToString(unitclass,UNIT.STANDARD);
						break;
					}
					case "strUnit": {//set the unit
						string val = Convert.ToString(Rows[e.Row]["strUnit"]);
						// "IN" in any case is stored as the inch sign.
						if (val.ToUpper() == "IN") {
							val = "\"";
						}
						this[e.Row,e.Col] = val;
						break;
					}
				}
			}
			catch (Exception ex){
				BulkPartApp.lm.Log(ex,LogMan.LOG_MODE.ALL);
			}
			Report.UpdateProps(false);
			UpdateView();
		}

		/// <summary>
		/// On a right click, a synthetic left press is sent first so the cell under the pointer is
		/// selected; then the original event goes through.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e) {
			if (e.Button == MouseButtons.Right){
				MouseEventArgs me = new MouseEventArgs(MouseButtons.Left,e.Clicks,e.X,e.Y,e.Delta);
				base.OnMouseDown(me);
			}
			base.OnMouseDown(e);
		}

		public void ClickLeft(MouseEventArgs e) {
			MouseEventArgs newEv = new MouseEventArgs(MouseButtons.Left,e.Clicks,e.X,e.Y,e.Delta);
			this.OnMouseDown(newEv);
		}
		#endregion

		#region utilities
		private bool IsStandardChar(SingleLangEditSet.PropsRow pr) {
			if (pr == null || pr.strName.Length == 0) {
				return false;
			}

			// Relies on the name combo that `OnAfterRowColChange` set for the current row.
			return Cols["strName"].ComboList.Contains(EditPropGrid.GetCharKey(pr.strName,pr.strUnitClass,(PROP_CLASS)(int)((short)pr._nPropClass)));
		}

		private void OnBeforeEdit(object sender, RowColEventArgs e) {
			// The handler detaches itself at once, and `OnEnterCell` attaches it again, so it runs
			// at most once per cell entry.
			BeforeEdit -= new RowColEventHandler(this.OnBeforeEdit);

			try {
				string colName = Cols[e.Col].Name;
				switch (colName) {
					case "strName":
					case "strUnitClass": {
						strLastPropName = Convert.ToString(Rows[e.Row][e.Col]);
						// Characteristic rows are locked when they are original or standard,
						// PROP_DEF rows are always editable, and all other classes are locked.
						PROP_CLASS nPropClass = (PROP_CLASS)((short)SelectedProp._nPropClass);
						switch (nPropClass) {
							case PROP_CLASS.SMAP:
							case PROP_CLASS.SMAPVAR:
							case PROP_CLASS.PROP_PARM: {
								e.Cancel = SelectedProp._bOriginal || IsStandardChar(SelectedProp);
								break;
							}
							case PROP_CLASS.PROP_DEF: {
								e.Cancel = false;
								break;
							}
							default: {
								e.Cancel = true;
								break;
							}
						}
						break;
					}
					case "strVariable": {
						PROP_CLASS nPropClass = (PROP_CLASS)((short)SelectedProp._nPropClass);
						switch (nPropClass) {
							case PROP_CLASS.SMAPVAR: {
								// A SMAPVAR variable may be edited only while
								// `Report.CheckMyCatVer()` returns true.
								e.Cancel = !Report.CheckMyCatVer();
								break;
							}
							case PROP_CLASS.PROP_PARM:
							case PROP_CLASS.SMAP: {
								if (SelectedProp._bOriginal) {
									e.Cancel = true;
									break;
								}
								e.Cancel = IsStandardChar(SelectedProp);
								break;
							}
							default: {
								e.Cancel = true;
								break;
							}
						}
						prevVariable = Convert.ToString(Rows[e.Row][e.Col]);
						break;
					}
					case "strUnit": {
						PROP_CLASS nPropClass = (PROP_CLASS)((short)SelectedProp._nPropClass);
						switch (nPropClass) {
							case PROP_CLASS.SMAP:
							case PROP_CLASS.SMAPVAR:
							case PROP_CLASS.PROP_PARM: {
								if (SelectedProp._bOriginal) {
									//no changes
									e.Cancel = true;
									break;
								}
								// LENTEXT has no unit list, so the combo is cleared and free text
								// is allowed.
								if (SelectedProp.strUnitClass == UnitMan.UnitClassToString(UNIT_CLASS.LENTEXT)) {
									Cols["strUnit"].ComboList = "";
									break;
								}
								UNIT_CLASS unitclass = UnitMan.UnitClassFromString(SelectedProp.strUnitClass);
								Cols["strUnit"].ComboList = UnitMan.AllUnitStrings(unitclass);
								//only one unit -> no change
								if (UnitMan.AllUnits(unitclass).Count < 2) {
									e.Cancel = true;
								}
								break;
							}
							case PROP_CLASS.PROP_ULIMIT:
							case PROP_CLASS.PROP_MLIMIT: {
								e.Cancel = false;
								break;
							}
							default: {
								Cols["strUnit"].ComboList = "";
								e.Cancel = true;
								break;
							}
						}
						break;
					}
				}
			}
			catch (Exception){
			}
			if (e.Cancel) {
				// On cancel, the selection moves to the fixed header cell so the editor does not
				// open.
				Select(0,0);
			}
		}

		private void OnEnterCell(object sender, EventArgs e) {
			// Removing the handler before adding it keeps at most one subscription when cells are
			// entered repeatedly.
			BeforeEdit -= new RowColEventHandler(this.OnBeforeEdit);
			BeforeEdit += new RowColEventHandler(this.OnBeforeEdit);
		}
		#endregion
	}
}
