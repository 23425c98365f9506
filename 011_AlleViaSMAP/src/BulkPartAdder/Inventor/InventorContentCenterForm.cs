/*
 * Drives a dialog for browsing Inventor Content Center, with a category tree on the left, a list
 * of subcategories and families, and a grid holding the selected family's table rows. When the
 * form is shown it reads the Content Center top node and fills the tree. Clicks on tree nodes or
 * on category list items call ProcessTreeNode to rebuild the list, and selecting a family fills
 * the grid. OK or a row-header double click validates the choice and records in the grid's Tag
 * whether only selected rows count. Failures go through SetWorkspaceToErrorState, which empties
 * the views and blocks further tree clicks.
 */
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using AlleVia.SMAP.Base.Controls.ToolTip;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Inventor;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using AlleVia.SMAP.Base.Cad;
using AlleVia.SMAP.Base.Controls;
using View = System.Windows.Forms.View;

namespace AlleVia.SMAP.BulkPartAdder.Inventor
{

	public partial class InventorContentCenterForm
	{
		
		/// <summary>
		/// One-shot flag read by contentCenterForm_Closing: when it is true, the next close is
		/// cancelled and the flag is cleared, so an OK click that fails validation leaves the
		/// dialog open.
		/// </summary>
		bool m_cancelClose = false;
		/// <summary>
		/// Text of the last clicked tree node, either as "Parent\Node" or as just the node text for
		/// a top-level node; familyListView_MouseDown also sets it and uses it as the header
		/// prefix.
		/// </summary>
		string m_lastSelectedTreeNodeText;
		/// <summary>
		/// Display name of the category list item last clicked; it is emptied when a click hits a
		/// family or empty space.
		/// </summary>
		string m_lastSelectedListViewItemCategoryText;
		/// <summary>
		/// Passed as the abort callback to Image.GetThumbnailImage and left null.
		/// </summary>
		Image.GetThumbnailImageAbort m_callb = null;
		/// <summary>
		/// Set only by SetWorkspaceToErrorState; once it is true, categoriesTreeView_MouseDown
		/// ignores all clicks.
		/// </summary>
		bool m_LoadingFailed = false;
        void contentCenterForm_Shown(object sender, EventArgs e)
        {
            try
            {
                global::Inventor.Application invApp = InvUtilities.Instance();

                // The top node is kept in the Tag of a TreeNode that is never added to the tree,
                // so ProcessTreeNode can read it the same way as any tree node.
                var tempTreeNode = new TreeNode();
                // Up to five reads of the top node, with a 1.5 s sleep on the UI thread after each
                // failure. For example, four failures and then a success end with isConnected
                // true, while five failures take ctr from 5 down to 0 and leave isConnected false
                // after about 7.5 s.
                int ctr = 5;
                bool isConnected = false;
                while (ctr > 0)
                {
                    try
                    {
                        tempTreeNode.Tag = invApp.ContentCenter.TreeViewTopNode;
                        // Setting ctr to 0 ends the loop after the first successful read.
                        ctr = 0;
                        isConnected = true;
                    }
                    catch
                    {
                        System.Threading.Thread.Sleep(1500);
                        ctr -= 1;
                    }
                }

                if (isConnected)
                {
                    //Initialize with tree root node.
                    ProcessTreeNode((ContentTreeViewNode)tempTreeNode.Tag, tempTreeNode, true);

                    //Expand level 2, this is normally a global library select it.
                    tempTreeNode.Expand();
                    //Show items for the first category.
                    categoriesTreeView.SelectedNode = categoriesTreeView.Nodes[0];
                    // Processes the first top-level category with its own tree node as parent, so
                    // its children are added under it, the node is renamed Loaded, and the list
                    // shows its contents.
                    ProcessTreeNode((ContentTreeViewNode)categoriesTreeView.SelectedNode.Tag, categoriesTreeView.SelectedNode);
                    categoriesTreeView.SelectedNode.Expand();
                }
                else
                {
                    SetWorkspaceToErrorState("!isConnected");
                }

                //Set focus on Cancel button (needed properly handle Enter key).
                cancelButton.Focus();
            }
            catch (Exception ex)
            {
                SetWorkspaceToErrorState(ex.Message);
            }
        }

