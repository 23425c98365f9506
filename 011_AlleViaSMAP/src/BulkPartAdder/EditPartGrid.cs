/*
 * Shows and edits the part rows of a SingleLangEditReport in a C1FlexGrid bound to the report's
 * PartVal data. RebindReport binds the data, SetGrid hides columns whose names start with "_", and
 * UpdateView chooses which property columns show, styles them and cleans file names. When the
 * report has a mapping, row 1 is drawn in the "input" style with a combo of InputMap column names.
 * Choosing a column name in a row whose _idPart is negative fills that column for every row from 2
 * on from the input map. The grid subscribes to the assigned report's language changes and
 * refreshes on them.
 */
namespace AlleVia.SMAP.BulkPartAdder;
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using C1.Win.C1FlexGrid;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;

public class EditPartGrid : C1FlexGrid, I_SingleLangConsumer
{
	private readonly System.ComponentModel.IContainer components;

	protected SingleLangEditReport er;
	protected int m_nVisCols;
	private bool isDrawing;

	protected bool m_ShowAllProps;
	public delegate void ActRowChangeEventHandler(int rowOld, int rowNew);
	public delegate void PropSelectedEventHandler(PROP_CLASS nPropClass);

	#region Constructor
	public EditPartGrid()
	{
		InitializeComponent();
		// Minimum row height is 15 scaled by the screen's vertical ratio, e.g. a ratio of 1.5
		// gives 22.
		Rows.MinSize = (int)(15 * AlleVia.SMAP.Base.Utils.GetScreenRatioY2());
		try
        {
            // If adding styles fails, the exception is swallowed and the grid keeps its designer
            // styles; the "input" style is meant for the mapping row.
            AlleVia.SMAP.Base.Controls.Utils.AddGridStyles(this);
            Styles.Add("input");
            Styles["input"].BackColor = Color.LightGray;
        }
        catch (Exception e)
		{
            // No style sheet
        }
    }
	#endregion	

	#region Windows Form Designer generated code
    private void InitializeComponent()
    {
        ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
        this.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
        this.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
        this.AutoClipboard = true;
        this.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
        this.ColumnInfo = "2,0,0,0,0,90,Columns:0{Width:122;}\t1{Width:124;}\t";
        this.ExtendLastCol = true;
        this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
        this.Rows.Count = 1;
        this.Rows.Fixed = 1;
        this.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
        this.Size = new System.Drawing.Size(452, 253);
        this.Styles = new C1.Win.C1FlexGrid.CellStyleCollection("Normal{Font:Tahoma, 8.25pt;}\tFixed{BackColor:Control;ForeColor:ControlText;Border" +
                ":Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightTex" +
                "t;}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige" +
                ";}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandT" +
                "otal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;Fore" +
                "Color:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{B" +
                "ackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;" +
                "ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtota" +
                "l5{BackColor:ControlDarkDark;ForeColor:White;}\t");
        ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
    }
	#endregion

	#region Overrides
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    [Browsable(false)]
    public virtual SingleLangEditReport Report
	{
		get
		{
			return er;
		}
		set
		{
			// The handler is removed from the old report first, so a replaced report stops driving
			// UpdateView and the same report is never subscribed twice.
			if (null != er)
				er.LangChanged -= new SingleLangEditReport.LangChangedEventHandler(this.OnLangChanged);
			er = value;
			if (null != er)
				er.LangChanged += new SingleLangEditReport.LangChangedEventHandler(this.OnLangChanged);
		}
	}	// EN: Report
		
	public void RebindReport()
	{
		// Painting stays off while the data source and columns are rebuilt; er must already be
		// set, since PartVal is read from it.
		Redraw = false;
		DataSource = null;
		DataSource = er.PartVal;
		SetGrid();
		ValidateFilenames();
		Redraw = true;
	}	// EN: RebindReport

	public bool UpdateReport(bool onPrev)
	{
		// onPrev is not used; the report's variables are always pushed and true is returned.
		er.UpdateVars();
		return true;
	}	// EN: UpdateReport

