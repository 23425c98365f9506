/*
 * Edits a part's characteristics in a grid bound to er.data.Chars. The grid keeps the selected
 * PropItem in pi, plus a clone opi that serves as a restore point, and raises CharSelected
 * whenever that selection changes. BeforeEdit prepares a combo for each column or cancels the
 * edit. AfterEdit writes the edited cell back into pi, then either reloads the item through
 * er.LoadCharItem or has er.CheckItem check it. A row change commits a constant value that was
 * left pending on the old row before the new row's item is picked up. SetMode reads bEmptyName,
 * which only OnCharsChanged sets, so name editing depends on the last data load.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;


namespace AlleVia.SMAP.PartEditor
{
	public class EditCharGrid : EditFilePropGrid
	{
		#region ====================  Data  ====================
		/// <summary>
		/// Known characteristics keyed by GetCharKey, with I_Property values. It is filled once by
		/// the constructor, BeforeEdit checks keys against it and AfterEdit looks it up by the
		/// cell's text.
		/// </summary>
		protected SortedList aCharsList;
		/// <summary>
		/// Pipe-separated combo list that starts with an empty entry: keys A and B give "|A|B|".
		/// SetGrid assigns it to the name column.
		/// </summary>
		protected string strDefChars;
		/// <summary>
		/// Raised with the newly selected item, or with null when nothing could be selected.
		/// </summary>
		public event CharSelectedEventHandler CharSelected;
		//define what actions to take when the event is raised.
		private void fxgEditCharacteristics_ActRowChange(int rowOld, int rowNew)
		{
			// When leaving a real row while an item is selected, a constant value that AfterEdit
			// has not applied yet (bValChecked false) is copied from the old row into pi. If that
			// fails, pi reverts to the clone opi.
			if (pi != null & rowOld >= 0)
			{
				if (!bValChecked & pi.bIsConst)
				{
					try
					{
						// From PM_MODULE upward, a constant value switches multi-value handling
						// off.
						if (em >= EDIT_MODE.PM_MODULE)
						{
							pi.nMultiValClass = AlleVia.Common.Streams.MULTI_VAL_CLASS.MULTIVAL_FORCE_OFF;
						}
						pi.setDisplayValue(Convert.ToString(Rows[rowOld]["strValueVariable"]));
						pi.strVariable = "";
					}
					catch (Exception exc)
					{
						PartEditorApp.lm.Log(exc, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
						pi = opi;
					}
				}
				if (pi != null)
				{
					try
					{
						er.LoadCharItem(pi);
					}
					catch (Exception exc)
					{
						PartEditorApp.lm.Log(exc, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
					}
				}
				UpdateView();
			}
			try
			{
				// The new row's item is found by its _idProp text. Any failure, such as a missing
				// key or an invalid row, clears the selection and signals null.
				pi = (AlleVia.Common.Streams.PropItem)er.colCharItems[Convert.ToString(Rows[rowNew]["_idProp"])];
				// The clone is the restore point used if a later commit fails.
				opi = pi.Clone();
				if (CharSelected != null)
					CharSelected(pi);
			}
			catch (Exception ex)
			{
				pi = null;
				opi = null;
				if (CharSelected != null)
					CharSelected((AlleVia.Common.Streams.PropItem)null);
			}
		}
		#endregion
		#region Methods
		public delegate void CharSelectedEventHandler(AlleVia.Common.Streams.PropItem pi);

		/// <summary>
		/// True when any characteristic row has an empty name; SetMode uses it to allow naming at
		/// the PROP_CHANGE level.
		/// </summary>
		private bool bEmptyName;
		private EDIT_MODE em;
		protected AlleVia.Common.Streams.PropItem pi;
		protected AlleVia.Common.Streams.PropItem opi;
		/// <summary>
		/// Set by AddChar and by AfterEdit once a constant value has been applied, and cleared at
		/// the start of every AfterEdit. ActRowChange skips its own apply while it is true.
		/// </summary>
		private bool bValChecked;
		private Container components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// 
		protected override void Dispose(bool disposing)
		{
			// Only managed components are released when disposing; any exception from the base
			// dispose is swallowed.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			try
			{
				base.Dispose(disposing);
			}
			catch
			{
			}
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion

		/// <summary>
		/// The handlers are wired and the name combo string is built here, so strDefChars exists
		/// before any SetGrid call uses it.
		/// </summary>
		public EditCharGrid()
		{
			//This call is required by the Windows Form Designer.
			AfterEdit += this.fxgEditCharacteristics_AfterEdit;
			BeforeEdit += this.fxgEditCharacteristics_BeforeEdit;
			Click += this.fxgEditCharacteristics_Click;
			ActRowChange += this.fxgEditCharacteristics_ActRowChange;
			InitializeComponent();
			fillCharComboString();
		}

		/// <summary>
		/// Merges the default characteristics with every database property, and the default entry
		/// wins when two share an ID. Only COMBO, TEXT and DATE properties whose names do not end
		/// in "_dia" are kept; for a duplicate key the first entry stays.
		/// </summary>
		private void fillCharComboString()
		{
			//Return a string with a combo related to all characteristics name
			string prt;
			AlleVia.SMAP.Base.I_Property pr;
			System.Text.StringBuilder sb = new System.Text.StringBuilder("|");
			AlleVia.SMAP.Document.PropsDict sl = AlleVia.SMAP.Document.DefCharSet.GetAllDefChars();
			AlleVia.SMAP.Document.PropsDict tsl = new AlleVia.SMAP.Document.PropsDict();

			AlleVia.SMAP.Base.DB.DBProp.ReadAllProperties(tsl);
			foreach (DictionaryEntry s in tsl)
			{
				AlleVia.SMAP.Base.I_Property bu = (AlleVia.SMAP.Base.I_Property)s.Value;
				if (!sl.Contains(bu.ID))
					sl.Add(bu);
			}
			aCharsList = new SortedList();
			foreach (DictionaryEntry v in sl)
			{
				pr = (AlleVia.SMAP.Base.I_Property)v.Value;
				if (pr.SmapType == AlleVia.Common.Streams.PROP_CLASS.COMBO | pr.SmapType == AlleVia.Common.Streams.PROP_CLASS.TEXT | pr.SmapType == AlleVia.Common.Streams.PROP_CLASS.DATE)
				{
					// The language is set before the key is built, because GetCharKey reads the
					// property's name.
					pr.Lang = AlleVia.SMAP.Base.LocalLRS.Lang;
					if (!pr.Name.EndsWith("_dia"))
					{
						prt = BulkPartAdder.EditPropGrid.GetCharKey(pr);
						if (!aCharsList.Contains(prt))
						{
							aCharsList.Add(prt, pr);
						}
					}
				}
			}
			foreach (DictionaryEntry w in aCharsList)
			{
				sb.AppendFormat("{0}|", Convert.ToString(w.Key));
			}
			strDefChars = sb.ToString();
		}

		/// <summary>
		/// Appends a file property whose id is the negated row count and whose position is the
		/// count. With 3 existing rows the new row gets id -3 and position 3. Failures are ignored.
		/// </summary>
		private void addProp(string name, string value)
		{
			try
			{
				int i = er.data.FileProps.Rows.Count;
				er.data.FileProps.AddFilePropsRow(-i, 400, name, value, i);
			}
			catch (Exception ex)
			{
			}
		}

		/// <summary>
		/// Finds the first characteristic outside the STANDARD, CAD and CUSTOM classes whose name
		/// equals the localized material string, then copies its value into the file properties.
		/// </summary>
		public void SyncMaterialProps()
		{
			//select a characteristic property material
			EditDataSet.CharsRow cr = null;

			foreach (object o in er.data.Chars.Rows)
			{
				cr = (EditDataSet.CharsRow)o;
				switch ((AlleVia.Common.Streams.PROP_CLASS)Convert.ToInt16(cr._nPropClass))
				{
					case AlleVia.Common.Streams.PROP_CLASS.STANDARD:
					case AlleVia.Common.Streams.PROP_CLASS.CAD:
					case AlleVia.Common.Streams.PROP_CLASS.CUSTOM:
						cr = null;
						break;
					default:
						if (cr.strName != AlleVia.SMAP.Base.LocalLRS.GetMulStr("strMaterial", er.cats.LoadedLang))
							cr = null;
						break;
				}
				// Stops at the first match; after the loop cr is null unless a matching row was
				// found.
				if (cr != null)
					break;
			}
			if (cr != null)
			{
				//select instance properties material and material lib and set them if existing
				EditDataSet.FilePropsRow mat = null;
				EditDataSet.FilePropsRow matLib = null;

				// For CADCENTER, only an existing row named with the localized material string in
				// either Lang or LangUI is updated; nothing is created and the method returns
				// after the first hit.
				if (AlleVia.SMAP.Base.Unicad.CADMaster.CADType == AlleVia.Common.Streams.CAD_TYPE.CADCENTER)
				{
					foreach (EditDataSet.FilePropsRow fpr in er.data.FileProps.Rows)
					{
						if (fpr.strName == AlleVia.SMAP.Base.LocalLRS.GetMulStr("strMaterial", AlleVia.SMAP.Base.LocalLRS.Lang) || fpr.strName == AlleVia.SMAP.Base.LocalLRS.GetMulStr("strMaterial", AlleVia.SMAP.Base.LocalLRS.LangUI))
						{
							fpr["strValue"] = cr.strValueVariable;
							return;
						}
					}
				}
				else
				{
					// Otherwise the "Material" and "MaterialLib" rows are located, and missing
					// ones are added. The library name is derived from the material name.
					foreach (EditDataSet.FilePropsRow fpr in er.data.FileProps.Rows)
					{
						if (fpr.strName == "Material")
							mat = fpr;
						else if (fpr.strName == "MaterialLib")
							matLib = fpr;
						if (mat != null && matLib != null)
							break;
					}
					if (mat == null)
						addProp("Material", cr.strValueVariable);
					else
						mat["strValue"] = cr.strValueVariable;
					if (matLib == null)
						addProp("MaterialLib", AlleVia.Common.Streams.Materials.GetMaterialLibraryNameByMaterialName(cr.strValueVariable));
					else
						matLib["strValue"] = AlleVia.Common.Streams.Materials.GetMaterialLibraryNameByMaterialName(cr.strValueVariable);

				}
			}
		}

		protected override void SetGrid()
		{
			base.SetGrid();
			((C1.Win.C1FlexGrid.RowCol)Cols["strUnitClass"]).ComboList = AlleVia.Common.Streams.UnitMan.AllUnitClassStrings();
			((C1.Win.C1FlexGrid.RowCol)Cols["strName"]).ComboList = strDefChars;
			// Clearing pi makes the next click or row change select an item again.
			pi = null;
		}

		public override void LoadData()
		{
			DataSource = er.data.Chars;
			OnCharsChanged();
		}

		protected override void OnCharsChanged()
		{
			// A temporary filtered view counts the rows with an empty name, and the shared default
			// view is sorted by _idProp.
			DataView dv = new DataView(er.data.Chars);
			dv.RowFilter = "strName = ''";
			bEmptyName = Convert.ToBoolean(dv.Count > 0);
			er.data.Chars.DefaultView.Sort = "_idProp";
			dv.Dispose();
			SetGrid();
		}

		public override void SetMode(EDIT_MODE em, PART_TYPE pt)
		{
			// Editing rights depend on the ordering of EDIT_MODE values. The name column is
			// editable from PM_MODULE upward, or from PROP_CHANGE upward when an unnamed row
			// exists.
			this.em = em;
			((C1.Win.C1FlexGrid.RowCol)Cols["strName"]).AllowEditing = (em >= EDIT_MODE.PM_MODULE | (bEmptyName & em >= EDIT_MODE.PROP_CHANGE));
			((C1.Win.C1FlexGrid.RowCol)Cols["strConst"]).AllowEditing = em >= EDIT_MODE.PM_MODULE;
			((C1.Win.C1FlexGrid.RowCol)Cols["strValueVariable"]).AllowEditing = em >= EDIT_MODE.PROP_CHANGE;
			((C1.Win.C1FlexGrid.RowCol)Cols["strUnitClass"]).AllowEditing = em >= EDIT_MODE.PM_MODULE;
			((C1.Win.C1FlexGrid.RowCol)Cols["strUnit"]).AllowEditing = em >= EDIT_MODE.PM_MODULE;
			((C1.Win.C1FlexGrid.RowCol)Cols["strDefault"]).AllowEditing = em >= EDIT_MODE.PROP_CHANGE;
		}

		public override bool Validate(PART_TYPE pt, AlleVia.SMAP.Base.LogMan lm)
		{
			bool status = false;
			status = true;
			// Without er.ss the check passes. With it, the character items must exist, are saved
			// first, and then InfoPM.Check decides the result.
			if (er.ss != null)
			{
				if (er.colCharItems == null)
				{
					return false;
				}
				er.SaveChars();
				if (!er.InfoPM.Check())
				{
					return false;
				}
			}
			return status;
		}

		public void AddChar()
		{
			try
			{
				// A new item has no restore point, so opi is cleared.
				opi = null;
				pi = er.InfoPM.NewItem(er.ss.iPart, er.ss.nLangID);
				// Items are keyed by their iProp number as text, which is the same key that row
				// lookups build from _idProp.
				er.colCharItems.Add(pi, pi.iProp.ToString(), null, null);
				er.LoadCharItem(pi);
				// Marks the value as already applied, so the following row change does not copy a
				// value over the new item.
				bValChecked = true;
				UpdateView();
				// Editing starts on the last row, where the new item is expected, at column 1.
				StartEditing(Rows.Count - 1, 1);
			}
			catch (Exception exc)
			{
				PartEditorApp.lm.Log(exc, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
			}
		}

		public void DelChar()
		{
			if (pi == null)
			{
				return;
			}
			try
			{
				// Pending edits are saved before the item is removed from the collection and
				// unloaded from the data.
				er.SaveChars();
				er.colCharItems.Remove(pi.iProp.ToString());
				er.UnLoadCharItem(pi);
				// Reselects whatever row is now current, or signals null.
				OnItemChange();
			}
			catch (Exception exc)
			{
				PartEditorApp.lm.Log(exc, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
			}
		}

		private void OnItemChange()
		{
			try
			{
				pi = (AlleVia.Common.Streams.PropItem)er.colCharItems[Convert.ToString(Rows[Row]["_idProp"])];
				opi = pi.Clone();
				if (CharSelected != null)
				{
					CharSelected(pi);
				}
			}
			catch (Exception ex)
			{
				pi = null;
				opi = null;
				if (CharSelected != null)
				{
					CharSelected((AlleVia.Common.Streams.PropItem)null);
				}
			}
		}

		private void fxgEditCharacteristics_Click(object sender, System.EventArgs e)
		{
			// A click only selects an item when none is selected yet.
			if (pi != null)
				return;
			OnItemChange();
		}

		/// <summary>
		/// Set while BeforeEdit runs so that a nested call returns at once; the finally block
		/// always resets it.
		/// </summary>
		bool _bIgnoreCellEdit;
		protected void fxgEditCharacteristics_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			if (pi == null)
				return;
			if (_bIgnoreCellEdit)
				return;

			_bIgnoreCellEdit = true;
			try
			{

				switch (Cols[e.Col].Name)
				{
					case "strName":
						string key = BulkPartAdder.EditPropGrid.GetCharKey(Convert.ToString(Rows[e.Row]["strName"]),
							Convert.ToString(Rows[e.Row]["strUnitClass"]),
							(AlleVia.Common.Streams.PROP_CLASS)(short)(int)Rows[e.Row]["_nPropClass"]);
						// Editing the name is cancelled when the current name, unit class and
						// class already form a known characteristic key.
						if (aCharsList.Contains(key))
						{
							e.Cancel = true;
						}
						break;

					case "strUnit":
						if (pi.nUnitClass == AlleVia.Common.Streams.UNIT_CLASS.UC_UNDEFINED)
						{
							((C1.Win.C1FlexGrid.RowCol)Cols["strUnit"]).ComboList = "";
						}
						else
						{
							((C1.Win.C1FlexGrid.RowCol)Cols["strUnit"]).ComboList = AlleVia.Common.Streams.UnitMan.AllUnitStrings(pi.nUnitClass);
							// With fewer than two units in the class there is nothing to choose,
							// so editing is cancelled.
							if (AlleVia.Common.Streams.UnitMan.AllUnits(pi.nUnitClass).Count < 2)
							{
								e.Cancel = true;
							}
						}
						break;

					case "strValueVariable":
						{
							if (pi.nUnitClass == AlleVia.Common.Streams.UNIT_CLASS.BOOLEAN)
							{
								((C1.Win.C1FlexGrid.RowCol)Cols["strValueVariable"]).ComboList = "True|False";
							}
							else if ((Convert.ToString(Rows[e.Row]["strName"]) == AlleVia.SMAP.Base.LocalLRS.GetMulStr("strMaterial", er.cats.LoadedLang)))
							{
								// The material characteristic gets a materials combo editor; other
								// non-boolean values get the default editor.
								Cols[e.Col].Editor = AlleVia.Common.Streams.Materials.GetMaterialsCombo(this);
								Select(e.Row, e.Col);
							}
							else
							{
								((C1.Win.C1FlexGrid.RowCol)Cols["strValueVariable"]).Editor = null;
							}
							break;
						}

				}

			}
			catch (Exception exc)
			{
				PartEditorApp.lm.Log(exc, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
			}
			finally
			{
				_bIgnoreCellEdit = false;
			}
		}

		protected void fxgEditCharacteristics_AfterEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			// If nothing is selected, the item is resolved from the selected row.
			if (pi == null)
			{
				try
				{
					pi = (AlleVia.Common.Streams.PropItem)er.colCharItems[Convert.ToString(Rows[RowSel]["_idProp"])];
				}
				catch (Exception exc)
				{
					pi = null;
				}
			}
			if (pi == null)
				return;
			bool b = false;
			bool b1 = false;
			// The old type and display value are kept so the value can be reapplied after a type
			// change.
			AlleVia.Common.Streams.VAR_TYPE oldVarType = pi.nType;
			string strOldVal = pi.strDisplayValue();
			bValChecked = false;

			try
			{
				string p;
				AlleVia.SMAP.Base.I_Property pr;

				switch (Cols[e.Col].Name)
				{
					case "strName":
						p = Convert.ToString(Rows[e.Row]["strName"]);
						// A known characteristic passes its names in every supported language, its
						// variable, multi-value class, unit class and GUID to pi. b forces a
						// reload.
						if (aCharsList.Contains(p))
						{
							pr = (AlleVia.SMAP.Base.I_Property)aCharsList[p];
							pr.Lang = er.ss.nLangID;
							pi.strName = pr.Name;
							foreach (AlleVia.Common.Language l in AlleVia.SMAP.Base.Settings.SupportedLanguages)
							{
								pr.Lang = l;
								er.InfoPM.setName(l, pi.iProp, pr.Name, false);
							}
							switch (pr.SmapType)
							{
								case AlleVia.Common.Streams.PROP_CLASS.COMBO:
									pi.strVariable = "";
									pi.nMultiValClass = AlleVia.Common.Streams.MULTI_VAL_CLASS.MULTIVAL_COMBO;
									break;
								case AlleVia.Common.Streams.PROP_CLASS.TEXT:
									pi.strVariable = "?";
									pi.nMultiValClass = AlleVia.Common.Streams.MULTI_VAL_CLASS.MULTIVAL_COMBO;
									break;
								case AlleVia.Common.Streams.PROP_CLASS.DATE:
									pi.strVariable = "";
									pi.nMultiValClass = AlleVia.Common.Streams.MULTI_VAL_CLASS.MULTIVAL_DATE;
									break;
							}
							if (pi.nUnitClass != pr.UnitClass)
							{
								pi.nUnitClass = pr.UnitClass;
								// A changed unit class resets the unit to STANDARD, or to NONE for
								// COUNTER when the unit cell is empty.
								pi.nUnit = AlleVia.Common.Streams.UNIT.STANDARD;
								try
								{
									if (pi.nUnitClass == AlleVia.Common.Streams.UNIT_CLASS.COUNTER & string.IsNullOrEmpty(Convert.ToString(Rows[e.Row]["strUnit"])))
									{
										pi.nUnit = AlleVia.Common.Streams.UNIT.NONE;
									}
								}
								catch (Exception exc1)
								{
								}
							}
							pi.guidProp = pr.GUIDProp;
							b = true;
						}
						else
						{
							pi.strName = p;
						}
						break;
					case "strUnitClass":
						pi.strUnitClass = Convert.ToString(Rows[e.Row]["strUnitClass"]);
						try
						{
							if (pi.nUnitClass == AlleVia.Common.Streams.UNIT_CLASS.COUNTER & string.IsNullOrEmpty(Convert.ToString(Rows[e.Row]["strUnit"])))
							{
								pi.nUnit = AlleVia.Common.Streams.UNIT.NONE;
							}
						}
						catch (Exception exc)
						{
						}
						b = true;
						break;

					case "strUnit":
						pi.strUnit = Convert.ToString(Rows[e.Row]["strUnit"]);
						// b1 is true only for the first unit edit of a row from PM_MODULE upward.
						// For example, _nEdited 0 gives b1 true and becomes 1; the next edit gives
						// false.
						if (em >= EDIT_MODE.PM_MODULE)
							b1 = Convert.ToInt32(Rows[e.Row]["_nEdited"]) < 1;
						else
							b1 = false;
						Rows[e.Row]["_nEdited"] = Convert.ToInt32(Rows[e.Row]["_nEdited"]) + 1;
						b = true;
						break;

					case "strValueVariable":
					case "strConst":
						{
							// A constant value is applied immediately, its variable cleared and
							// the material properties synced. Otherwise the cell text becomes the
							// variable.
							if (Convert.ToBoolean(Rows[e.Row]["strConst"]))
							{
								bValChecked = true;
								if (em >= EDIT_MODE.PM_MODULE)
								{
									pi.nMultiValClass = AlleVia.Common.Streams.MULTI_VAL_CLASS.MULTIVAL_FORCE_OFF;
								}
								pi.setDisplayValue(Convert.ToString(Rows[e.Row]["strValueVariable"]));
								pi.strVariable = "";
								SyncMaterialProps();
								b = true;
							}
							else
							{
								pi.strVariable = Convert.ToString(Rows[e.Row]["strValueVariable"]);
							}
							break;
						}

					case "strDefault":
						pi.bIsDefault = Convert.ToBoolean(Rows[e.Row]["strDefault"]);
						break;
				}
			}
			catch (Exception exc)
			{
				PartEditorApp.lm.Log(exc, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
			}

			if (b)
			{
				// After a type change or a first unit edit, the previous display value is
				// reapplied; failures are ignored.
				if (pi.nType != oldVarType | b1)
				{
					try
					{
						pi.setDisplayValue(strOldVal);
					}
					catch
					{
					}
				}
				if (pi.nType == AlleVia.Common.Streams.VAR_TYPE.VT_DATE)
				{
					// A date that is still zero is set to the current time as an OLE Automation
					// date.
					if (pi.numVal(0) == 0)
					{
						pi.setVal(DateTime.Now.ToOADate(), 0);
					}
				}
				try
				{
					er.LoadCharItem(pi);
					Refresh();
				}
				catch (Exception exc)
				{
					PartEditorApp.lm.Log(exc, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
				}
			}
			else
			{
				// Edits without a structural change only need the item checked.
				er.CheckItem(pi);
			}
			UpdateView();
		}
		#endregion
	}
}