        void contentCenterForm_Closing(object sender, FormClosingEventArgs e)
        {
            if (m_cancelClose)
            {
                m_cancelClose = false;
                // Only this one close is cancelled; the flag is reset so the next close goes
                // through.
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Handles generateButton, whose DialogResult is OK, so a modal form closes after this
        /// handler returns; an early return leaves m_cancelClose true, and
        /// contentCenterForm_Closing then cancels that close.
        /// </summary>
        void okButton_Click(object sender, EventArgs e)
        {
            //Prevent the dialog from closing.
            m_cancelClose = true;

            if (!ValidateTableDataGridView())
            {
                return;
            }
            //Check whether all rows was selected, or only checked items (if "checked" checkbox was set to checked)
            if (onlyCheckedCheckBox.Checked)
            {
                // A value of 1 marks that only the grid's selected rows are to be used, and null
                // means all rows.
                tableDataGridView.Tag = 1;
            }
            else
            {
                tableDataGridView.Tag = null;
            }

            //Set flag that cancel close, and close, so OK result will be provided.
            m_cancelClose = false;
        }

        void cancelButton_Click(object sender, EventArgs e)
        {
            Close();
        }

        void categoriesTreeView_MouseDown(object sender, MouseEventArgs e)
        {
            try
            {
                if (m_LoadingFailed)
                {
                    return;
                }
                if (e.Button == MouseButtons.Left)
                {
                    // Because this works from MouseDown and HitTest, clicking the node that is
                    // already selected still reloads the list.
                    TreeViewHitTestInfo hit = categoriesTreeView.HitTest(e.X, e.Y);
                    if (hit.Node != null)
                    {
                        familyViewHeaderLbl.Text = "";

                        if (hit.Node != null)
                        {
                            if (hit.Node.Parent != null)
                            {
                                // For example, a node "Bolts" under "Fasteners" gives
                                // "Fasteners\Bolts"; only the direct parent is included, never
                                // deeper ancestors.
                                m_lastSelectedTreeNodeText = hit.Node.Parent.Text + "\\" + hit.Node.Text;
                            }
                            else
                            {
                                m_lastSelectedTreeNodeText = hit.Node.Text;
                            }
                            familyViewHeaderLbl.Text = m_lastSelectedTreeNodeText;

                            // A node named Loaded already has its child tree nodes, so passing
                            // null rebuilds only the list and grid and does not add the children a
                            // second time.
                            if (hit.Node.Name.Equals("Loaded"))
                            {
                                ProcessTreeNode((ContentTreeViewNode)hit.Node.Tag, (TreeNode)null);
                            }
                            else
                            {
                                ProcessTreeNode((ContentTreeViewNode)hit.Node.Tag, (TreeNode)hit.Node);
                            }
                            hit.Node.Expand();
                        }
                        else
                        {
                            m_lastSelectedTreeNodeText = "";
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                SetWorkspaceToErrorState(ex.Message);
            }
        }

        void familyListView_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Skips reloading when the selected item's table is already shown.
                // m_familiesListViewLastSelItem is set only for family items, so selecting a
                // category always passes this check.
                if ((familyListView.SelectedItems.Count > 0) && (!familyListView.SelectedItems[0].Equals(m_familiesListViewLastSelItem)))
                {
                    Cursor = Cursors.WaitCursor;
                    tableViewHeaderLbl.Text = "";
                    tableDataGridView.Visible = false;
                    familyGridViewLoadingLabel.Visible = true;
                    tableDataGridView.Columns.Clear();
                    tableDataGridView.Rows.Clear();

                    //Get available properties of the content family.
                    try
                    {
                        // Category items carry a ContentTreeViewNode in Tag and have no table;
                        // only ContentFamily items fill the grid.
                        if (!familyListView.SelectedItems[0].Name.Equals("Category"))
                        {
                            ContentFamily cf = null;
                            if (familyListView.SelectedItems[0].Tag is ContentFamily)
                            {
                                cf = (ContentFamily)familyListView.SelectedItems[0].Tag;
                                if (cf != null)
                                {
                                    // Content Center collections are indexed from 1, so the loop
                                    // runs from 1 to Count inclusive. Each grid column is keyed by
                                    // its internal name, headed by its display heading, and tagged
                                    // with a ColumnInfo of heading, data type and units.
                                    for (var i = 1; i <= cf.TableColumns.Count; i++)
                                    {
                                        tableDataGridView.Columns.Add(cf.TableColumns[i].InternalName, cf.TableColumns[i].DisplayHeading);
                                        tableDataGridView.Columns[tableDataGridView.ColumnCount - 1].Tag = new InvUtilities.ColumnInfo(cf.TableColumns[i].DisplayHeading, cf.TableColumns[i].DataType, cf.TableColumns[i].Units.ToString());
                                    }

                                    foreach (ContentTableRow cr in cf.TableRows)
                                    {
                                        List<string> items = new List<string>();
                                        // Builds one string per column in column order, so each
                                        // row array lines up with the columns added above; a
                                        // family with 3 columns and 10 rows gives 10 grid rows of
                                        // 3 values each.
                                        for (var curColumn = 1; curColumn <= cf.TableColumns.Count; curColumn++)
                                        {
                                            items.Add(cr[curColumn].Value);
                                        }
                                        tableDataGridView.Rows.Add(items.ToArray());
                                    }
                                }
                                tableViewHeaderLbl.Text = familyListView.SelectedItems[0].Text;
                                //Setting last selected item to current one.
                                m_familiesListViewLastSelItem = familyListView.SelectedItems[0];
                            }
                        }
                    }
                    catch (System.Runtime.InteropServices.COMException ex)
                    {
                        // COM errors from the family data are only reported here. The grid stays
                        // cleared and the workspace is not put into the error state.
                        MsgBox.Create().Show(ex.Message + System.Environment.NewLine + System.Environment.NewLine + "Please restart Content Center dialog.");
                    }
                    familyGridViewLoadingLabel.Visible = false;
                    tableDataGridView.Visible = true;
                    Cursor = Cursors.Default;

                }
            }
            catch (Exception ex)
            {
                SetWorkspaceToErrorState(ex.Message);
            }
        }

        void familyListView_MouseDown(object sender, MouseEventArgs e)
        {
            try
            {
                // Clicking a category item drills into it: the header shows the parent's name and
                // the category's name, and ProcessTreeNode gets a null tree node, so only the list
                // and grid are rebuilt and the tree is left unchanged.
                if ((familyListView.HitTest(e.Location).Item != null) && (familyListView.HitTest(e.Location).Item.Name.Equals("Category", System.StringComparison.OrdinalIgnoreCase)))
                {
                    if (((ContentTreeViewNode)familyListView.HitTest(e.Location).Item.Tag).ParentNode != null)
                    {
                        // When the category has no parent node, the previous tree text is kept as
                        // the prefix.
                        m_lastSelectedTreeNodeText = ((ContentTreeViewNode)familyListView.HitTest(e.Location).Item.Tag).ParentNode.DisplayName;
                    }
                    m_lastSelectedListViewItemCategoryText = ((ContentTreeViewNode)familyListView.HitTest(e.Location).Item.Tag).DisplayName;
                    familyViewHeaderLbl.Text = m_lastSelectedTreeNodeText + "\\" + m_lastSelectedListViewItemCategoryText;
                    ProcessTreeNode((ContentTreeViewNode)familyListView.HitTest(e.Location).Item.Tag, (TreeNode)null);
                }
                else
                {
                    m_lastSelectedListViewItemCategoryText = "";
                    familyViewHeaderLbl.Text = m_lastSelectedTreeNodeText;
                }
            }
            catch (Exception ex)
            {
                SetWorkspaceToErrorState(ex.Message);
            }
        }

        /// <summary>
        /// Accepts the dialog at once without the OK path, and sets Tag to 1 whatever the state of
        /// onlyCheckedCheckBox.
        /// </summary>
        void tableDataGridView_RowHeaderMouseDoubleClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (!ValidateTableDataGridView())
            {
                return;
            }
            // DialogResult is set before Close so the dialog returns OK; this path never sets
            // m_cancelClose.
            DialogResult = DialogResult.OK;
            tableDataGridView.Tag = 1;
            Close();
        }

        void thumbnailsMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                if (familyListView.View != View.LargeIcon)
                {
                    familyListView.View = View.LargeIcon;
                }
            }
            catch (Exception ex)
            {
                SetWorkspaceToErrorState(ex.Message);
            }
        }