	protected void ValidateFilenames()
	{
		//set filename from sourcepath if empty
		// and remove invalid chars
		for (int r = (Report.Mapping > InputMappingType.None) ? 2 : 1;
			r <= Rows.Count - 1; r++)
		{
            // Rows start at 2 under every mapping, where row 1 is the mapping row, so row 1 keeps its contents there.
            String strTmp = this[r, "strFileName"].ToString();
			// An empty file name falls back to the file name part of the source path, but only
			// when that path is valid.
			if (String.IsNullOrEmpty(strTmp))
				if (FileServer.IsValidPath(this[r, "strSourceFilePath"].ToString()))
					strTmp = FileServer.GetFileName(this[r, "strSourceFilePath"].ToString());
			if (!String.IsNullOrEmpty(strTmp))
			{
				int i = FileServer.IsValidPathPart(strTmp, er.Lang);
				// IsValidPathPart gives the index of an offending character or -1; every
				// occurrence of that character becomes '_', then the name is checked again until
				// nothing is reported.
				while (-1 < i)
				{
					strTmp = strTmp.Replace(strTmp[i], '_');
					i = FileServer.IsValidPathPart(strTmp, er.Lang);
				}
				// keep extensions
				string strExtNew = FileServer.GetExtensionName(strTmp);
				string strExtOld = FileServer.GetExtensionName(this[r, "strSourceFilePath"].ToString());
				// The source extension is appended when it differs case-insensitively. For
				// example, "a.txt" with source "b.PDF" becomes "a.txt.PDF", while "a.pdf" stays
				// unchanged.
				if (!String.IsNullOrEmpty(strExtOld) && (strExtOld.ToLower() != strExtNew.ToLower()))
					strTmp = strTmp + '.' + strExtOld;
                this[r, "strFileName"] = strTmp;
			}
		}
	}	// EN: ValidateFilenames

	protected virtual void SetGrid() // May affect individual user grids
	{
		m_nVisCols = 0;
		foreach (Column c in Cols)
		{
			// Columns named with a leading "_" (such as _idPart) stay hidden, and only the columns
			// before FIRST_PROP_COL get localized captions.
			c.Visible = (!c.Name.StartsWith("_"));
			if (c.Visible)
			{
				if (c.Index < SingleLangEditReport.FIRST_PROP_COL)
					c.Caption = LocalLRS.GetStr(c.Name);
				m_nVisCols++;
			}
			// In edit mode the file name column is read-only.
			if (BulkPartApp.EditMode && c.Name == "strFileName") c.AllowEditing = false;
		}
		// Create combo list for mapping row
		if (Report.Mapping > InputMappingType.None)
		{
			// The combo list starts with the "no mapping" text, followed by each InputMap column
			// except idVar, all ending in '|'.
			String strTmp = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaNoMapping", "#<bpaNoMapping>"] + '|';
			foreach (System.Data.DataColumn dtc in Report.DataSource.InputMap.Columns)
				if (dtc.ColumnName != "idVar") strTmp = strTmp + dtc.ColumnName + '|';
			Styles["input"].ComboList = strTmp;
		}
		UpdateView();
	}	// EN: SetGrid

