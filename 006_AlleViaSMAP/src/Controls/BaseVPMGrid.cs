/*
 * Shows a configurator's characteristics as a three-level tree: each characteristic row has an
 * "allowed" and a "disallowed" group row, and the value rows sit under those groups. The allowed
 * values are worked out from source rows supplied by subclasses (GetSourceRowCount, GetStrValue,
 * IsValidProp). Picking a value sets the characteristic's selection. RefreshData then recomputes
 * which values stay allowed, auto-selecting any characteristic left with a single choice.
 * RebindGrid then rebuilds the tree from the sorted view dvVPM. In the grid, column 4 holds the
 * characteristic ID on level-0 rows and the Allowed flag on group and value rows, and most lookups
 * depend on this.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using Utils = AlleVia.SMAP.Base.Controls.Utils;

namespace AlleVia.SMAP.Controls
{
    public class BaseVPMGrid : BaseGrid
    {
        private readonly System.ComponentModel.IContainer components;

        protected VPMSet vpmsSet;//The set of characts and values for the current configurator
        protected System.Data.DataView dvVPM;//Defines sorting on the characts and values
        protected bool isBinding;//Used to block some events when reloading
        protected CellStyle stCaption;
        protected CellStyle stCharact;
        protected CellStyle stCharactButton;
        protected CellStyle stGroupAllow;
        protected CellStyle stGroupDisallow;
        protected CellStyle stValueAllow;
        protected CellStyle stValueDisallow;
        protected CellStyle stHighLightCaption;
        protected Control lastFocusedCtr;
        /// <summary>
        /// Anchored to the first data row in RebindGrid, after which enumerating it yields the
        /// top-level characteristic nodes used by ExpandAll, CloseAll and the state-restore loop.
        /// </summary>
        protected FlexGridNodeSiblingCollection charNodes = new FlexGridNodeSiblingCollection();//Collection used to do charact group expandable, to advise for external code
        /// <summary>
        /// Width memory for ResizeColsCore: lastWidth0 to lastWidth2 are the last widths of columns
        /// 0 to 2, and lastWidth is the control width minus column 0 at the last resize.
        /// </summary>
        protected int lastWidth, lastWidth1, lastWidth2, lastWidth0;
        /// <summary>
        /// Bitmask ANDed with each characteristic's VisibleFlag in RebindGrid; a characteristic
        /// whose flag shares no bit with it is left out of the tree.
        /// </summary>
        protected int mVisibleMask = int.MaxValue;
        protected string LR_HEAD_CHAR, LR_HEAD_VALUE, LR_HEAD_UNIT;

        protected static string LR_ALLOWED = "allowed";
        protected static string LR_DISALLOWED = LocalLRS.GetStr("strDisallowed", null, default(AlleVia.Common.Language));
          
        /// <summary>
        /// Sentinels for the denying-characteristic index in SetValueAllowances: NONE means no
        /// selection rejects the source row, MORE means two or more do, and any value of zero or
        /// more is the index of the one characteristic that does.
        /// </summary>
        protected enum AdvCharIdx { NONE = -1, MORE = -2 }

        /// <summary>
        /// Starts true so the constructor's first column layout records the designer widths instead
        /// of redistributing them; it is cleared at the end of the constructor.
        /// </summary>
        protected bool isSizingCol = true;

        public BaseVPMGrid()
        {
            InitializeComponent();

            #region Prepare Cell Styles
            // Disallowed values and groups are based on the Fixed style, so they look like header
            // cells, while allowed ones use Normal.
            this.stValueAllow = this.Styles.Add("ValueAllow", this.Styles.Normal);
            this.stValueAllow.Font = new Font("Tahoma", 8.25F);
            this.stValueAllow.Border.Style = BorderStyleEnum.None;
            this.stValueDisallow = this.Styles.Add("ValueDisallow", this.Styles.Fixed);
            this.stValueDisallow.Font = new Font("Tahoma", 8.25F);
            this.stValueDisallow.Border.Style = BorderStyleEnum.None;

            this.stCaption = this.Styles.Add("Caption", this.Styles.Fixed);
            this.stCharact = this.Styles.Add("Charact");
            this.stCharact.Font = new System.Drawing.Font(stCharact.Font, FontStyle.Bold);
            this.stCharact.BackColor = Utils.col_SMAP;
            this.stCharactButton = Styles.Add("CharactButton", this.stCharact);
            this.stCharactButton.ComboList = "...";

            this.stGroupAllow = Styles.Add("GroupAllow");
            this.stGroupAllow.Font = new System.Drawing.Font(stGroupAllow.Font, FontStyle.Italic);
            this.stGroupDisallow = Styles.Add("GroupDisallow", Styles.Fixed);
            stGroupDisallow.BackColor = Styles.Fixed.BackColor;
            this.stGroupDisallow.Font = new System.Drawing.Font(stGroupDisallow.Font, FontStyle.Italic);

            this.stHighLightCaption = this.Styles.Add("HighLightCaption", this.stCaption);
            this.stHighLightCaption.Font = new System.Drawing.Font(stCaption.Font, FontStyle.Bold);
            #endregion

            // Snapshot of the column widths loaded from ColumnInfo, which ResizeColsCore later
            // scales and spreads width changes from.
            this.lastWidth0 = this.Cols[0].WidthDisplay;
            this.lastWidth = Width - this.lastWidth0;
            this.lastWidth1 = this.Cols[1].WidthDisplay;
            this.lastWidth2 = this.Cols[2].WidthDisplay;
            this.isSizingCol = false;

            // Only vertical scrolling, since ResizeColsCore stretches columns 1 and 2 to fill the
            // control width.
            ScrollBars = ScrollBars.Vertical;
        }

        /// <summary>
        /// The Sort on dvVPM is essential: it yields rows grouped by characteristic, allowed before
        /// disallowed, which RebindGrid relies on to create exactly one characteristic node per run
        /// and at most one group node per Allowed value.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager researcher = new System.ComponentModel.ComponentResourceManager(typeof(BaseVPMGrid));
            this.vpmsSet = new VPMSet();
            this.dvVPM = new System.Data.DataView();
            ((System.ComponentModel.ISupportInitialize)(vpmsSet)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(dvVPM)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // vpmsSet
            // 
            this.vpmsSet.DataSetName = "VPMSet";
            this.vpmsSet.Locale = new System.Globalization.CultureInfo("");
            this.vpmsSet.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema;
            // 
            // dvVPM
            // 
            this.dvVPM.AllowDelete = false;
            this.dvVPM.AllowEdit = false;
            this.dvVPM.AllowNew = false;
            this.dvVPM.Sort = "OrdCharact, Allowed DESC, NumVal0, NumVal1, StrVal";
            this.dvVPM.Table =  this.vpmsSet.Value;
            // 
            // BaseVPMGrid
            // 
            this.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols | C1.Win.C1FlexGrid.AllowMergingEnum.RestrictRows | C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly;
            this.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
            this.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.CellButtonImage = ((System.Drawing.Image)(researcher.GetObject("16_Eraser")));
            this.ColumnInfo = researcher.GetString("$this.ColumnInfo");
            this.ExtendLastCol = true;
            this.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None;
            this.Rows.Count = 1;
            this.Rows.DefaultSize = 17;
            this.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.ShowButtons = C1.Win.C1FlexGrid.ShowButtonsEnum.Always;
            this.Size = new System.Drawing.Size(254, 400);
            this.Tree.Column = 0;
            this.Tree.Indent = 16;
            this.Tree.NodeImageCollapsed = ((System.Drawing.Image)(researcher.GetObject("16_Plus")));
            this.Tree.NodeImageExpanded = ((System.Drawing.Image)(researcher.GetObject("16_Minus")));
            ((System.ComponentModel.ISupportInitialize)(vpmsSet)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(dvVPM)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Raised around every allowance recompute, so a RefreshData that loops for auto-selection
        /// raises each pair more than once.
        /// </summary>
        public event EventHandler SelectionChanging;
        public event EventHandler SelectionChanged;

        public void ExpandAll()
        {
            foreach (Node n in this.charNodes)
            {
                n.Expanded = true;
            }
        }

        public void CloseAll()
        {
            foreach (Node n in this.charNodes)
            {
                n.Expanded = false;
            }
        }

        /// <summary>
        /// Uses Actualize(false) so the cleared characteristics are not immediately re-filled by
        /// auto-selection.
        /// </summary>
        public void ResetAll()
        {
            foreach (VPMSet.CharactRow rowCharact in vpmsSet.Charact)
            {
                ResetCharact(rowCharact);
            }
            Actualize(false);            
        }

        /// <summary>
        /// Changing the mask alone does not redraw; it takes effect on the next RebindGrid.
        /// </summary>
        [DefaultValue(int.MaxValue)]
        public int VisibleMask
        {
            get { return mVisibleMask; }
            set { mVisibleMask = value; }
        }

        /// <summary>
        /// True only when every characteristic has a non-empty selection, including when there are
        /// no characteristics at all.
        /// </summary>
        public Boolean AreAllSelected
        {
            get { 
            	foreach (VPMSet.CharactRow rowCharact in vpmsSet.Charact) {
                    if (rowCharact.SelVal == "") return false;
                }
                return true;
            }
        }
        
        #region Charact & valuegroup manipulation
        
        /// <summary>
        /// Without auto-select, because a cleared characteristic that still had only one allowed
        /// value would otherwise be re-selected at once.
        /// </summary>
        protected void ResetCharact(int gridCharRow)
        {
            ResetCharact(GetCharactRow(gridCharRow));
            Actualize(false);
        }

        /// <summary>
        /// The value row is on level 2, so its grandparent is the characteristic row whose column 4
        /// holds the ID. After Actualize rebuilds all rows, the old index is meaningless, so the
        /// cursor is placed again on the characteristic row found by ID.
        /// </summary>
        protected void SelectValue(int gridRow)
        {
            //Find grid row previously filled for this character
            int iCharRow = ((RowCol)Rows[gridRow].Node.GetNode(NodeTypeEnum.Parent).GetNode(NodeTypeEnum.Parent).Row).Index;
            VPMSet.CharactRow rowCharact = GetCharactRow(iCharRow);

            SelectValue(rowCharact, Convert.ToString(this[gridRow, 1]));
            Actualize(true);

            Row = FindRowId(rowCharact.ID);
        }

        /// <summary>
        /// Only characteristic rows hold an int in column 4 (group and value rows hold a bool), so
        /// the type test skips them. The method returns -1 when the characteristic is not shown,
        /// for example because VisibleMask hides it.
        /// </summary>
        private int FindRowId(int charactId)
        {
            foreach (Row row in Rows)  
            {
                object value = row[4];
                if (value is int)  
                {
                    int curId = (int)value;
                    if (curId == charactId)  
                    {
                        return row.Index;
                    }
                }
            }
            return -1;
        }

        /// <summary>
        /// Expects the index of a characteristic (level-0) row, whose column 4 carries the ID.
        /// </summary>
        protected VPMSet.CharactRow GetCharactRow(int gridCharRow)
        {
            return vpmsSet.Charact.FindByID(Convert.ToInt32(this[gridCharRow, 4]));
        }

        /// <summary>
        /// Recomputes allowances and selections first, then redraws the tree from the updated data.
        /// </summary>
        protected void Actualize(bool autoSelect)
        {
            RefreshData(autoSelect);

            RebindGrid();
        }
        #endregion

        #region Data population

        /// <summary>
        /// Loads the data only; it does not rebuild the grid, so callers still need RebindGrid.
        /// isBinding suppresses hover highlighting while the tables change, and on failure the set
        /// is emptied before the exception propagates.
        /// </summary>
        protected void RebindData()
        {
            ClearCharacts();
            if (!ValidateSources()) return;

            isBinding = true;

            try
            {
                InitCharacts();
                RefreshData(true);
            }
            catch (Exception ex)
            {
                vpmsSet.Clear();
                throw ex;
            }
            finally 
            {
                isBinding = false;
            }
        }

        /// <summary>
        /// The base returns false, so RebindData stops after clearing unless a subclass reports
        /// usable sources.
        /// </summary>
        protected virtual bool ValidateSources()
        {
            return false;
        }

        protected virtual void InitCharacts()
        {
        }

        protected virtual void ClearCharacts()
        {
            vpmsSet.Clear();
        }

        /// <summary>
        /// Auto-selecting one characteristic can narrow others down to one value, so allowances are
        /// recomputed until a pass selects nothing. This ends because each pass only fills
        /// characteristics whose selection was empty.
        /// </summary>
        protected virtual void RefreshData(bool autoSelect)
        {
            bool updated = false;
            do
            {
                SetValueAllowances();
                if (autoSelect) {
                    updated = AutoSelectCharacts();
                }
            } while (updated);
        }

        /// <summary>
        /// Recomputes Allowed for every value of the valid characteristics and sets OneAllowedVal
        /// where exactly one value fits. Example: A is set to "x" and B is empty; source rows
        /// (x,1), (y,2) and (x,3) allow A:x, A:y, B:1 and B:3. B then has two values, so its
        /// OneAllowedVal stays empty.
        /// </summary>
        protected void SetValueAllowances()
        {
            List<VPMSet.CharactRow> rowCharacts = GetValidCharacts();

            #region Setup table before recalc
            
            // Everything starts disallowed; the loop below only ever switches values on.
            foreach (VPMSet.CharactRow rowCharact in rowCharacts)
            {
                rowCharact.OneAllowedVal = "";
                foreach (VPMSet.ValueRow rowValue in rowCharact.GetValueRowsByCharactValue()) {
                    rowValue.Allowed = false;
                }
            }
            #endregion

            #region Recalc based on current selection
            int charactCount = rowCharacts.Count;
            // Per characteristic, marks that two different values were seen, so OneAllowedVal is
            // not set again by a later row after being cleared.
            bool[] multiAllowed = new Boolean[charactCount];

            OnSelectionChanging(new EventArgs());
            for (int iValue = 0; iValue <= GetSourceRowCount() - 1; iValue++)
            {
                #region Find the index of the character with the disallowed property and check if this row is allowed
                int iCurDenied = (int)AdvCharIdx.NONE;

                // Stops scanning a source row as soon as a second characteristic rejects it, since
                // that row can no longer allow anything.
                for (int iCharact = 0; iCurDenied != (int)AdvCharIdx.MORE && iCharact < charactCount; iCharact++)
                {
                    VPMSet.CharactRow rowCharact = rowCharacts[iCharact];
                    if (rowCharact.SelVal == "" || rowCharact.SelVal == GetStrValue(iValue, rowCharact.ID))
                    {
                        //Allowed in this character.
                    }
                    else
                    {
                        //Not allowed
                        if (iCurDenied == (int)AdvCharIdx.NONE)
                        {
                            iCurDenied = iCharact;
                        }
                        else
                        {
                            iCurDenied = (int)AdvCharIdx.MORE;
                        }
                    }
                }
                // Subclasses learn whether the source row matches the whole current selection.
                OnSetAllowance(iValue, iCurDenied == (int)AdvCharIdx.NONE);
                #endregion

                // A row rejected by two or more selections contributes nothing.
                if (iCurDenied != (int)AdvCharIdx.MORE)
                {
                    int propID;
                    String strValue;

                    // Exactly one selection rejects the row, so that characteristic's value in the
                    // row is compatible with all other choices and is offered as an alternative.
                    // It does not count toward OneAllowedVal.
                    if (iCurDenied != (int)AdvCharIdx.NONE)
                    {
                        //One characteristic denies and the others allows
                        propID = rowCharacts[iCurDenied].ID;
                        strValue = GetStrValue(iValue, propID);
                        // The Value table must contain a row for each characteristic and source
                        // value, because the lookup result is used without a null check.
                        vpmsSet.Value.FindByIDCharactStrVal(propID, strValue).Allowed = true;
                        continue;
                    }
                    else
                    {
                        //Not denied anywhere - Check for oneAllowedVal and allow
                        for (int iCharact = 0; iCharact <= charactCount - 1; iCharact++)
                        {
                            VPMSet.CharactRow rowCharact = rowCharacts[iCharact];
                            propID = rowCharact.ID;
                            strValue = GetStrValue(iValue, propID);
                            vpmsSet.Value.FindByIDCharactStrVal(propID, strValue).Allowed = true;

                            // OneAllowedVal only considers rows that fully match the selection.
                            // The first value found is stored, and a different later value clears
                            // it for good.
                            if (!multiAllowed[iCharact])
                            {
                                if (rowCharact.OneAllowedVal == "")
                                {
                                    rowCharact.OneAllowedVal = strValue;
                                }
                                else if (rowCharact.OneAllowedVal != strValue)
                                {
                                    rowCharact.OneAllowedVal = "";
                                    multiAllowed[iCharact] = true;
                                }
                            }
                        }
                    }
                }
            }
            #endregion
            OnSelectionChanged(new EventArgs());
        }

        protected virtual List<VPMSet.CharactRow> GetValidCharacts()
        {
            List<VPMSet.CharactRow> rowCharacts = new List<VPMSet.CharactRow>();

            foreach (VPMSet.CharactRow rowCharact in vpmsSet.Charact)
            {
                if (IsValidProp(rowCharact.ID))
                    rowCharacts.Add(rowCharact);
            }
            return rowCharacts;
        }

        /// <summary>
        /// Fills every empty characteristic that has a single possible value; the return value
        /// tells RefreshData to recompute.
        /// </summary>
        protected Boolean AutoSelectCharacts()
        {
            Boolean updated = false;
            foreach (VPMSet.CharactRow rowCharact in vpmsSet.Charact)
            {
                if (!string.IsNullOrEmpty(rowCharact.OneAllowedVal) && rowCharact.SelVal == "")
                {
                    SelectValue(rowCharact, rowCharact.OneAllowedVal);
                    updated = true;
                }
            }
            return updated;
        }

        protected void SetSelectedValue(int propID, String value)
        {
            VPMSet.CharactRow rowCharact = vpmsSet.Charact.FindByID(propID);
            if (rowCharact != null) rowCharact.SelVal = value;
        }

        protected static void ResetCharacts(VPMSet.CharactRow[] rowCharacts)
        {
            foreach (VPMSet.CharactRow rowCharact in rowCharacts) ResetCharact(rowCharact);
        }

        /// <summary>
        /// Clearing expands the characteristic again, while SelectValue collapses it; RebindGrid
        /// reapplies this state.
        /// </summary>
        protected static void ResetCharact(VPMSet.CharactRow rowCharact)
        {
            rowCharact.SelVal = "";
            rowCharact.Collapsed = false;
        }

        protected static void SelectValue(VPMSet.CharactRow rowCharact, String value)
        {
            rowCharact.SelVal = value;
            rowCharact.Collapsed = true;
        }
        
        /// <summary>
        /// Hook called once per source row in SetValueAllowances; the base does nothing.
        /// </summary>
        protected virtual void OnSetAllowance(int iRow, Boolean allow)
        {
        }

        protected virtual void OnSelectionChanging(EventArgs e)
        {
            if (SelectionChanging != null) SelectionChanging.Invoke(this, e);
        }

        protected virtual void OnSelectionChanged(EventArgs e)
        {
            if (SelectionChanged != null) SelectionChanged.Invoke(this, e);
        }

        #endregion

        #region Grid handling
        
        /// <summary>
        /// Rebuilds all rows below the header from dvVPM, then restores each characteristic's
        /// collapse state. Redraw is off throughout, so the user sees only the finished tree.
        /// </summary>
        protected void RebindGrid()
        {
            OnBeforeRebindGrid();

            Redraw = false;
            Row = -1;   //Force new column 0 if tree to be
            charNodes.Row = null;

            Clear(ClearFlags.Content);
            // Keeps only the fixed header row.
            Rows.Count = 1;
            
            int charactId = 0;
            bool allowed = false;
            bool charNew = true;
            bool groupNew = false;

            foreach (System.Data.DataRowView dataRow in dvVPM)
            {
                VPMSet.ValueRow rowValue = (VPMSet.ValueRow)dataRow.Row;
                // Skips values whose characteristic is masked out, so neither a characteristic
                // node nor a group node is created for it.
                if ((rowValue.CharactRowByCharactValue.VisibleFlag & mVisibleMask) == 0) continue;

                // charNew starts true, so the first visible row always opens a characteristic node
                // even if its ID equals the initial 0.
                charNew = charNew || rowValue.IDCharact != charactId;
                if (charNew) {
                    AddCharactNode(rowValue.CharactRowByCharactValue);
                    charactId = rowValue.IDCharact;
                    charNew = false;
                    groupNew = true;
                } 

                // A new characteristic always opens a group; otherwise a group opens only when
                // Allowed flips, which the sort order lets happen at most once per characteristic.
                groupNew = groupNew || rowValue.Allowed != allowed;
                if (groupNew) {
                    AddGroupNode(rowValue.Allowed);
                    allowed = rowValue.Allowed;
                    groupNew = false;
                }
                AddValueNode(rowValue);
            }
            //Create array for tree collapse/expand
            if (Rows.Count > Rows.Fixed) charNodes.Row = Rows[Rows.Fixed];

            foreach (Node charNode in charNodes)
            {
                VPMSet.CharactRow rowCharact = GetCharactRow((charNode.Row).Index);

                // Because allowed values sort first, the last child is the disallowed group when
                // one exists; column 4 confirms it holds false before the stored DisAllowCollapsed
                // is applied.
                Node n = charNode.GetNode(NodeTypeEnum.LastChild); //Group other than Allow
                OnAfterCharactExpand(charNode);
                if (n != null && Convert.ToBoolean(this[n.Row.Index, 4]) == false)  {
                    n.Collapsed = rowCharact.DisAllowCollapsed;
                }

                charNode.Collapsed = rowCharact.Collapsed;
            }

            SetHeader(); //if there is some changes then update  the header
            // Setting Row while focused triggers OnRowColChange, which calls SetHeader again for
            // the new rows.
            if (this.Focused) Row = 0;//force an update of the header
            Redraw = true;
        }

        /// <summary>
        /// Appends a level-0 node with name, selection, unit and ID in columns 1 to 4. When a value
        /// is selected, column 0 gets the button style, whose button resets the characteristic
        /// through OnCellButtonClick.
        /// </summary>
        protected Node AddCharactNode(VPMSet.CharactRow rowCharact)
        {
            Node charNode = Rows.InsertNode(Rows.Count, 0);
            Color propCol = GetPropColor(rowCharact.ID);
            charNode.Row.Style = GetMixedStyle(stCharact, propCol);
            if (!string.IsNullOrEmpty(rowCharact.SelVal)) SetCellStyle(charNode.Row.Index, 0, GetMixedStyle(stCharactButton, propCol));
            this[charNode.Row.Index, 1] = rowCharact.DispName;
            this[charNode.Row.Index, 2] = rowCharact.SelVal;
            this[charNode.Row.Index, 3] = rowCharact.DispUnit;
            this[charNode.Row.Index, 4] = rowCharact.ID;
            return charNode;
        }

        /// <summary>
        /// Level-1 node; column 4 stores the Allowed flag that TrySelectValue, OnAfterCollapse and
        /// RebindGrid read back.
        /// </summary>
        protected Node AddGroupNode(Boolean allowed)
        {
            Node charGroup = Rows.InsertNode(Rows.Count, 1);
            this[charGroup.Row.Index, 1] = allowed ? LR_ALLOWED : LR_DISALLOWED;
            this[charGroup.Row.Index, 4] = allowed;
            charGroup.Row.Style = allowed ? stGroupAllow : stGroupDisallow;
            return charGroup;
        }

        /// <summary>
        /// Level-2 node holding the value text that SelectValue copies into the characteristic's
        /// selection.
        /// </summary>
        protected Node AddValueNode(VPMSet.ValueRow rowValue)
        {
            Node valueGroup = Rows.InsertNode(Rows.Count, 2);
            valueGroup.Row.Style = rowValue.Allowed ? stValueAllow : stValueDisallow;
            this[valueGroup.Row.Index, 1] = rowValue.StrVal;
            this[valueGroup.Row.Index, 4] = rowValue.Allowed;
            return valueGroup;
        }

        protected virtual void OnBeforeRebindGrid()
        {
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            TrySelectValue(MouseRow);
        }

        /// <summary>
        /// Editing is allowed only in column 0 of characteristic rows, which is where the reset
        /// button appears.
        /// </summary>
        protected override void OnBeforeEdit(RowColEventArgs e)
        {
            Node node = Rows[e.Row].Node;
            e.Cancel = node == null || node.Level > 0 || e.Col > 0;
            if (!e.Cancel) base.OnBeforeEdit(e);
        }

        /// <summary>
        /// e.Row is the characteristic row because OnBeforeEdit allows only those cells.
        /// </summary>
        protected override void OnCellButtonClick(RowColEventArgs e)
        {
            base.OnCellButtonClick(e);
            if (!e.Cancel) ResetCharact(e.Row);
        }

        /// <summary>
        /// Stores collapse state in the data so RebindGrid can restore it. Expanding a
        /// characteristic again hides its allowed-group row.
        /// </summary>
        protected override void OnAfterCollapse(RowColEventArgs e)
        {
            base.OnAfterCollapse(e);
            Node node = Rows[e.Row].Node;

            switch (node.Level)
            {
                case 0:
                    GetCharactRow(node.Row.Index).Collapsed = node.Collapsed;
                    OnAfterCharactExpand(node);
                    break;
                case 1:
                    if (Convert.ToBoolean(this[node.Row.Index, 4]) == false)
                    {
                        GetCharactRow(node.GetNode(NodeTypeEnum.Parent).Row.Index).DisAllowCollapsed = node.Collapsed;
                    }
                    break;
                default:
                    break;
            }
        }

        protected override void OnRowColChange(EventArgs e)
        {
            base.OnRowColChange(e);
            SetHeader(); //Update header if neccesary
        }

        /// <summary>
        /// Moving to the header row raises OnRowColChange, which refreshes the header.
        /// </summary>
        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            Row = 0; //force an update of the header
        }

        /// <summary>
        /// Row -1 makes SetHeader restore the column captions; any exception from the selection
        /// change is ignored so base handling still runs.
        /// </summary>
        protected override void OnLostFocus(EventArgs e)
        {
            try
            {
                Row = -1;
            }
            catch (Exception ex) 
            { }

            base.OnLostFocus(e);
        }

        protected override void OnMouseMove(System.Windows.Forms.MouseEventArgs e)
        {
            base.OnMouseMove(e);
            HighLightRow();
        }

        protected override void OnMouseWheel(System.Windows.Forms.MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            HighLightRow();
        }

        protected override void OnMouseEnter(System.EventArgs e)
        {
            base.OnMouseEnter(e);
            HighLightRow();
        }

        protected override void OnMouseLeave(System.EventArgs e)
        {
            base.OnMouseLeave(e);
            Row = -1;
        }

        /// <summary>
        /// Hovering over a value row moves the cursor there, so the header shows that value's
        /// characteristic. Other rows, rows outside the data range and rows during RebindData are
        /// ignored.
        /// </summary>
        protected void HighLightRow()
        {
            if (isBinding) return;
            int iRow = MouseRow;
            if (!GeneralBase.IsInRange(iRow, Rows.Fixed, Rows.Count-1)) return;

            if (Rows[iRow].Node.Level == 2) Row = MouseRow;
        }

        /// <summary>
        /// On value rows the cursor always sits in column 1. On characteristic and group rows,
        /// Return and Left go to column 0 (tree and reset button), and Right goes to the last
        /// column.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (Row >= Rows.Fixed)
            {
                if (Rows[Row].Node.Level > 1)
                    Col = 1;
                else
                {
                    switch (e.KeyCode)
                    {
                        case Keys.Return:
                        case Keys.Left:
                            Col = 0;
                            break;
                        case Keys.Right:
                            Col = Cols.Count - 1;
                            break;
                        default:
                            break;
                    }
                }
            }
            base.OnKeyDown(e);
        }

        /// <summary>
        /// Only manual resizing of columns 0 to 2 is recorded as the new width baseline.
        /// </summary>
        protected override void OnBeforeResizeColumn(C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            isSizingCol = (e.Col < 3);
            base.OnBeforeResizeColumn(e);
        }

        protected override void OnAfterResizeColumn(C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            base.OnAfterResizeColumn(e);
            isSizingCol = false;
        }

        /// <summary>
        /// While a column is being resized, the current widths become the baseline. Otherwise
        /// column 0 is scaled and the change in control width is split between columns 1 and 2.
        /// </summary>
        protected override void ResizeColsCore()
        {
            double screenRatio = Base.Utils.GetScreenRatioX2();
            
            if (isSizingCol)
            {
                lastWidth0 = Cols[0].WidthDisplay;
                lastWidth1 = Cols[1].WidthDisplay;
                lastWidth2 = Cols[2].WidthDisplay;
            }
            else
            {
                Cols[0].WidthDisplay = (int)(lastWidth0 * screenRatio);
                // Example: lastWidth0 20 and a previous width of 254 give lastWidth 234; at a new
                // width of 265, d is 11, so column 1 grows by 5 and column 2 by 6.
                int d = Width - lastWidth - lastWidth0;
                int d1 = d / 2;
                lastWidth1 += d1;
                lastWidth2 += (d - d1);

                Cols[1].WidthDisplay = lastWidth1;
                Cols[2].WidthDisplay = lastWidth2;
                // The scrollbar allowance is applied only to the displayed widths, not to
                // lastWidth1 and lastWidth2, so it does not add up over repeated resizes.
                if (ScrollBarsVisible == ScrollBars.Vertical && screenRatio > 1.0)
                {                    
                    Cols[1].WidthDisplay -= (int)(8.0 * screenRatio);
                    Cols[2].WidthDisplay -= (int)(8.0 * screenRatio);
                }
            }
            lastWidth = Width - lastWidth0;
        }

        /// <summary>
        /// Applies the form's scaling factor to column 0 and the default row height, which the base
        /// scaling does not change.
        /// </summary>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            this.Cols[0].WidthDisplay = (int)(Cols[0].WidthDisplay * factor.Width);
            this.Rows.DefaultSize = Convert.ToInt32(Rows.DefaultSize * factor.Height);
        }

        /// <summary>
        /// Hidden from designer serialization, so the styles created in the constructor are not
        /// written into a form's designer code.
        /// </summary>
        [System.ComponentModel.DesignerSerializationVisibility(
                    System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public new string StyleInfo
        {
            get { return base.StyleInfo; }
            set { base.StyleInfo = value; }
        }

        #endregion

        #region Tools

        /// <summary>
        /// Selects only value rows whose parent group holds true in column 4, so clicks on
        /// disallowed values, groups or characteristics do nothing.
        /// </summary>
        protected void TrySelectValue(int gridRow)
        {
            if (gridRow < 0) return;
            
            Node node = Rows[gridRow].Node;
            if (node == null) return;

            if (node.Level == 2 && Convert.ToBoolean(this[node.GetNode(NodeTypeEnum.Parent).Row.Index, 4]))
            {
                SelectValue(gridRow);
            }
        }

        /// <summary>
        /// For an expanded characteristic, hides the allowed-group row so its values appear
        /// directly under the characteristic; disallowed groups stay visible.
        /// </summary>
        protected void OnAfterCharactExpand(Node charNode)
        {            
            if (charNode.Level > 0) return ;
            if (charNode.Collapsed) return ;

            Node valueNode = charNode.GetNode(NodeTypeEnum.FirstChild);
            if (valueNode != null && Convert.ToBoolean(this[valueNode.Row.Index, 4]))
            {
                valueNode.Row.Visible = false;
            }
        }

        /// <summary>
        /// Must be called while row 0 still holds the captions, because SetHeader overwrites those
        /// cells.
        /// </summary>
        protected void LoadHeaderStrings()
        {
            LR_HEAD_CHAR = Convert.ToString(this[0, 1]);
            LR_HEAD_VALUE = Convert.ToString(this[0, 2]);
            LR_HEAD_UNIT = Convert.ToString(this[0, 3]);
        }

        /// <summary>
        /// A negative Row restores the cached captions. A data row shows its characteristic's name,
        /// selection and unit in bold. Row 0 leaves the header unchanged.
        /// </summary>
        protected void SetHeader()
        {
            if (Row < 0)
            {
                this[0, 1] = LR_HEAD_CHAR;
                this[0, 2] = LR_HEAD_VALUE;
                this[0, 3] = LR_HEAD_UNIT;
                Rows[0].Style = this.stCaption;
                return;
            }
            else if (Row >= Rows.Fixed)
            {
                // we're on a cell, so display header
                VPMSet.CharactRow rowCharact = GetCharactRow(FindCharNode(Rows[Row].Node).Row.Index);
                this[0, 1] = rowCharact.DispName;
                this[0, 2] = rowCharact.SelVal;
                this[0, 3] = rowCharact.DispUnit;
                Rows[0].Style = this.stHighLightCaption;
            }
        }

        /// <summary>
        /// Walks parents up to level 0; the node passed in must belong to the tree.
        /// </summary>
        protected static Node FindCharNode(Node gridNode)
        {
            while (gridNode.Level != 0)
            {
                gridNode = gridNode.GetNode(NodeTypeEnum.Parent);
            }
            return gridNode;
        }

        #endregion
        
        /// <summary>
        /// Value of characteristic propID in source row iRow; it must match the StrVal of a Value
        /// row for that characteristic.
        /// </summary>
        protected virtual String GetStrValue(int iRow, int propID)
        {
            return "";
        }

        /// <summary>
        /// With the base value of 0, SetValueAllowances processes no rows and every value stays
        /// disallowed.
        /// </summary>
        protected virtual int GetSourceRowCount()
        {
            return 0;
        }

        /// <summary>
        /// Filters which characteristics take part in allowance computation; the base accepts all.
        /// </summary>
        protected virtual Boolean IsValidProp(int propID)
        {
            return true;
        }

        /// <summary>
        /// Colour mixed into the characteristic row style; the base returns Color.Empty.
        /// </summary>
        protected virtual Color GetPropColor(int propID)
        {
            return Color.Empty;
        }
    }
}