        void listMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                if (familyListView.View != View.List)
                {
                    familyListView.View = View.List;
                }
            }
            catch (Exception ex)
            {
                SetWorkspaceToErrorState(ex.Message);
            }
        }

        void detailedListMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                if (familyListView.View != View.Details)
                {
                    familyListView.View = View.Details;
                    // The Details view shows columns, so their widths are recomputed from the
                    // current items.
                    SetFamilyListViewColumns();
                }
            }
            catch (Exception ex)
            {
                SetWorkspaceToErrorState(ex.Message);
            }
        }

        /// <summary>
        /// After a splitter drag, focus goes to the pane's control; neither split container is a
        /// tab stop.
        /// </summary>
        void mainSplitContainer_SplitterCMoved(object sender, EventArgs e)
        {
            categoriesTreeView.Focus();
        }

        void familiesSplitContainer_SplitterCMoved(object sender, EventArgs e)
        {
            familyListView.Focus();
        }

        /// <summary>
        /// Rebuilds the list for a content node, turning each child category into a tree node and
        /// list item and each family into a list item with a thumbnail. With isFirstlevel the tree
        /// is cleared and the children become top-level nodes only, with no list items. Otherwise
        /// they are also added under parentNode when one is given, and that node is renamed Loaded.
        /// </summary>
        void ProcessTreeNode(ContentTreeViewNode cn, TreeNode parentNode, bool isFirstlevel = false)
        {
            try
            {
                Cursor = Cursors.WaitCursor;
                ListViewItem li = null;

                categoriesTreeView.BeginUpdate();
                if (isFirstlevel)
                {
                    categoriesTreeView.Nodes.Clear();
                }

                // ListView.Clear removes columns as well as items, so the two columns are added
                // again on each call, and width -2 sizes a column to its header. Both image lists
                // are cleared together so that item image indexes stay in step.
                familyListView.Clear();
                familyListViewImageList.Images.Clear();
                familyListViewImageListBig.Images.Clear();
                familyListView.Columns.Add("Name", -2, HorizontalAlignment.Left);
                familyListView.Columns.Add("Description", -2, HorizontalAlignment.Left);
                tableViewHeaderLbl.Text = "";
                // The grid is emptied because it belongs to a family from the list being replaced.
                tableDataGridView.Visible = false;
                familyGridViewLoadingLabel.Visible = true;
                tableDataGridView.Columns.Clear();
                tableDataGridView.Rows.Clear();
                familyListView.BeginUpdate();
                familyListViewLoadingLabel.Visible = true;

                //Get the categories.
                foreach (ContentTreeViewNode curNode in cn.ChildNodes)
                {
                    //Add a new tree node entry.
                    TreeNode tn = new TreeNode() { Text = curNode.DisplayName, Tag = curNode };
                    // A new TreeNode has ImageIndex -1, so the icon lookup runs for every child.
                    if (tn.ImageIndex == -1)
                    {
                        //Get the small icon for the category.
                        string[] InternalNames = { curNode.InternalName };
                        // GetCategoryIcons returns one file name per internal name passed, and
                        // only the first is used. Only .ico files are loaded; otherwise no image
                        // is added, and the index below points at the last image already in the
                        // list, or at -1 if the list is empty.
                        string[] FileNames = InvUtilities.Instance().ContentCenter.CategoryManager.GetCategoryIcons(ref InternalNames);
                        if (FileNames[0].EndsWith(".ico", StringComparison.OrdinalIgnoreCase))
                        {
                            var Img = new Icon(FileNames[0]);
                            categoriesTreeViewImageList.Images.Add(Img);
                        }

                        tn.ImageIndex = categoriesTreeViewImageList.Images.Count - 1;
                        tn.SelectedImageIndex = categoriesTreeViewImageList.Images.Count - 1;
                    }
                    if (isFirstlevel)
                    {
                        categoriesTreeView.Nodes.Add(tn);
                    }
                    else
                    {
                        if (parentNode != null)
                        {
                            //Flag this parent node as loaded.
                            parentNode.Name = "Loaded";
                            parentNode.Nodes.Add(tn);
                        }

                        //In normal list view mode add category entries as list items
                        li = new ListViewItem(tn.Text, 0) { Tag = tn.Tag, Name = "Category" };
                        li.SubItems.Add(tn.ToolTipText);

                        //Get the small icon for the category.
                        string[] InternalNames = { curNode.InternalName };           
                        string[] FileNames = InvUtilities.Instance().ContentCenter.CategoryManager.GetCategoryIcons(ref InternalNames);
                        // The same icon goes into the small and the big list, so one ImageIndex
                        // serves both the list view and the thumbnail view.
                        if (FileNames[0].EndsWith(".ico", StringComparison.OrdinalIgnoreCase))
                        {
                            var Img = new Icon(FileNames[0]);
                            familyListViewImageList.Images.Add(Img);
                            familyListViewImageListBig.Images.Add(Img);
                        }

                        li.ImageIndex = familyListViewImageList.Images.Count - 1;
                        familyListView.Items.Add(li);
                    }
                }

                if (cn.Families.Count > 0)
                {
                    foreach (ContentFamily curFamily in cn.Families)
                    {
                        li = new ListViewItem(curFamily.DisplayName, 1) { Tag = curFamily };
                        li.SubItems.Add(curFamily.Description);

                        string[] InternalNames = { curFamily.InternalName };
                        // Thumbnails are loaded as images when the file ends in .jpg; any other
                        // file is opened as an icon.
                        string[] FileNames = InvUtilities.Instance().ContentCenter.FamilyManager.GetFamilyThumbnails(ref InternalNames, curFamily.LibraryInternalName, false);
                        if (FileNames[0].EndsWith(".jpg", StringComparison.OrdinalIgnoreCase))
                        {
                            // The full image goes to the 16x16 list, which scales it, and a 48x48
                            // thumbnail goes to the big list, whose image size is 48x36, so that
                            // list scales it again when it is added.
                            Image img = Image.FromFile(FileNames[0]);
                            familyListViewImageList.Images.Add(img);
                            familyListViewImageListBig.Images.Add(img.GetThumbnailImage(48, 48, m_callb, IntPtr.Zero));
                        }
                        else
                        {
                            //Image is a icon.
                            var Img = new Icon(FileNames[0]);
                            familyListViewImageList.Images.Add(Img);
                            var img = new Icon(FileNames[0], 48, 48);
                            familyListViewImageListBig.Images.Add(img);
                        }

                        // An image is added to both lists for every family, so Count - 1 is this
                        // family's image in each list.
                        li.ImageIndex = familyListViewImageList.Images.Count - 1;
                        familyListView.Items.Add(li);
                    }
                }

                //Select first item (to initialize the Table View tabel).
                if (familyListView.Items.Count > 0)
                {
                    familyListView.Items[0].Selected = true;
                }

                familyListViewLoadingLabel.Visible = false;
                SetFamilyListViewColumns();
            }
            catch (Exception ex)
            {
                MsgBox.Create().Show(ex.Message);
                SetWorkspaceToErrorState(ex.Message);
            }
            finally
            {
                // Runs on success and on failure alike, so the update blocks are ended, the
                // loading labels are hidden, the grid is shown again and the cursor is restored.
                categoriesTreeView.EndUpdate();
                categoriesTreeView.Refresh();
                familyListView.EndUpdate();
                familyListView.Refresh();
                tableDataGridView.Visible = true;
                familyListViewLoadingLabel.Visible = false;
                familyGridViewLoadingLabel.Visible = false;
                Cursor = Cursors.Default;
            }
        }

        void SetFamilyListViewColumns()
        {
            try
            {
                // Column widths are adjusted only in the Details view, the only view that shows
                // columns.
                if (familyListView.View == View.Details)
                {
                    for (var curColumn = 0; curColumn <= familyListView.Columns.Count - 1; curColumn++)
                    {
                        familyListView.Columns[curColumn].AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent);
                    }

                    // Column 1 is Description, added by ProcessTreeNode, and it is kept at least
                    // 75 px wide; for example, a content width of 40 becomes 75.
                    if (familyListView.Columns[1].Width < 75)
                    {
                        familyListView.Columns[1].Width = 75;
                    }
                }
            }
            catch (Exception ex)
            {
                SetWorkspaceToErrorState(ex.Message);
            }
        }

        /// <summary>
        /// Both OK and the row-header double click use this check. It requires that the last
        /// selected item is a family rather than a category, and that the grid is visible with at
        /// least one row. Each failure shows its own message.
        /// </summary>
        bool ValidateTableDataGridView()
        {
            if (!familyListView.Visible || m_familiesListViewLastSelItem == null || m_familiesListViewLastSelItem.Name.Equals("Category"))
            {
                MsgBox.Create().Show("No Part selected.");
                return false;
            }
            if (!tableDataGridView.Visible || tableDataGridView.RowCount < 1)
            {
                MsgBox.Create().Show("Members table containes no items. Cannot continue with parts generation.");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Replaces the tree with a single "Loading failed!" node with no icons, and empties the
        /// list, grid and headers. m_LoadingFailed stops further tree clicks. Because the grid rows
        /// are cleared, a later OK fails validation.
        /// </summary>
        void SetWorkspaceToErrorState(string message)
        {
            MsgBox.Create().Show(message);
            categoriesTreeView.Nodes.Clear();
            categoriesTreeView.ImageList = null;
            categoriesTreeView.Nodes.Add("Loading failed!");
            familyListView.Columns.Clear();
            familyListView.Clear();
            tableDataGridView.Rows.Clear();
            tableViewHeaderLbl.Text = "";
            familyViewHeaderLbl.Text = "";
            m_LoadingFailed = true;
        }
    }
}