	public virtual void UpdateView()
	{
		if (DataSource != null)
		{
			foreach (Column c in Cols)
			{
				if (c.Index >= SingleLangEditReport.FIRST_PROP_COL)
				{
					try
					{
						PROP_CLASS nPropClass = PROP_CLASS.PROP_NONE;
						SingleLangEditSet.PropsRow p = er.FindPropByName(c.Name);
						if (null == p) nPropClass = SingleLangEditReport.GetPropClass(c.Name);
						else nPropClass = (PROP_CLASS)p._nPropClass;
						// With ShowAllProps set, every property column shows. Otherwise unknown
						// properties are hidden and known ones show only if mandatory.
						if (m_ShowAllProps) c.Visible = true;
						else if (null == p) c.Visible = false;
						else c.Visible = Report.DataSource.IsMandatoryProp(p._idProp);
                        // The style is looked up by the upper-cased property class name; if that
                        // fails, the column falls back to Normal unless it already has a style.
                        c.Style = Styles[nPropClass.ToString().ToUpper()];
                    }
                    catch (Exception e)
                    {
                        if (c.Style == null)
                            c.Style = Styles.Normal;
                    }
				}
				else
				{
					c.Visible = (!c.Name.StartsWith("_"));
					if (c.Visible)
					{
						c.Caption = LocalLRS.GetStr(c.Name);
						c.Style = Styles[PROP_CLASS.PROP_NONE.ToString().ToUpper()];
					}
				}
			}
			ValidateFilenames();
		}
		if (Report.Mapping > InputMappingType.None)
			if (Rows.Count > 1) Rows[1].Style = Styles["input"];
		OnResize(new EventArgs());
	}	// EN: UpdateView

	protected override int DrawCell(PaintEventArgs e, int row, int col)
	{
		if ((Report != null) && (Report.Mapping > InputMappingType.None) && (row == 1))
		{
			// isDrawing makes Invalidate ignore calls, so invalidation raised by SetCellStyle
			// during painting is dropped.
			isDrawing = true;
            SetCellStyle(row, col, Styles["input"]);
			isDrawing = false;
		}
		return base.DrawCell (e, row, col);
    }

    public override void Invalidate(CellRange rg)
	{
		if (!isDrawing)
			base.Invalidate(rg);
	}

    public bool ShowAllProps
	{
		get { return m_ShowAllProps; }
		set
		{
			if (value != m_ShowAllProps)
			{
				m_ShowAllProps = value;
				UpdateView();
			}
		}
	}

	#region Events
    public event ActRowChangeEventHandler ActRowChange;

    public event PropSelectedEventHandler PropSelected;

    public int SelectedVar
	{
		get
		{
			try
			{
				// Returns the _idPart of the first selected row, or -1 when it is missing or not
				// numeric.
				return Convert.ToInt32(Rows[Selection.r1]["_idPart"]);
			}
			catch (Exception)
			{
				return -1;
			}
		}
	}
	#endregion Events

	protected override void OnAfterRowColChange(RangeEventArgs e)
	{
		base.OnAfterRowColChange (e);
		// Fixed header row 0 raises no ActRowChange.
		if (e.NewRange.r1 < 1) return; // don't call for fixed rows!
		if (null != ActRowChange) ActRowChange(e.OldRange.r1, e.NewRange.r1);
		try
		{
			// Only the strPriority column gets the 1–10 combo when entered; entering any other
			// column clears that column's combo list.
			if (Cols[e.NewRange.c1].Name == "strPriority")
				Cols["strPriority"].ComboList = "1|2|3|4|5|6|7|8|9|10";
			else
				Cols[e.NewRange.c1].ComboList = "";
		}
		catch (Exception) {}
	}	// EN: OnAfterRowColChange

	protected override void OnBeforeEdit(RowColEventArgs e)
	{
		if (e.Row == 0) return;
		base.OnBeforeEdit(e);
		try
		{
			// A negative _idPart marks a row not in JAD. Under the three mappings listed, only
			// property columns can be edited there; under other mappings nothing is cancelled.
			if (Convert.ToInt32(Rows[e.Row]["_idPart"]) < 0)
			{	// not in JAD
				switch (Report.Mapping)
				{
					case InputMappingType.FamilyOfParts:
					case InputMappingType.SwConfiguration:
					case InputMappingType.IPart:
						if (e.Col < SingleLangEditReport.FIRST_PROP_COL) e.Cancel = true;
						break;
				}
				return;
			}
			// On ordinary rows, column 1 can be edited only under WorkSheet mapping.
			if (e.Col == 1 && Report.Mapping != InputMappingType.WorkSheet)
				e.Cancel = true;
			// The material column is matched by its localized name and gets the materials combo as
			// its editor.
			if (Cols[e.Col].Name == LocalLRS.GetMulStr("strMaterial", er.Lang))
			{
				Cols[e.Col].Editor = Materials.GetMaterialsCombo(this);
				Select(e.Row, e.Col);
			}
			else
				Cols[e.Col].Editor = null;
		}
		catch (Exception) {}
	}	// EN: OnBeforeEdit

