/*
 * Extends the SuperGrid control with a fixed form font, fixed read-only and filter-header colours,
 * and event wiring set up in the constructor. Cell edits and data-binding completion feed rows
 * into BoundRowUpdated. Clicking a column's filter image clears that column's filter instead of
 * opening a popup. Header tooltips are routed through ToolTipC and the hosting FormC's tooltip.
 * Public helpers remove selected rows, colour or reset rows, and save and restore column filters
 * one level deep (FilterPush, then FilterPop). They also store and restore column widths as a
 * "name=value|name=value" string.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Properties;
using DevComponents.DotNetBar.SuperGrid;
using DevComponents.DotNetBar.SuperGrid.Style;

namespace AlleVia.Common.UserInterfaces.Controls
{
    [ToolboxItem(true)]
    [Description("Datagrid, the best one around")]
    public class DataGridC : SuperGridControl, IVisitable, IWithToolTip
    {
        /// <summary>
        /// Filter state saved by FilterPush, one tuple per column in column order: filter
        /// expression, display value, filter value. Null means nothing is saved; FilterPop resets
        /// it to null after each use.
        /// </summary>
        private List<Tuple<string, object, object>> _savedfilter;

        public DataGridC()
        {
            // Keeps the size, style and unit but swaps the family for the form font, the same rule
            // the Font setter applies later.
            if (Font.Name != Defaults.Style_FormFontName)
            {
                base.Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            }
            PrimaryGrid.RowWhitespaceClickBehavior = RowWhitespaceClickBehavior.ClearSelection;

            if (DesignMode == false)
            {
                // Purges on every deletion, so deleted rows are removed from the grid rather than
                // left in it marked as deleted.
                RowDeleted += (s, e) => { PrimaryGrid.PurgeDeletedRows(); };
                // A single cell edit reports the whole row that owns the cell.
                CellValueChanged += (s, e) => { OnBoundRowUpdated(e.GridCell.GridRow); };
                // After binding, every top-level row is reported once; OnBoundRowUpdated itself
                // skips the insert row and any deleted rows.
                DataBindingComplete += (s, e) =>
                    {
                        for (int i = 0; i < PrimaryGrid.Rows.Count; i++)
                        {
                            OnBoundRowUpdated(PrimaryGrid.Rows[i] as GridRow);
                        }
                    };
                // The popup never opens. Clicking the header filter image, which is set to a reset
                // icon below, clears that column's filter expression.
                FilterPopupOpening += (s, e) =>
                    {
                        e.Cancel = true;
                        e.GridColumn.FilterExpr = "";
                    };
                PrimaryGrid.ColumnHeader.FilterImage = Resources._16_ResetFilter.ToBitmap();
            }

            // Shows the column's own ToolTip only while the pointer is over a header's content
            // area. Blanking e.ToolTip stops the grid from showing its own tooltip, and the form's
            // tooltip is shown at the cursor instead. Outside that area the tooltip text is
            // cleared.
            GetColumnHeaderToolTip += (s, e) =>
                {
                    if (e.GridColumn != null && e.HitArea == HeaderArea.InContent)
                    {
                        ((IWithToolTip) this).ToolTipC = e.GridColumn.ToolTip;
                        e.ToolTip = string.Empty;
                        FormC f = FindForm() as FormC;
                        if (f != null)
                        {
                            f.ttToolTip.CheckTooltipPosition = false;
                            f.ttToolTip.PositionBelowControl = false;
                            f.ttToolTip.ShowTooltip(this, System.Windows.Forms.Cursor.Position);
                        }
                    }
                    else
                    {
                        ((IWithToolTip) this).ToolTipC = string.Empty;
                    }
                };
            // Any movement over cells or any cell click clears the header tooltip; because the
            // setter raises ToolTipCChanged on every empty value, these fire the event repeatedly.
            CellMouseMove += (s, e) =>
                {
                    ((IWithToolTip) this).ToolTipC = string.Empty;
                };
            CellClick += (s, e) =>
            {
                ((IWithToolTip)this).ToolTipC = string.Empty;
            };

            MouseMove += (s, e) =>
                {
                    // Clears the tooltip once the pointer leaves the header's vertical band, above
                    // its Top or below its Bottom.
                    if (e.Y > PrimaryGrid.ColumnHeader.Bounds.Bottom || e.Y < PrimaryGrid.ColumnHeader.Bounds.Top)
                    {
                        ((IWithToolTip) this).ToolTipC = string.Empty;
                    }
                };

            // These defaults are what ResetRowStyle copies back into a row, so changing them here
            // also changes what a reset row looks like.
            DefaultVisualStyles.FilterColumnHeaderStyles.Default.Background.Color1 = Color.LightYellow;
            DefaultVisualStyles.FilterColumnHeaderStyles.Default.TextColor = Color.Black;

            DefaultVisualStyles.CellStyles.ReadOnly.TextColor = Color.Black;
            DefaultVisualStyles.CellStyles.ReadOnly.Background.Color1 = Color.WhiteSmoke;
            DefaultVisualStyles.CellStyles.ReadOnlyMouseOver.TextColor = Color.Black;
            DefaultVisualStyles.CellStyles.ReadOnlyMouseOver.Background.Color1 = Color.Silver;
            DefaultVisualStyles.CellStyles.ReadOnlySelected.TextColor = Color.Black;
            DefaultVisualStyles.CellStyles.ReadOnlySelected.Background.Color1 = Color.CadetBlue;
            DefaultVisualStyles.CellStyles.ReadOnlySelectedMouseOver.TextColor = Color.Black;
            DefaultVisualStyles.CellStyles.ReadOnlySelectedMouseOver.Background.Color1 = Color.CadetBlue;
        }

        protected override void OnMouseDoubleClick(System.Windows.Forms.MouseEventArgs e)
        {
            // While Delete is held, double-clicks are swallowed and never reach the grid.
            if (_deleteDown) return;

            base.OnMouseDoubleClick(e);
        }

        /// <summary>
        /// Whether Delete is held down, tracked from the grid's own key events.
        /// </summary>
        private bool _deleteDown;

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete) _deleteDown = true;
            base.OnKeyDown(e);
        }

        protected override void OnKeyUp(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete) _deleteDown = false;
            base.OnKeyUp(e);
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            // Ctrl+C arrives in KeyPress as character code 3. The exact match on Control means
            // that Ctrl+Shift+C falls through to the base handler.
            if (e.KeyChar == 3 && ModifierKeys == Keys.Control)
            {
                e.Handled = true;
                // Marks the key as handled so the base grid does not also process it.
                PrimaryGrid.CopySelectedCellsToClipboard(false, false);
            }
            else
            {
                base.OnKeyPress(e);
            }
        }

        #region Visitable Members

        /// <summary>
        /// Hidden from the property grid and never written by the designer.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public bool HasContextMenu { get; set; }

        [Browsable(false)]
        public new Font Font
        {
            get { return base.Font; }
            set
            {
                // Setting any font keeps only its size, style, unit and GDI settings; the family
                // is always replaced by the form font.
                base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont);
            }
        }

        /// <summary>
        /// Visits the grid first and then each column in order. A column that implements IVisitable
        /// dispatches itself, so it can visit its own items; any other column goes to the
        /// GridColumn visitor.
        /// </summary>
        public void Accept(IVisitor Visitor)
        {
            // Visit the grid
            Visitor.GetVisitorForType<DataGridC>().Visit(this);
            // Visit each item in the grid
            foreach (GridColumn OInColumn in PrimaryGrid.Columns)
            {
                IVisitable OInColumnVis = OInColumn as IVisitable;
                // If item in grid is visitable, visit it's own items
                if (OInColumnVis != null)
                {
                    OInColumnVis.Accept(Visitor);
                }
                else
                {
                    Visitor.GetVisitorForType<GridColumn>().Visit(OInColumn);
                }
            }
        }

        #endregion

        #region Methods

        

        /// <summary>
        /// Removes the selected rows.
        /// </summary>
        /// <param name="DoPurge">Delete it right away or second time around.</param>
        public void RemoveSelectedRows(bool DoPurge = true)
        {
            // Does nothing while a cell editor is open.
            if (EditorActive) return;

            // The selection is copied into a list first, because removing rows changes the
            // selected-rows collection being enumerated. The insert row is never removed.
            foreach (GridRow Row in PrimaryGrid.SelectedRows.Cast<GridRow>().ToList())
            {
                if (Row.IsInsertRow == false) PrimaryGrid.Rows.Remove(Row);
            }

            // With DoPurge false, the removed rows stay until some later purge.
            if (DoPurge) PrimaryGrid.PurgeDeletedRows();
        }

        /// <summary>
        /// This will reset the row cell styles to default, to clean up unused rows and reuse just like the PurgeRows of the GridControl
        /// </summary>
        public void ResetStyles()
        {
            // Only top-level rows are iterated here; ResetRowStyle recurses into nested rows.
            foreach (GridElement Item in PrimaryGrid.Rows)
            {
                if (Item is GridRow)
                    ResetRowStyle((GridRow) Item);
            }
        }

        /// <summary>
        /// Copies only the background Color1 of the eight cell-style states back from
        /// DefaultVisualStyles; text colours and other style settings on the row are left
        /// untouched. It then recurses through the row's child rows.
        /// </summary>
        public void ResetRowStyle(GridRow Row)
        {
            Row.CellStyles.ReadOnly.Background.Color1 = DefaultVisualStyles.CellStyles.ReadOnly.Background.Color1;
            Row.CellStyles.ReadOnlyMouseOver.Background.Color1 = DefaultVisualStyles.CellStyles.ReadOnlyMouseOver.Background.Color1;
            Row.CellStyles.ReadOnlySelected.Background.Color1 = DefaultVisualStyles.CellStyles.ReadOnlySelected.Background.Color1;
            Row.CellStyles.ReadOnlySelectedMouseOver.Background.Color1 = DefaultVisualStyles.CellStyles.ReadOnlySelectedMouseOver.Background.Color1;
            Row.CellStyles.Default.Background.Color1 = DefaultVisualStyles.CellStyles.Default.Background.Color1;
            Row.CellStyles.Selected.Background.Color1 = DefaultVisualStyles.CellStyles.Selected.Background.Color1;
            Row.CellStyles.MouseOver.Background.Color1 = DefaultVisualStyles.CellStyles.MouseOver.Background.Color1;
            Row.CellStyles.SelectedMouseOver.Background.Color1 = DefaultVisualStyles.CellStyles.SelectedMouseOver.Background.Color1;

            foreach (GridElement SubRow in Row.Rows)
            {
                if (SubRow is GridRow)
                    ResetRowStyle((GridRow)SubRow);
            }
        }
        /// <summary>
        /// Makes a row appear different than the rest of the rows for being an partial error styling
        /// </summary>
        /// <param name="row">Grid Row</param>
        public void MarkGridRowAsError(GridRow row)
        {
            // Normal and hover states get light pink. Every selected state and every read-only
            // state gets deep pink, so a read-only error row looks the same as a selected one.
            row.CellStyles.Default.Background.Color1 = Color.LightPink;
            row.CellStyles.Selected.Background.Color1 = Color.DeepPink;
            row.CellStyles.MouseOver.Background.Color1 = Color.LightPink;
            row.CellStyles.SelectedMouseOver.Background.Color1 = Color.DeepPink;

            row.CellStyles.ReadOnlyMouseOver.Background.Color1 = Color.DeepPink;
            row.CellStyles.ReadOnlySelected.Background.Color1 = Color.DeepPink;
            row.CellStyles.ReadOnlySelectedMouseOver.Background.Color1 = Color.DeepPink;
            row.CellStyles.ReadOnly.Background.Color1 = Color.DeepPink;
        }

        public void MarkGridRowWithColor(GridRow row, Color Color)
        {
            // Applies one colour to all eight states, so selection and hover no longer change the
            // row's background; ResetRowStyle undoes it.
            row.CellStyles.Default.Background.Color1 = Color;
            row.CellStyles.Selected.Background.Color1 = Color;
            row.CellStyles.MouseOver.Background.Color1 = Color;
            row.CellStyles.SelectedMouseOver.Background.Color1 = Color;

            row.CellStyles.ReadOnlyMouseOver.Background.Color1 = Color;
            row.CellStyles.ReadOnlySelected.Background.Color1 = Color;
            row.CellStyles.ReadOnlySelectedMouseOver.Background.Color1 = Color;
            row.CellStyles.ReadOnly.Background.Color1 = Color;
        }

        /// <summary>
        /// Restores the column filters saved by FilterPush.
        /// </summary>
        public void FilterPop()
        {
            // Nothing to restore if no push happened or the last push was already popped.
            if (_savedfilter == null)
            {
                return;
            }

            // If columns were added or removed since the push, the saved state is dropped without
            // being applied, because the entries are matched to columns by index.
            if (_savedfilter.Count != PrimaryGrid.Columns.Count)
            {
                _savedfilter = null;
                return;
            }

            for (int i = 0; i < _savedfilter.Count; i++)
            {
                PrimaryGrid.Columns[i].FilterExpr = _savedfilter[i].Item1;
                PrimaryGrid.Columns[i].FilterDisplayValue = _savedfilter[i].Item2;
                PrimaryGrid.Columns[i].FilterValue = _savedfilter[i].Item3;
            }

            // Clearing here lets the next FilterPush save again.
            _savedfilter = null;
        }

        /// <summary>
        /// Saves the current column filters for later.
        /// </summary>
        public void FilterPush()
        {
            // Saves only when the filter row is visible and filtering is enabled; otherwise
            // nothing is saved and a later FilterPop is a no-op.
            if (PrimaryGrid.Filter.Visible == false)
            {
                return;
            }

            if (PrimaryGrid.EnableFiltering == false)
            {
                return;
            }

            // A second push before a pop is ignored. For example, push A, change the filters to B,
            // push again, then pop: this restores A.
            if (_savedfilter != null)
            {
                return;
            }

            _savedfilter = new List<Tuple<string,object,object>>();

            for (int i = 0; i < PrimaryGrid.Columns.Count; i++)
            {
                _savedfilter.Add(Tuple.Create<string, object, object>(PrimaryGrid.Columns[i].FilterExpr, PrimaryGrid.Columns[i].FilterDisplayValue, PrimaryGrid.Columns[i].FilterValue));
            }
        }

        public string GetColumnWidths()
        {
            // Takes only columns that have a non-blank name and an auto-size mode other than None.
            return GetColumnWidths(PrimaryGrid.Columns.Cast<GridColumn>()
                                              .Where(x => x.AutoSizeMode != ColumnAutoSizeMode.None && string.IsNullOrWhiteSpace(x.Name) == false)
                                              .Select(x => x.Name));
        }

        public string GetColumnWidths(IEnumerable<string> ColumnNames)
        {
            string Widths = "";
            foreach (var Name in ColumnNames)
            {
                try
                {
                    // A lookup that throws is caught below, so that column is skipped. The
                    // separator is added only after a successful lookup, which keeps the string
                    // free of stray bars.
                    GridColumn Column = PrimaryGrid.Columns[Name];
                    if (Widths != "")
                    {
                        Widths += "|";
                    }

                    // The grid-level mode, not the column's own, picks the value. In AllCells mode
                    // the fill weight is stored, otherwise the pixel width, for example
                    // "Name=120|Price=80".
                    if (PrimaryGrid.ColumnAutoSizeMode == ColumnAutoSizeMode.AllCells)
                    {
                        Widths += Name + "=" + Column.FillWeight;
                    }
                    else
                    {
                        Widths += Name + "=" + Column.Width;
                    }
                }
                catch { }
            }

            return Widths;
        }

        public void SetColumnWidths(string WidthInfo)
        {
            if (string.IsNullOrWhiteSpace(WidthInfo))
            {
                return;
            }

            // Each entry is split at its first '='. An entry with no '=', a value that int.Parse
            // rejects, or a column that cannot be set throws, and the catch skips just that entry.
            // For example, "Name=120|Price=x" sets Name to 120 and leaves Price unchanged.
            string[] Widths = WidthInfo.Split('|');
            
            foreach (string Width in Widths)
            {
                try
                {
                    int index = Width.IndexOf('=');
                    string Key = Width.Substring(0, index);
                    int Value = int.Parse(Width.Substring(index + 1));

                    // This must match the grid mode that was in effect when GetColumnWidths built
                    // the string, or a fill weight is applied as a width or the reverse.
                    if (PrimaryGrid.ColumnAutoSizeMode == ColumnAutoSizeMode.AllCells)
                    {
                        PrimaryGrid.Columns[Key].FillWeight = Value;
                    }
                    else
                    {
                        PrimaryGrid.Columns[Key].Width = Value;
                    }
                }
                catch { }
            }
        }

        public List<DataItemType> SelectedDataItems<DataItemType>() where DataItemType : class
        {
            // Skips the insert row and deleted rows. Because "as" is used, a row whose DataItem is
            // not of the requested type adds a null entry instead of throwing.
            return PrimaryGrid.SelectedRows.Cast<GridRow>().Where(x => x.IsInsertRow == false && x.IsDeleted == false).Select(x => x.DataItem as DataItemType).ToList();
        }

        #endregion

        /// <summary>
        /// Raised for each bound row reported by a cell edit or by data-binding completion.
        /// </summary>
        public event EventHandler<GridRowUpdatedEventArgs> BoundRowUpdated;

        protected virtual void OnBoundRowUpdated(GridRow Row)
        {
            // Nothing is checked or scheduled when there are no subscribers.
            if (BoundRowUpdated != null)
            {
                // Unbound grids never raise the event.
                if (PrimaryGrid.DataSource == null)
                {
                    return;
                }

                // Skips rows that are missing, deleted, the insert row, or no longer attached to a
                // panel or grid.
                if (Row == null || Row.IsDeleted || Row.IsInsertRow || Row.GridPanel == null || Row.SuperGrid == null)
                {
                    return;
                }

                // A row can be attached before its data item is set. The report is then retried
                // instead of being raised with no item.
                if (Row.DataItem == null)
                {
                    // For some reason the grid itself will get blocked and so we will use another way of delaying our updates in this case
                    Task T = new Task(() =>
                    {
                        // The wait runs on a pool thread, and BeginInvoke brings the retry back to
                        // the UI thread.
                        System.Threading.Thread.Sleep(100); // Give it a 100ms
                        this.BeginInvoke(new Action(() =>
                            {
                                ((GridRow)Row.GridPanel.Rows[Row.GridPanel.Rows.Count - 1]).SetActive();
                                OnBoundRowUpdated(Row);
                                Row.SetActive(true);
                            }
                        ));
                    });
                    T.Start();
                    return;
                }

                BoundRowUpdated(this, new GridRowUpdatedEventArgs(Row));
            }
        }

        public event EventHandler ToolTipCChanged;

        protected virtual void OnToolTipCChanged(EventArgs e)
        {
            if (ToolTipCChanged != null)
            {
                ToolTipCChanged(this, e);
            }
        }

        string _tooltip;
        string IWithToolTip.ToolTipC
        {
            get
            {
                return _tooltip;
            }
            set
            {
                // Null is stored as an empty string. The event fires when the text changes, and
                // also on every empty assignment even when nothing changed. For example, setting
                // "A" twice raises it once, but setting "" twice raises it twice.
                bool Changes = _tooltip != value;

                _tooltip = value;
                if (_tooltip == null)
                {
                    _tooltip = string.Empty;
                }

                if (Changes || _tooltip.Length == 0)
                {
                    OnToolTipCChanged(EventArgs.Empty);
                }
            }
        }
    }
}
