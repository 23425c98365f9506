/*
 * Shows a catalog's category hierarchy as a TreeView of CatNode objects, built from a
 * CatDictReport's category rows by splitting each row's backslash-separated branch into nested
 * nodes. A path-to-node map (NodesHT) filled during that rebuild serves every lookup by branch.
 * VersionBranchesMode decides whether rows sharing a GUID or a branch become separate version
 * child nodes or one merged node. Selection changes pass through OnSelectedNodeChanged, which
 * notifies an optional CatSynchro and raises this control's events; the viewer answers the
 * synchronizer's event by calling Synchronize unless it was the sender. Expansion and checked
 * leaves are captured in a dataset around each update and written to a temp-directory XML file
 * when the hosting form closes, and checking a node cascades to its subtree and ancestors.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Data;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Base.Controls;
using static AlleVia.SMAP.Document.repTable;
using System.Collections.Generic;
using System.Linq;
using Microsoft.VisualBasic;
using AlleVia.Common.Streams;
using AlleVia.Common;
using StringComparer = System.StringComparer;

namespace AlleVia.SMAP.Controls
{

    /// <summary>
	/// View for displaying catalog structure.
	/// </summary>
    public class CatViewer
        : System.Windows.Forms.TreeView, I_CategoryViewer_NEW, I_ReportViewer
    {
        /// <summary>
        /// Raised from OnAfterSelect for every non-null selection, before the more specific
        /// EndCategorySelected or ParentCategorySelected.
        /// </summary>
        public event CatNodeSelectedEventHandler CatNodeSelected;

        public delegate void CatNodeSelectedEventHandler(AlleVia.SMAP.Base.CatNode cnode);

        /// <summary>
        /// Poslední vybraný řádek - uloží se při nastavení vlastnosti SelectedNode.
        /// Pokud při setování SelectedNode argument nakonec = null, bude stále obsahovat "oldNode" jako poslední vybraný.
        /// </summary>
        /// <remarks></remarks>
        protected AlleVia.SMAP.Base.CatNode oldNode;
        /// <summary>
        /// Last non-null node selected; the SelectedNode setter and OnSelectedNodeChanged update it
        /// but never clear it, so LastSelectedNode still returns it after the selection is cleared.
        /// </summary>
        protected AlleVia.SMAP.Base.CatNode selNode;

        /// <summary>
        /// Raised after CatNodeSelected when the selected node is a leaf or carries a positive ID.
        /// </summary>
        public event EndCategorySelectedEventHandler EndCategorySelected;

        public delegate void EndCategorySelectedEventHandler(AlleVia.SMAP.Base.CatNode cnode);

        /// <summary>
        /// When true, the Divide key collapses the selected node together with all of its
        /// descendants.
        /// </summary>
        public bool CollapseCategoryOnSlash { get; set; } = true;


        /// <summary>
        /// Raised instead of EndCategorySelected when the selected node has children and an ID of
        /// zero or less, as branch-only nodes created with ID -1 by LoadDS_NEW and AddNewNode have
        /// unless row data are copied onto them.
        /// </summary>
        public event ParentCategorySelectedEventHandler ParentCategorySelected;

        public delegate void ParentCategorySelectedEventHandler(AlleVia.SMAP.Base.CatNode cnode);

        /// <summary>
        /// Raised when a mouse press lands on empty space; the current selection is left as it is.
        /// </summary>
        public event NoNodeSelectedEventHandler NoNodeSelected;

        public delegate void NoNodeSelectedEventHandler();

        /// <summary>
        /// Holds node keys of expanded nodes and of checked leaves; SaveExpansion fills it,
        /// LoadExpansion applies it, and the file methods write and read it as XML.
        /// </summary>
        private dsCatViewer dsEx = new dsCatViewer();

        /// <summary>
        /// Branch-path to node map filled by LoadDS_NEW and exposed as NodesHT; lookups by branch
        /// in GetSyncNode and Synchronize go through it.
        /// </summary>
        protected CatHT m_PC;

        /// <summary>
        /// GUID to tree branch for each GUID group found in branch-merging modes; rebuilt on every
        /// LoadDS_NEW and left empty in Original mode.
        /// </summary>
        private Dictionary<string, string> catBranches = new Dictionary<string, string>(StringComparer.InvariantCultureIgnoreCase);

        public CatViewer()
        {
            m_PC = new CatHT();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            // Keys.Divide is the numeric keypad slash; passing true collapses the whole subtree,
            // not only the selected node.
            if (CollapseCategoryOnSlash && e.KeyCode == Keys.Divide)
            {
                CollapseSelectedNode(true);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // A click on a node selects it at mouse-down through the overriding setter; any
            // exception there, such as a failed cast to CatNode, is swallowed inside the input
            // handler.
            var clickedNode = GetNodeAt(e.X, e.Y);
            if (clickedNode is object)
            {
                try
                {
                    SelectedNode = (CatNode)clickedNode;
                }
                catch (Exception)
                {
                }
            }
            else
            {
                NoNodeSelected?.Invoke();
            }
        }

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            var cnode = SelectedNode;
            if (cnode is object)
            {
                CatNodeSelected?.Invoke(cnode);
                // The non-short-circuit | evaluates both tests; a node counts as an end category
                // when it has no children or a real ID, e.g. a branch node with ID 12 that holds
                // version children still raises EndCategorySelected.
                if (cnode.Nodes.Count == 0 | cnode.ID > 0)
                {
                    EndCategorySelected?.Invoke(cnode);
                }
                else
                {
                    ParentCategorySelected?.Invoke(cnode);
                }
            }

            // OnSelectedNodeChanged stores the reported node in oldNode, so selecting the node
            // already reported does not notify again.
            if ((object)cnode != oldNode)
            {
                OnSelectedNodeChanged(new EventArgs());
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new AlleVia.SMAP.Base.CatNode SelectedNode
        {
            get
            {
                return (CatNode)base.SelectedNode;
            }

            set
            {
                // A change from a node to null is reported to OnSelectedNodeChanged here; changes
                // to a node are reported through OnAfterSelect.
                var prevNode = base.SelectedNode;
                base.SelectedNode = value;
                if (prevNode is object & value is null)
                {
                    OnSelectedNodeChanged(new EventArgs());
                }

                // A null value keeps the previous last-selected node.
                selNode = value ?? selNode;
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public AlleVia.SMAP.Base.CatNode LastSelectedNode
        {
            get
            {
                return selNode;
            }
        }

        /// <summary>
        /// Hides TreeView.BeginUpdate, so the expansion snapshot is taken only when called through
        /// a CatViewer reference; it has to run before nodes are cleared or rebuilt, or the
        /// expanded state is lost.
        /// </summary>
        public new void BeginUpdate()
        {
            SaveExpansion();
            base.BeginUpdate();
        }

        /// <summary>
        /// Applies the snapshot after painting resumes; stored keys that match no current node are
        /// ignored.
        /// </summary>
        public new void EndUpdate()
        {
            base.EndUpdate();
            LoadExpansion();
        }

        private System.Windows.Forms.Form withEventsField_myForm;

        /// <summary>
        /// Rebinding moves the Closing subscription from the old form to the new one, so only the
        /// current host triggers the save.
        /// </summary>
        protected System.Windows.Forms.Form myForm
        {
            get
            {
                return this.withEventsField_myForm;
            }

            set
            {
                if (this.withEventsField_myForm != null)
                {
                    this.withEventsField_myForm.Closing -= myForm_Closing;
                }

                this.withEventsField_myForm = value;
                if (this.withEventsField_myForm != null)
                {
                    this.withEventsField_myForm.Closing += myForm_Closing;
                }
            }
        }

        private void myForm_Closing(object sender, CancelEventArgs e)
        {
            // Clearing the flag makes later SaveExpansion calls return at once until LoadExpansion
            // runs again, so a BeginUpdate after closing cannot overwrite the snapshot just
            // written.
            SaveExpansionToFile();
            isExpansionLoaded = false;
        }

        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            // FindForm may return null, and then the setter hooks nothing.
            myForm = this.FindForm();
            var dummyNode = Nodes.Add(Strings.StrDup(666, '6'));
            Nodes.Remove(dummyNode);
            // The first creation reads the saved file; later calls reapply the snapshot already
            // held in memory.
            if (isCreated)
            {
                LoadExpansion();
            }
            else
            {
                LoadExpansionFromFile();
            }

            isCreated = true;
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            // A node chosen by Synchronize while hidden is selected the first time the control
            // becomes visible; the flag is cleared first so OnSelectedNodeChanged notifies
            // normally.
            if (this.Visible && isPendingNode)
            {
                isPendingNode = false;
                SelectedNode = pendingNode;
            }
        }

        /// <summary>
        /// Set after the first OnCreateControl so later calls skip re-reading the file.
        /// </summary>
        protected bool isCreated = false;

        /// <summary>
        /// Together with pendingNode, holds a Synchronize target while the control is hidden; while
        /// set, OnSelectedNodeChanged skips every notification.
        /// </summary>
        protected bool isPendingNode = false;
        protected AlleVia.SMAP.Base.CatNode pendingNode = null;

        /// <summary>
        /// Raised only when the selected category ID differs from the ID of the previously reported
        /// node.
        /// </summary>
        public event EventHandler SelectedIDChanged;
        /// <summary>
        /// Raised on every reported selection change that is not held back by a pending node.
        /// </summary>
        public event EventHandler SelectedBranchVerChanged;
        private CatSynchro withEventsField_mCatSynchro;

        protected CatSynchro mCatSynchro
        {
            get
            {
                return this.withEventsField_mCatSynchro;
            }

            set
            {
                // Swapping the synchronizer moves the Synchronize handler, so only the current one
                // drives this viewer.
                if (this.withEventsField_mCatSynchro != null)
                {
                    this.withEventsField_mCatSynchro.Synchronize -= mCatSynchro_Synchronize;
                }

                this.withEventsField_mCatSynchro = value;
                if (this.withEventsField_mCatSynchro != null)
                {
                    this.withEventsField_mCatSynchro.Synchronize += mCatSynchro_Synchronize;
                }
            }
        }

        #region "ICategoryViewer members"

        [DefaultValue(typeof(CatSynchro), null)]
        public CatSynchro CatSynchro
        {
            get
            {
                return mCatSynchro;
            }

            set
            {
                mCatSynchro = value;
            }
        }

        [Browsable(false)]
        public virtual BranchVer SelectedBranchVer
        {
            get
            {
                CatNode cnode;
                // Empty with no selection; otherwise built from the node's branch, part version
                // and GUID, which Synchronize compares against incoming requests.
                cnode = SelectedNode;
                if (cnode is null)
                {
                    return BranchVer.Empty;
                }

                return new BranchVer(cnode.CatBranch, cnode.PartVersion, cnode.catGUID);
            }
        }

        /// <summary>
        /// Returns True if Catalog tree contains a Category (category row) of specified ID
        /// For ID = 0 returns always True - RootName Category.
        /// </summary>
        /// <param name="ID"></param>
        /// <remarks></remarks>
        public virtual bool ContainsID_NEW(int ID)
        {
            AlleVia.SMAP.Document.repTable.CatRow catRow;
            // Negative IDs are reported as present as well.
            if (ID <= 0)
            {
                return true;
            }

            // The row must exist in the data source and its own Branch must also be a key in the
            // node map.
            catRow = GetCatRowByID_NEW(ID);
            if (catRow is null)
            {
                return false;
            }

            return GetSyncNode(catRow.Branch) is object;
        }

        bool I_ReportViewer.ContainsID(int ID)
        {
            return ContainsID_NEW(ID);
        }

        private CatDictReport withEventsField_mCDR;

        protected CatDictReport mCDR
        {
            get
            {
                return this.withEventsField_mCDR;
            }

            set
            {
                // Detaches from the previous report before attaching to the new one, so only the
                // current report's load events rebuild the tree.
                if (this.withEventsField_mCDR is object)
                {
                    this.withEventsField_mCDR.BeginLoadData -= mCDR_BeginLoadData;
                    this.withEventsField_mCDR.EndLoadData -= mCDR_EndLoadData;
                    this.withEventsField_mCDR.AfterReportDataChanged -= mCDR_ReportDataChanged;
                }

                this.withEventsField_mCDR = value;
                if (this.withEventsField_mCDR is object)
                {
                    this.withEventsField_mCDR.BeginLoadData += mCDR_BeginLoadData;
                    this.withEventsField_mCDR.EndLoadData += mCDR_EndLoadData;
                    this.withEventsField_mCDR.AfterReportDataChanged += mCDR_ReportDataChanged;
                }
            }
        }

        [Category("SMAP")]
        [Description("Nastavi datovy zdroj. (Musi byt CatDictReport)")]
        [DefaultValue(typeof(CatDictReport), null)]
        public virtual I_Report_NEW Datasource_NEW
        {
            get
            {
                return mCDR;
            }

            set
            {
                // Null is accepted and just detaches the current report; any type other than
                // CatDictReport throws WrongDataSourceException before the field changes.
                if (value is object)
                {
                    if (!IsDataSourceSupported(value))
                    {
                        throw new WrongDataSourceException();
                    }
                }

                mCDR = (CatDictReport)value;
            }
        }

        I_Report_NEW I_ReportViewer.DataSource
        {
            get
            {
                return Datasource_NEW;
            }

            set
            {
                Datasource_NEW = value;
            }
        }

        public virtual bool IsDataSourceSupported(object value)
        {
            // Also true for subclasses of CatDictReport, and false for null.
            return typeof(CatDictReport).IsInstanceOfType(value);
        }

        /// <summary>
        /// Returns or sets the ID of the Category that is currenlty selected.
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual int SelectedID
        {
            get
            {
                // Zero stands for no selection, the same value ContainsID_NEW always accepts.
                if (SelectedNode is null)
                {
                    return 0;
                }
                else
                {
                    return SelectedNode.ID;
                }
            }

            set
            {
                CatRow catFoundrow;
                // An unknown ID, or no data source at all, clears the selection; otherwise the row
                // is routed through Synchronize like an external request, so a hidden viewer
                // defers it.
                catFoundrow = GetCatRowByID_NEW(value);
                if (catFoundrow is null)
                {
                    SelectedNode = null;
                    return;
                }

                Synchronize(new CatSynchro.SynchroEventArgs(new BranchVer(catFoundrow.Branch, new SmapVersion(catFoundrow.SortVersion), catFoundrow.aGUID), catFoundrow.id_cat));
            }
        }

        public int[] SelectedIDs
        {
            get
            {
                // LoadDS_NEW sets Ids only for merged rows in MergeVersions mode; with no
                // selection, or a null Ids on the node, an empty array comes back.
                return SelectedNode?.Ids ?? Array.Empty<int>();
            }
        }

        public void Synchronize(CatSynchro.SynchroEventArgs e)
        {
            // Any earlier deferred target is dropped, so only the latest request can apply.
            isPendingNode = false;
            // Get the original branch
            var strCatBranch = e.BranchVer.Version.ToInteger() >= 0 && e.BranchVer.Guid is object ? SMAPInfo.BuildCatBranch(e.BranchVer.Branch, CatVerAlias.GetVersionNodeText(e.BranchVer.Guid, e.BranchVer.Version.ToInteger())) : e.BranchVer.Branch;
            // Returns early when the selection already matches by BranchVer or by path, so a
            // repeated request does not re-raise the change events.
            if (SelectedBranchVer.Equals(e.BranchVer) || SelectedNode is object && SelectedNode.CatBranch == strCatBranch)
            {
                return;
            }

            // Looks up the plain branch first; a missing node leaves syncNode null, which clears
            // the selection below.
            var syncNode = GetSyncNode(e.BranchVer.Branch);
            // The version key may be absent too, for instance in MergeVersions mode where no
            // version children are built, and then the selection is cleared.
            if (syncNode is object && !syncNode.PartVersion.Equals(e.BranchVer.Version))
            {
                // See if there's the matching version-node and only then synchronize the node
                syncNode = GetSyncNode(General.BuildCatBranch(e.BranchVer.Branch, CatVerAlias.GetVersionNodeText(e.BranchVer.Guid, e.BranchVer.Version.ToInteger())));
            }

            // Selecting a hidden control is deferred to OnVisibleChanged; the deferred node may be
            // null as well.
            if (Visible)
            {
                SelectedNode = syncNode;
            }
            else
            {
                // The control is hidden or in another tabpage
                isPendingNode = true;
                pendingNode = syncNode;
            }
        }

        private void mCatSynchro_Synchronize(object sender, CatSynchro.SynchroEventArgs e)
        {
            // Ignores notifications this viewer sent itself through NotifyChange, so its own
            // selection change does not re-enter Synchronize.
            if (sender == this)
            {
                return;
            }

            Synchronize(e);
        }



        public void ExpandSelectedNode(bool expandSubnodes)
        {
            if (SelectedNode is null)
            {
                return;
            }

            if (expandSubnodes)
            {
                SelectedNode.ExpandAll();
            }
            else
            {
                SelectedNode.Expand();
            }
        }

        public void CollapseSelectedNode(bool collapseSubnodes)
        {
            if (SelectedNode is null)
            {
                return;
            }

            // Collapse takes an ignore-children flag, hence the negation: true here collapses
            // every descendant too.
            SelectedNode.Collapse(!collapseSubnodes);
        }


        protected virtual void OnSelectedNodeChanged(EventArgs e)
        {
            // The previous ID is read from oldNode before oldNode is overwritten; this order lets
            // SelectedIDChanged fire only on a real ID change, e.g. 7 to 0 on clearing fires,
            // while moving to another node with the same ID does not.
            var IDtmp = GetNodeID(oldNode);
            oldNode = SelectedNode;
            if (SelectedNode is object)
            {
                selNode = SelectedNode;
            }

            // pendingNode isn't completely initialized yet...   
            if (isPendingNode)
            {
                return;
            }


            // The synchronizer is told first, then the listeners of this control.
            if (mCatSynchro is object)
            {
                mCatSynchro.NotifyChange(this);
            }

            SelectedBranchVerChanged?.Invoke(this, e);
            if (IDtmp != SelectedID)
            {
                OnSelectedIDChanged(new EventArgs());
            }
        }

        protected virtual void OnSelectedIDChanged(EventArgs e)
        {
            SelectedIDChanged?.Invoke(this, e);
        }

        /// <summary>
        /// Relies on the report's table being a CatDataTable; the typed primary-key lookup yields
        /// null for an unknown ID.
        /// </summary>
        protected CatRow GetCatRowByID_NEW(int catID)
        {
            if (mCDR is null)
            {
                return null;
            }

            return ((CatDataTable)mCDR.Table).FindByid_cat(catID);
        }

        protected static int GetNodeID(CatNode node)
        {
            if (node is null)
            {
                return 0;
            }

            return node.ID;
        }
        #endregion 'ICategoryViewer members

        /// <summary>
        /// File name only; the save and load methods combine it with the temp directory, and an
        /// empty value disables both.
        /// </summary>
        private string m_SaveFN;

        public string SaveFileName
        {
            get
            {
                return this.m_SaveFN;
            }

            set
            {
                this.m_SaveFN = value;
            }
        }

        /// <summary>
        /// When true, SaveExpansion does not descend into collapsed nodes, so checked leaves and
        /// expanded nodes below them are not recorded.
        /// </summary>
        protected bool ignoreChildifnotExp = false;

        [System.ComponentModel.DefaultValue(false)]
        public bool SaveIgnoreChildIfNotExp
        {
            get
            {
                return this.ignoreChildifnotExp;
            }

            set
            {
                this.ignoreChildifnotExp = value;
            }
        }

        public void SaveExpansion()
        {
            // Skipped until LoadExpansion has run, so a BeginUpdate before the first load, or
            // after the form closed, cannot replace the snapshot with the tree's unrestored state.
            if (!isExpansionLoaded)
            {
                return;
            }
            // The snapshot is rebuilt from scratch, so a node that is now collapsed or unchecked
            // drops out of it.
            dsEx.Expands.Clear();
            dsEx.Checks.Clear();
            var eNodes = this.Nodes.GetEnumerator();
            while (eNodes.MoveNext())
            {
                recurSave((CatNode)eNodes.Current);
            }
        }

        private void recurSave(CatNode N)
        {
            // Only checked leaves are stored; parent check marks are derived again by OnAfterCheck
            // when the leaves are restored.
            if (N.Checked && N.Nodes.Count == 0)
            {
                dsEx.Checks.AddChecksRow(N.Key);
            }

            if (N.Nodes.Count == 0)
            {
                return;
            }

            // Leaves have no expansion, so only nodes with children reach this test.
            if (N.IsExpanded)
            {
                dsEx.Expands.AddExpandsRow(N.Key);
            }
            else if (ignoreChildifnotExp)
            {
                return;
            }

            var eNodes = N.Nodes.GetEnumerator();
            while (eNodes.MoveNext())
            {
                recurSave((CatNode)eNodes.Current);
            }
        }

        protected bool isExpansionLoaded = false;

        /// <summary>
        /// Applies the snapshot by node key to the current nodes; afterwards saving is enabled and
        /// the any-checked state is recomputed.
        /// </summary>
        public void LoadExpansion()
        {
            var eNodes = this.Nodes.GetEnumerator();
            while (eNodes.MoveNext())
            {
                recurLoad((CatNode)eNodes.Current);
            }
            isExpansionLoaded = true;
            SetAnyChecked();
        }

        private void recurLoad(CatNode N)
        {
            // Setting Checked raises OnAfterCheck, which updates ancestors and the checked-ID
            // list; nodes whose key is absent keep their current check mark.
            if (dsEx.Checks.FindByPath(N.Key) is object)
            {
                N.Checked = true;
            }

            if (N.Nodes.Count == 0)
            {
                return;
            }

            // Expanding a parent does not expand its children; each descendant is tested by its
            // own key.
            if (dsEx.Expands.FindByPath(N.Key) is object)
            {
                N.Expand();
            }

            var eNodes = N.Nodes.GetEnumerator();
            while (eNodes.MoveNext())
            {
                recurLoad((CatNode)eNodes.Current);
            }
        }

        public void SaveExpansionToFile()
        {
            // Does nothing without a file name or before the snapshot was first applied; write
            // failures are swallowed.
            if (!string.IsNullOrEmpty(SaveFileName) && isExpansionLoaded)
            {
                SaveExpansion();
                try
                {
                    FileServer.WriteXML(dsEx, FileServer.BuildPath(FileServer.GetTempDirectory(), SaveFileName), System.Data.XmlWriteMode.IgnoreSchema);
                }
                catch (Exception)
                {
                }
            }
        }

        public void LoadExpansionFromFile()
        {
            // Without a file name this returns before LoadExpansion, so isExpansionLoaded stays
            // false until EndUpdate or a data change applies the snapshot.
            if (string.IsNullOrEmpty(SaveFileName))
            {
                return;
            }
            string sFN = FileServer.BuildPath(FileServer.GetTempDirectory(), SaveFileName);
            // A missing file or a read failure still leads to applying whatever dsEx already
            // holds.
            if (FileServer.FileExists(sFN))
            {
                try
                {
                    FileServer.ReadXML(dsEx, sFN);
                }
                catch (Exception)
                {
                }
            }
            LoadExpansion();
        }

        #region "check ms"

        public event EventHandler AnyCheckedChanged;

        /// <summary>
        /// Cached by SetAnyChecked; true when at least one top-level node is checked.
        /// </summary>
        [Browsable(false)]
        public bool AnyNodeChecked
        {
            get
            {
                return isAnyChecked;
            }
        }

        /// <summary>
        /// IDs of checked leaf nodes kept by SetChildren; branch nodes never add their own ID.
        /// </summary>
        [Browsable(false)]
        public AlleVia.SMAP.Base.CatListID CheckedCatIDs
        {
            get
            {
                return chkCatIDs;
            }
        }

        protected bool isAnyChecked = false;

        protected AlleVia.SMAP.Base.CatListID chkCatIDs = new AlleVia.SMAP.Base.CatListID();

        /// <summary>
        /// Leaves update chkCatIDs by their ID without duplicates; branch nodes recurse first and
        /// then set each child's Checked, whose own AfterCheck returns early because of the
        /// reentrancy flag.
        /// </summary>
        protected void SetChildren(TreeNode node, bool @checked)
        {
            if (node.GetNodeCount(false) == 0)
            {
                var id = ((CatNode)node).ID;
                var ischk = chkCatIDs.Contains(id);
                if (@checked && !ischk)
                {
                    chkCatIDs.Add(id);
                }
                else if (!@checked && ischk)
                {
                    chkCatIDs.Remove(id);
                }
            }
            else
            {
                foreach (TreeNode N in node.Nodes)
                {
                    SetChildren(N, @checked);
                    N.Checked = @checked;
                }
            }
        }

        protected void SetParents(TreeNode node)
        {
            // Walks up from the parent: a parent is checked exactly when at least one direct child
            // is, e.g. unchecking the last checked of three children unchecks the parent, and the
            // result carries on to the root.
            node = node.Parent;
            if (node is null)
            {
                return;
            }
            int i = 0;
            int n = node.GetNodeCount(false);
            for (i = 0; i <= n - 1; i++)
            {
                if (node.Nodes[i].Checked)
                {
                    break;
                }
            }

            node.Checked = i < n;
            SetParents(node);
        }

        protected bool IsAnyCatChecked()
        {
            // Scans only top-level nodes, relying on SetParents having carried leaf check marks up
            // to the roots.
            int i = 0;
            int n = GetNodeCount(false);
            for (i = 0; i <= n - 1; i++)
            {
                if (Nodes[i].Checked)
                {
                    break;
                }
            }

            return i < n;
        }

        protected override void OnAfterCheck(TreeViewEventArgs e)
        {
            base.OnAfterCheck(e);
            // Checked changes made by SetParents and SetChildren raise this handler again; the
            // flag makes those nested calls return, so the cascade runs once per outer change.
            if (static_OnAfterCheck_isChecking)
            {
                return;
            }

            static_OnAfterCheck_isChecking = true;
            // Ancestors are updated before the subtree; both read the state just set on e.Node.
            SetParents(e.Node);
            SetChildren(e.Node, e.Node.Checked);
            static_OnAfterCheck_isChecking = false;
            // Nested calls return before this line, so the any-checked state is recomputed once
            // per outer change.
            SetAnyChecked();
        }

        protected void SetAnyChecked()
        {
            // AnyCheckedChanged fires only on a transition between none and some checked.
            var oldAnyChecked = isAnyChecked;
            isAnyChecked = IsAnyCatChecked();
            if (oldAnyChecked != isAnyChecked)
            {
                OnAnyCheckedChanged(new EventArgs());
            }
        }

        protected virtual void OnAnyCheckedChanged(EventArgs e)
        {
            AnyCheckedChanged?.Invoke(this, e);
        }

        private bool static_OnAfterCheck_isChecking = false;
        #endregion 'check ms



        /// <summary>
        /// Depth-first, parent before children; FullPath joins node texts with the tree's
        /// PathSeparator, and both sides pass through FileServer.TrimSlashRight before the
        /// case-sensitive comparison.
        /// </summary>
        private CatNode FindSubNode(string strCatPath, TreeNodeCollection nodes)
        {
            CatNode foundNode = null;
            for (int i = 0, loopTo = nodes.Count - 1; i <= loopTo; i++)
            {
                if (FileServer.TrimSlashRight(nodes[i].FullPath) == FileServer.TrimSlashRight(strCatPath))
                {
                    return (CatNode)nodes[i];
                }

                foundNode = FindSubNode(strCatPath, nodes[i].Nodes);
                if (foundNode is object)
                {
                    return foundNode;
                }
            }
            return null;
        }

        public bool IsUserNode(CatNode cnode)
        {
            // AddNewNode marks its nodes through Tag, so any non-null Tag counts as user-added.
            return cnode.Tag is object;
        }

        public CatNode AddNewNode(string strCatPath)
        {
            // Each segment is matched against child texts exactly and case-sensitively; for
            // segments A, B, C with only A present, A is reused, B and then C are created under
            // it, and C is returned.
            var nodesCat = strCatPath.Split(General.CATEGORY_SEPARATOR);
            if (nodesCat.Length < 1)
            {
                return null;
            }

            CatNode cnode = null;

            int i = 0;
            var nCollection = Nodes;
            for (i = 0; i <= nodesCat.Length - 1; i++)
            {
                cnode = null;
                foreach (CatNode CN in nCollection)
                {
                    if (CN.Text == nodesCat[i])
                    {
                        cnode = CN;
                        break;
                    }
                }

                if (cnode is null)
                {
                    // New nodes get ID -1 and an empty GUID, and are tagged and coloured as user
                    // nodes.
                    cnode = new CatNode(nodesCat[i], "", -1, Guids.EMPTY_GUID, NORM_ID.EMPTY, AlleVia.Common.Streams.CATALOG_ID.Main, 0);
                    cnode.Tag = "my";
                    cnode.ForeColor = colUser;

                    nCollection.Add(cnode);
                }

                // Descends into the found or new node so the next segment is searched among its
                // children.
                nCollection = cnode.Nodes;
            }



            return cnode;
        }

        public bool HasNode(string strCatPath)
        {
            return FindSubNode(strCatPath, Nodes) is object;
        }



        private System.Drawing.Font m_fontSelected = null;
        /// <summary>
        /// Shared by all viewers; ResetNodeStyles keeps this colour, so user-added nodes stay
        /// recognisable after a reset.
        /// </summary>
        public static System.Drawing.Color colUser = System.Drawing.Color.Green;
        /// <summary>
        /// Foreground SelectNode gives a found node and its ancestors.
        /// </summary>
        public static System.Drawing.Color colSelected = System.Drawing.Color.RoyalBlue;
        public static System.Drawing.Color colNormal = System.Drawing.Color.Black;


        /// <summary>
        /// Returns a font, that is used, when the node is selected.
        /// This font is build by appending "underline" attribute to current tree font.
        /// </summary>
        /// <value></value>
        /// <remarks></remarks>
        protected System.Drawing.Font fontSelected
        {
            get
            {
                // Built once from the Font current at first use and reused afterwards.
                if (m_fontSelected is null)
                {
                    m_fontSelected = new System.Drawing.Font(this.Font, System.Drawing.FontStyle.Underline);
                }

                return m_fontSelected;
            }
        }

        /// <summary>
        /// Removes all styles for nodes.
        /// </summary>
        /// <param name="nc"></param>
        /// <remarks></remarks>
        public virtual void ResetNodeStyles(TreeNodeCollection nc)
        {
            foreach (TreeNode _tnode in nc)
            {
                // Nodes coloured colUser keep it; all others return to colNormal, and every node
                // gets a white background and the control's font.
                if (_tnode.ForeColor != colUser)
                {
                    _tnode.ForeColor = colNormal;
                }

                _tnode.BackColor = Color.White;
                _tnode.NodeFont = this.Font;
                ResetNodeStyles(_tnode.Nodes);
            }
        }

        /// <summary>
        /// Selects node of given path.
        /// </summary>
        /// <param name="strCatPath">Ordered category as in Catalog.</param>
        /// <param name="bAddIfMissing">If there is no such a node, add it into the viewer.</param>
        /// <remarks></remarks>
        public virtual CatNode SelectNode(string strCatPath, bool bAddIfMissing = false)
        {
            CatNode cnode;
            if (string.IsNullOrEmpty(strCatPath))
            {
                return null;
            }

            // The lookup result is selected even when null, which clears the current selection.
            SelectedNode = FindSubNode(strCatPath, Nodes);
            var c = colSelected;
            // All highlighting is reset before the new path is painted, so only one path is
            // highlighted at a time.
            ResetNodeStyles(Nodes);
            cnode = SelectedNode;
            // Non-short-circuit &; a node is added only when nothing was found and the caller
            // asked for it, and then the path is painted in colUser instead of colSelected.
            if (cnode is null & bAddIfMissing)
            {
                cnode = AddNewNode(strCatPath);
                cnode.EnsureVisible();
                SelectedNode = cnode;
                c = colUser;
            }

            if (cnode is object)
            {
                cnode.EnsureVisible();
                cnode.BackColor = SystemColors.HighlightText;
                // Colours and underlines the node and every ancestor up to the root, so the whole
                // path stands out.
                for (TreeNode p = cnode; p is object; p = p.Parent)
                {
                    p.ForeColor = c;
                    p.NodeFont = fontSelected;
                }
            }

            return cnode;
        }

        protected virtual AlleVia.SMAP.Base.CatNode GetSyncNode(string branch)
        {
            // Null and empty branches yield null without touching the map.
            if (branch is null || string.IsNullOrEmpty(branch))
            {
                return null;
            }

            if (NodesHT.Contains(branch))
            {
                return NodesHT[branch];
            }

            return null;
        }

        protected bool m_DocCOunt;

        /// <summary>
        /// Ma ukazovat DocCount u konce popisku?
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        [DefaultValue(false)]
        [Obsolete("use DocCount setting in Report")]
        public bool DocCount
        {
            get
            {
                return m_DocCOunt;
            }

            set
            {
                m_DocCOunt = value;
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public CatHT NodesHT
        {
            get
            {
                return m_PC;
            }
        }

        /// <summary>
        /// Read by LoadDS_NEW, so a change takes effect on the next rebuild.
        /// </summary>
        [DefaultValue(VersionBranchesModeEnum.Original)]
        public VersionBranchesModeEnum VersionBranchesMode { get; set; }

        /// <summary>
        /// Bit 0 merges versions into one node; bits 8 to 11 choose the branch-merging rule, and
        /// MergeBranchMask, 0xF00 or 3840, is what LoadDS_NEW uses to isolate them.
        /// </summary>
        [Flags]
        public enum VersionBranchesModeEnum
        {
            Original = 0,
            MergeVersions = 1 << 0,
            MergeHighestBranch = 1 << 8,
            /// <summary>
            /// 512; LoadDS_NEW treats any masked value of 512 or more as lowest-branch and anything
            /// smaller, including 256, as highest-branch.
            /// </summary>
            MergeLowestBranch = 1 << 9,
            MergeBranchMask = 0b1111 << 8,

        }

        private readonly bool _LoadBegun;
        private void mCDR_BeginLoadData(object sender, EventArgs e)
        {
            // A report load brackets the rebuild: BeginUpdate saves expansion before LoadDS_NEW
            // clears the tree, and EndUpdate restores it afterwards.
            BeginUpdate();
        }

        private void mCDR_EndLoadData(object sender, EventArgs e)
        {
            LoadDS_NEW();
            EndUpdate();
        }

        private void mCDR_ReportDataChanged(object sender, EventArgs e)
        {
            // Saving, rebuilding and restoring all happen in this one handler; LoadExpansion runs
            // once before painting resumes and once more inside EndUpdate.
            this.BeginUpdate();
            LoadDS_NEW();
            isExpansionLoaded = false;
            LoadExpansion();
            EndUpdate();
        }

        /// <summary>
        /// Loads internal tree structure from Datasource.
        /// </summary>
        /// <remarks></remarks>
        [Obsolete("Convert to the New report system...")]
        protected virtual void LoadDS()
        {
        }

        protected virtual void LoadDS_NEW()
        {
            // Rebuilds the tree and the path map from the report's rows: each row's branch becomes
            // nested nodes, and rows sharing a GUID or a branch either get version child nodes or
            // are merged into one node, depending on VersionBranchesMode.
            string srch;

            // remember what is selected, remove the selection, clear the tree.
            string RestoreSelectedKey = "";
            // Clearing the selection first reports the change through the setter, so listeners see
            // an empty selection during the rebuild.
            if (SelectedNode is object)
            {
                RestoreSelectedKey = SelectedNode.Key;
                SelectedNode = null;
            }

            Nodes.Clear();
            m_PC.Clear();

            // Keeps bits 8 to 11 only; e.g. MergeVersions plus MergeLowestBranch, 513, gives 512.
            var branchMode = VersionBranchesMode & VersionBranchesModeEnum.MergeBranchMask;

            var rows = mCDR.CatTable;

            KeyValuePair<CatRow, MultiVerInfo>[] multiBranchEntries = Array.Empty<KeyValuePair<CatRow, MultiVerInfo>>();
            // The built-in query of duplicate GUIDs
            // There's only one important catRow in each multiverCatRow-set, which is max/min-verCatRow (based on the STORED_VERSION), depending on Mode.
            IGrouping<string, CatRow>[] multiBranchWheels = Array.Empty<IGrouping<string, CatRow>>();
            if (branchMode != VersionBranchesModeEnum.Original)
            {
                // Rows are grouped by GUID; for groups with two or more distinct versions, rows on
                // the representative row's branch are ordered first, and Distinct by GUID and
                // version keeps the first row of each version, pairing it with the group's info;
                // dropped duplicates fall through to the branch grouping below.
                multiBranchWheels = rows.GroupBy(row => row.aGUID, StringComparer.InvariantCultureIgnoreCase).ToArray();

                // row to (wheelBeginnerVerCatRow, wheel) dictionary
                multiBranchEntries = multiBranchWheels.Where(group => group.Skip(1).Any()).Select(group => Tuple.Create(group.AsEnumerable(), GetMultiVerInfo(group))).SelectMany(multiVerGroup => EmptyIfSingle(multiVerGroup.Item1.OrderByDescending(catRow => string.Equals(catRow.Branch, GetBranchRow(multiVerGroup.Item2).Branch, StringComparison.InvariantCultureIgnoreCase)).Distinct(mGUIDVerComparer)).Select(catRow => new KeyValuePair<CatRow, MultiVerInfo>(catRow, multiVerGroup.Item2))).ToArray();


            }

            // Rows not claimed by a GUID group are grouped by their own branch, ignoring case; any
            // branch with two or more of them forms a version set, and since claimed rows are
            // excluded the dictionary built next cannot meet a row twice.
            IEnumerable<IEnumerable<CatRow>> branchGroups = rows.Except(multiBranchEntries.Select(pair => pair.Key)).GroupBy(row => row.Branch, StringComparer.CurrentCultureIgnoreCase);

            // row to branch dictionary
            var multiVerBranchInfoDict = multiBranchEntries.Concat(branchGroups.Where(group => group.Skip(1).Any()).SelectMany(GetMultiVerInfos)).ToDictionary(kvp => kvp.Key, kvp => kvp.Value);

            // Picks the row whose branch represents a set: the highest version for Original and
            // MergeHighestBranch, whose masked values are below 512, and the lowest otherwise.
            CatRow GetBranchRow(MultiVerInfo info)
            {
                if (branchMode < VersionBranchesModeEnum.MergeLowestBranch)
                {
                    return info.MaxVersion;
                }
                else
                {
                    return info.MinVersion;
                }
            }

            // Built through GetCatRowBranch, which reads the dictionary above; in Original mode
            // there are no GUID groups and the map stays empty.
            catBranches = multiBranchWheels.ToDictionary(group => group.Key, group => GetCatRowBranch(group.First()), StringComparer.InvariantCultureIgnoreCase);



            bool hasMultiVersionRow(CatRow catRow)
            {
                return multiVerBranchInfoDict.ContainsKey(catRow);
            }

            // Wheel-beginner version CatRow and original branch 
            bool isVersionCatRowForMergeMode(CatRow catRow)
            {
                // In the split layout used below this is true only for the lowest version of a
                // set, whose data are then copied onto the shared branch node.
                if (VersionBranchesMode.HasFlag(VersionBranchesModeEnum.MergeVersions))
                {
                    // new version node
                    return !hasMultiVersionRow(catRow) || multiVerBranchInfoDict[catRow].MaxVersion == catRow;
                }
                else
                {
                    // new version node, only for the earliest version
                    return !hasMultiVersionRow(catRow) || multiVerBranchInfoDict[catRow].MinVersion == catRow;
                }
            }


            string GetCatRowBranch(CatRow catRow)
            {
                // All rows of a version set land under the representative row's branch; e.g. a
                // GUID with version 1 at A\B and version 2 at A\C lands under A\C with
                // MergeHighestBranch and under A\B with MergeLowestBranch.
                if (hasMultiVersionRow(catRow))
                {
                    return GetBranchRow(multiVerBranchInfoDict[catRow]).Branch;
                }
                else
                {
                    return catRow.Branch;
                }
            }

            // set the tree
            for (int rowIndex = 0, loopTo = this.mCDR.Table.DefaultView.Count - 1; rowIndex <= loopTo; rowIndex++)
            {
                // Rows come in the table's DefaultView order, so its sort and filter decide which
                // rows appear and in which order nodes are created.
                var row = (CatRow)this.mCDR.Table.DefaultView[rowIndex].Row;

                CatNode cnode = null;

                // For a branch A\B\C the prefixes A, A\B and A\B\C are looked up or created in
                // turn, each registered under its prefix and attached to the node of the prefix
                // before it; cnode ends on the deepest node.
                string[] arTmp = Strings.Split(GetCatRowBranch(row), @"\");
                if (arTmp.Length > 0)
                {
                    srch = arTmp[0];
                    for (int index = 0, loopTo1 = arTmp.Length - 1; index <= loopTo1; index++)
                    {
                        var catpath = srch;
                        if (NodesHT.Contains(catpath))
                        {
                            cnode = NodesHT[catpath];
                        }
                        else
                        {
                            cnode = new CatNode(arTmp[index], "", -1, "", NORM_ID.EMPTY, AlleVia.Common.Streams.CATALOG_ID.Main, 0);
                            NodesHT.Add(catpath, cnode);

                            if (index == 0)
                            {
                                this.Nodes.Add(cnode);
                            }
                            else
                            {
                                // StrFromArr rebuilds the previous prefix, which was registered on
                                // the step before.
                                NodesHT[StrFromArr(index - 1, arTmp)].Nodes.Add(cnode);
                            }
                        }

                        if (index < arTmp.Length - 1)
                        {
                            srch = (srch + @"\") + arTmp[index + 1];
                        }
                    }
                }





                // Split layout: without MergeVersions, each row of a version set gets its own
                // child node under the shared branch node.
                if (!VersionBranchesMode.HasFlag(VersionBranchesModeEnum.MergeVersions) && hasMultiVersionRow(row))
                {
                    var baseNode = cnode;
                    // only if there are multiple versions.

                    if (isVersionCatRowForMergeMode(row))
                    {
                        // The earliest version's data are copied onto the branch node itself, so
                        // it behaves as a category with that row's ID.
                        cnode.Specification = row.Spec;
                        cnode.ID = row.id_cat;
                        cnode.catGUID = row.aGUID;
                        cnode.Norm = (NORM_ID)row.norm;
                        cnode.Catalog = (AlleVia.Common.Streams.CATALOG_ID)row.catalog;
                        cnode.nPartVersion = row.SortVersion;

                        // Loads the DocCount from dataset...
                        cnode.DocCount = row.DocCount;
                    }

                    // add my version node
                    cnode = new CatNode(CatVerAlias.GetVersionNodeText(row.aGUID, row.SortVersion), "", -1, "", NORM_ID.EMPTY, AlleVia.Common.Streams.CATALOG_ID.Main, 0) { IsVersionNode = true };

                    // The child is labelled by CatVerAlias from GUID and version, the same text
                    // Synchronize appends to a branch when looking a version up.
                    baseNode.Nodes.Add(cnode);

                    // register version node in the dictionary under appropriate name
                    int iVersionNodeSuffix = 0;
                    string sVersionNodeSuffix = "";
                    bool bVersionNodeFinished = false;
                    // Two rows with the same version text under one branch would clash in the map;
                    // on any exception from Add the counter grows, so the key becomes
                    // branch\text1, branch\text2 and so on while the shown text gets -1, -2.
                    while (!bVersionNodeFinished)
                    {
                        try
                        {
                            NodesHT.Add(GetCatRowBranch(row) + @"\" + cnode.Text + sVersionNodeSuffix, cnode);
                            if (sVersionNodeSuffix.Length > 0)
                            {
                                cnode.Text = cnode.Text + "-" + sVersionNodeSuffix;
                            }

                            bVersionNodeFinished = true;
                        }
                        catch (Exception e) when (e is ArgumentException || e is Exception)
                        {
                            iVersionNodeSuffix += 1;
                            sVersionNodeSuffix = Convert.ToString(iVersionNodeSuffix);
                        }
                    }

                }

                // Fills the deepest node: the version child in the split layout, otherwise the
                // branch node, which later rows of the same branch overwrite.
                cnode.Specification = row.Spec;
                cnode.ID = row.id_cat;
                cnode.catGUID = row.aGUID;
                cnode.Norm = (NORM_ID)row.norm;
                cnode.Catalog = (AlleVia.Common.Streams.CATALOG_ID)row.catalog;
                cnode.nPartVersion = row.SortVersion;

                // Loads the DocCount from dataset...
                cnode.DocCount = row.DocCount;

                // if we're in merge mode, overwrite the referring node's count and ids with merged values
                {
                    // In MergeVersions mode every row of a set writes to the same node, so ID and
                    // the other fields come from the last of them in view order, while Ids and
                    // DocCount are the set's totals, e.g. versions with 2, 5 and 1 documents show
                    // 8.
                    if (VersionBranchesMode.HasFlag(VersionBranchesModeEnum.MergeVersions) && hasMultiVersionRow(row))
                    {
                        cnode.Ids = multiVerBranchInfoDict[row].Ids;
                        cnode.DocCount = multiVerBranchInfoDict[row].DocCount;
                    }
                }
            }

            // Restores the earlier selection only when the map has an entry under the remembered
            // node key.
            if (NodesHT.Contains(RestoreSelectedKey))
            {
                SelectedNode = NodesHT[RestoreSelectedKey];
            }

        }

        /// <summary>
        /// Gives every row of a set the same info instance, so lookups from any of them agree.
        /// </summary>
        private static IEnumerable<KeyValuePair<CatRow, MultiVerInfo>> GetMultiVerInfos(IEnumerable<CatRow> catRows)
        {
            var arr = catRows.ToArray();
            var info = GetMultiVerInfo(arr);
            return arr.Select(row => new KeyValuePair<CatRow, MultiVerInfo>(row, info));
        }
        /// <summary>
        /// One pass over a materialized copy; strict comparisons keep the first row on ties, e.g.
        /// versions 2, 5, 5, 1 give the first 5-row as max and the 1-row as min. Ids lists every
        /// row's id_cat and DocCount is their sum; callers pass sets of two or more rows.
        /// </summary>
        private static MultiVerInfo GetMultiVerInfo(IEnumerable<CatRow> catRows)
        {
            CatRow maxVersionCatRow = null, minVersionCatRow = null;
            catRows = catRows.ToArray();
            foreach (var row in catRows)
            {
                if (maxVersionCatRow == null || maxVersionCatRow.SortVersion < row.SortVersion)
                {
                    maxVersionCatRow = row;
                }

                if (minVersionCatRow == null || minVersionCatRow.SortVersion > row.SortVersion)
                {
                    minVersionCatRow = row;
                }
            }

            return new MultiVerInfo(maxVersionCatRow, minVersionCatRow, catRows.Select(row => row.id_cat).ToArray(), catRows.Sum(row => row.DocCount));
        }

        /// <summary>
        /// Summary of one version set, shared by all of its rows.
        /// </summary>
        private class MultiVerInfo
        {
            public MultiVerInfo(CatRow maxVersion, CatRow minVersion, int[] ids, int docCount)
            {

                MaxVersion = maxVersion;
                MinVersion = minVersion;
                Ids = ids;
                DocCount = docCount;
            }
            public CatRow MaxVersion { get; private set; }

            public CatRow MinVersion { get; private set; }
            public int[] Ids { get; }
            public int DocCount { get; }
        }


        /// <summary>
        /// Two rows are equal when their GUIDs match ignoring case and their sort versions match;
        /// the hash upper-cases the GUID so equal rows hash alike.
        /// </summary>
        private class GUIDVerComparer : IEqualityComparer<CatRow>
        {
            public bool Equals(CatRow x, CatRow y)
            {
                if (x is null || y is null)
                {
                    return x is null && y is null;
                }

                return string.Equals(x.aGUID, y.aGUID, StringComparison.InvariantCultureIgnoreCase) && x.SortVersion == y.SortVersion;
            }

            public int GetHashCode(CatRow obj)
            {
                return obj.aGUID.ToUpperInvariant().GetHashCode() ^ obj.SortVersion.GetHashCode();
            }
        }

        private static readonly GUIDVerComparer mGUIDVerComparer = new GUIDVerComparer();

        /// <summary>
        /// Joins arr[0] through arr[index] with backslashes, e.g. A, B, C with index 1 gives A\B; a
        /// negative index gives an empty string.
        /// </summary>
        protected string StrFromArr(int index, string[] arr)
        {
            var sLocTmp = "";
            for (int m = 0, loopTo = index; m <= loopTo; m++)
            {
                sLocTmp = sLocTmp + arr[m];
                if (m < index)
                {
                    sLocTmp = sLocTmp + @"\";
                }
            }

            return sLocTmp;
        }
        /// <summary>
        /// Turns a one-element sequence into none, so a GUID whose rows collapse to a single
        /// version does not form a version set.
        /// </summary>
        private static IEnumerable<T> EmptyIfSingle<T>(IEnumerable<T> source)
        {
            if (source.Skip(1).Any())
            {
                return source;
            }

            return Enumerable.Empty<T>();
        }

        public CatNode SelectNode(int cat_id, int ver)
        {
            // IDs below 1 are rejected; an already matching selection is returned without
            // reselecting, so no change events fire.
            if (cat_id < 1)
            {
                return null;
            }

            if (SelectedNode is object && SelectedNode.ID == cat_id && SelectedNode.nPartVersion == ver)
            {
                return SelectedNode;
            }

            // A miss clears the selection.
            SelectedNode = FindSubNode(cat_id, ver, Nodes);
            if (SelectedNode is object)
            {
                SelectedNode.EnsureVisible();
            }

            return SelectedNode;
        }

        /// <summary>
        /// Depth-first, parent before children, so in the split layout the branch node, which
        /// shares the earliest version's ID and version, is found before its version child.
        /// </summary>
        private CatNode FindSubNode(int cat_id, int ver, TreeNodeCollection nodes)
        {
            CatNode cnode;
            for (int i = 0, loopTo = nodes.Count - 1; i <= loopTo; i++)
            {
                cnode = (CatNode)nodes[i];
                if (cnode.ID == cat_id && cnode.nPartVersion == ver)
                {
                    return cnode;
                }

                cnode = FindSubNode(cat_id, ver, nodes[i].Nodes);
                if (cnode is object)
                {
                    return cnode;
                }
            }
            return null;
        }




        /// <summary>
        /// Rename Category version
        /// </summary>
        /// <remarks></remarks>
        public void EditSelectedCategory()
        {
            var cnode = SelectedNode;
            // Only nodes with a positive part version can be renamed; LabelEdit is switched on for
            // this edit and off again in OnAfterLabelEdit.
            if (cnode is null || cnode.nPartVersion <= 0)
            {
                return;
            }

            try
            {
                this.LabelEdit = true;
                if (this.LabelEdit)
                {
                    // The current text is kept for restoring on cancel or rejection; a default
                    // version label is blanked so the user starts from an empty field.
                    prevAlias = cnode.Text;
                    if (cnode.Text.StartsWith(CatVerAlias.LR_VERSION))
                    {
                        cnode.Text = "";
                    }

                    cnode.BeginEdit();
                }
            }
            catch (Exception e) when (e is ArgumentOutOfRangeException || e is Exception)
            {
            }
        }

        string prevAlias;

        protected override void OnBeforeLabelEdit(NodeLabelEditEventArgs e)
        {
            base.OnBeforeLabelEdit(e);
        }

        protected override void OnAfterLabelEdit(NodeLabelEditEventArgs e)
        {
            base.OnAfterLabelEdit(e);
            try
            {
                {
                    TreeNodeCollection siblings;
                    // For a top-level node the siblings are the root nodes; the edited node itself
                    // is among them, so re-entering its current text counts as a clash.
                    if (e.Node.Parent is null)
                    {
                        siblings = Nodes;
                    }
                    else
                    {
                        siblings = e.Node.Parent.Nodes;
                    }
                    bool changeOK = true;

                    var cnode = (CatNode)e.Node;
                    // set the label if user cancelled the edit
                    if (e.Label is null && prevAlias is object)
                    {
                        e.Node.Text = prevAlias;
                       
                        return;
                    }

                    // A blank label deletes the alias, commits the alias store at once and shows
                    // the default version text again.
                    if (e.Label.Trim().Length == 0)
                    {
                        e.CancelEdit = true; // edit cancelled - always

                        // remove alias
                        CatVerAlias.RemoveAlias(cnode.catGUID, cnode.nPartVersion);
                        CatVerAlias.AcceptChanges();
                        e.Node.Text = CatVerAlias.GetVersionNodeText(cnode.catGUID, cnode.nPartVersion);
                        return;
                    }

                    // Sibling texts are compared ignoring case; on a clash no alias is stored.
                    foreach (var N in siblings)
                    {
                        if (((TreeNode)N).Text.Equals(e.Label, StringComparison.InvariantCultureIgnoreCase))
                        {
                            changeOK = false;
                            break;
                        }
                    }

                    {
                        if (changeOK)
                        {
                            // check availability of alias
                            if (CatVerAlias.IsValidAlias(e.Label, cnode.catGUID, cnode.nPartVersion))
                            {
                                // register the alias
                                CatVerAlias.SetAlias(e.Label, cnode.catGUID, cnode.nPartVersion);
                                CatVerAlias.AcceptChanges();

                            }
                            else
                            {
                                MsgBox.Create().Show(LocalLRS.GetStr("strInvalidCategoryVarsionAlias", "#<strInvalidCategoryVarsionAlias>") + "\r\n\r\n'" + e.Label + "'", System.Windows.Forms.MessageBoxIcon.Warning, LogMan.strApp);
                                e.CancelEdit = true;
                                e.Node.Text = prevAlias;
                            }
                        }
                    
                }
                    return;
                }
            }
            catch (Exception e2) when (e2 is ArgumentOutOfRangeException || e2 is Exception)
            {
            }
            finally
            {
                // Label editing is turned off however the edit ended, so only EditSelectedCategory
                // starts another one.
                this.LabelEdit = false;
            }
        }
    }
}