	protected override void OnAfterEdit(RowColEventArgs e)
	{
		if (e.Row == 0) return;
		base.OnAfterEdit(e);
		try
		{
			if (Convert.ToInt32(Rows[e.Row]["_idPart"]) < 0)
			{   // not in JAD
				String strValue = Convert.ToString(Rows[e.Row][e.Col]);
				// Empty text or the "no mapping" entry leaves the other rows untouched.
				if (strValue.Length > 0 &&
					strValue != Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaNoMapping", "#<bpaNoMapping>"])
				{
					PropItem propUnit = null;
					if ((er.Mapping == InputMappingType.FamilyOfParts) | (er.Mapping == InputMappingType.SwConfiguration) | er.Mapping == InputMappingType.IPart)
					{
						try
						{
						    string unit = er.FindPropByName(Cols[e.Col].Name).strUnit;
						    if (unit.Length > 0) propUnit = new PropItem() { strUnit = unit, nMultiValClass = MULTI_VAL_CLASS.DOUBLESTR };
						}
						catch (Exception) { propUnit = null; }
					}
					// Each row from 2 on takes the chosen InputMap column of the map row whose
					// idVar equals its _idPart. When the property has a unit (except under
					// SwConfiguration), the number is reformatted for display, and any lookup
					// failure blanks the cell.
					for (int i = 2; i <= Rows.Count - 1; i++)
					{
						try
						{
							int idVar = Convert.ToInt32(Rows[i]["_idPart"]);
							String strCopy = Convert.ToString(Report.DataSource.InputMap.FindByidVar(idVar)[strValue]);
							if ((propUnit != null) & (er.Mapping != InputMappingType.SwConfiguration))
								try
								{
									propUnit.setVal(Convert.ToDouble(strCopy));
									strCopy = propUnit.strDisplayValue();
								}
								catch (Exception) { ; }
							Rows[i][e.Col] = strCopy;
						}
						catch (Exception) { Rows[i][e.Col] = ""; }
					}
					// Parent must be a PartValEdit; otherwise the outer catch logs the error and
					// the sync calls are skipped.
					if (((PartValEdit)this.Parent).chkSyncProps.Checked) 
                        Report.SyncProps();
					Report.SyncPartName();
					Report.SyncMaterialProps();
				}
			}
		}
		catch (Exception e2) { BulkPartApp.lm.Log(e2); }
		// Runs even after a logged error, so the view is refreshed after every edit below the
		// header.
		UpdateView();
	}	// EN: OnAfterEdit

	protected override void OnMouseDown(MouseEventArgs e)
	{
		if (e.Button == MouseButtons.Right)
		{ 
			// A right click first sends a synthetic left-button down so the selection moves to the
			// clicked cell, then the original event follows.
			MouseEventArgs newE = new MouseEventArgs(MouseButtons.Left, e.Clicks,
				e.X, e.Y, e.Delta);
			base.OnMouseDown(newE);
		}
		base.OnMouseDown(e);
	}	// EN: OnMouseDown

	public void ClickLeft(MouseEventArgs e)
	{
		// Lets outside code move the selection the same way a right click does.
		MouseEventArgs newE = new MouseEventArgs(MouseButtons.Left, e.Clicks,
			e.X, e.Y, e.Delta);
		base.OnMouseDown(newE);
	}	// EN: ClickLeft

	private void OnLangChanged(Language l)
	{
		UpdateView();
	}	// EN: OnLangChanged
	#endregion Overrides
}	// EN: Class
