/*
 * A category tree editor built on CatViewer lets the user add, rename and delete category nodes in
 * place, and its Allow* events report which of those actions fit the current selection. The base
 * class reports a parent, end or empty selection, and each handler here raises the matching
 * permission events. An end category is also highlighted along its ancestor path and raises either
 * a user or a standard selection event. AddCategoryToSelected creates a uniquely numbered node and
 * opens label editing, and OnAfterLabelEdit checks the typed name and swaps in a renamed node. The
 * bNodeSelected flag lets a click on empty space clear the selection, and bLoading holds back
 * selection events during the swap.
 */
namespace AlleVia.SMAP.EditControls
{
    using AlleVia.Common;
    using AlleVia.Common.Streams;
    using AlleVia.SMAP.Base;
    using AlleVia.SMAP.Base.Controls;
    using AlleVia.SMAP.Controls;
    using Microsoft.VisualBasic;
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;

    public class CatTreeEditor : CatViewer
    {
        private IContainer components;
        /// <summary>
        /// Counter appended to new category names; it only grows, so each pass of the retry loop in
        /// AddCategoryToSelected tries a higher number.
        /// </summary>
        private int nNewNodes;
        public const string NEW_TAG = "new";
        /// <summary>
        /// True while OnAfterLabelEdit removes and re-adds a renamed node, so OnEndCategorySelected
        /// still updates styling and permissions but raises no category-selected event.
        /// </summary>
        private bool bLoading;
        /// <summary>
        /// When false, OnSelectedNodeChanged resets the selection to null; OnMouseUp sets it from
        /// whether the click hit a node.
        /// </summary>
        private bool bNodeSelected = true;

        public event AllowAddChangedEventHandler AllowAddChanged;

        public event AllowDeleteChangedEventHandler AllowDeleteChanged;

        public event AllowEditChangedEventHandler AllowEditChanged;

        public event StdCategorySelectedEventHandler StdCategorySelected;

        public event UserCategorySelectedEventHandler UserCategorySelected;

        public CatTreeEditor()
        {
            this.SizeChanged += new EventHandler(this.CatTreeEditor_SizeChanged);
            base.ParentCategorySelected += new CatViewer.ParentCategorySelectedEventHandler(this.OnParentCategorySelected);
            base.NoNodeSelected += new CatViewer.NoNodeSelectedEventHandler(this.OnNoNodeSelected);
            base.EndCategorySelected += new CatViewer.EndCategorySelectedEventHandler(this.OnEndCategorySelected);
            this.InitializeComponent();
        }

        /// <summary>
        /// Loops until the candidate name matches no sibling under the selection (or root) ignoring
        /// case; e.g. if "X 1" exists, the counter moves on and "X 2" is used. With a path like
        /// "A\B", a parent "A n" and a child "B n" are created with the same number, and only the
        /// parent name is checked. A path with no backslash makes Substring throw, and the catch
        /// leaves the tree unchanged.
        /// </summary>
        public void AddCategoryToSelected(string catFromInvContentCenterStr = "")
        {
            CatNode selectedNode = base.SelectedNode;
            try
            {
                string text = null;
                bool flag = false;
                string s = "";
                CatNode node2;
                CatNode node3;
                do
                {
                    this.nNewNodes++;
                    s = this.nNewNodes.ToString();
                    s = s.Trim();
                    if (!string.IsNullOrEmpty(catFromInvContentCenterStr))
                    {
                        text = catFromInvContentCenterStr.Substring(0, catFromInvContentCenterStr.LastIndexOf("\\")) + " " + s;
                    }
                    else
                    {
                        text = LocalLRS.GetStr("strNewCategory") + " " + s;
                    }
                    flag = false;
                    TreeNodeCollection nodes = null;
                    if (selectedNode == null)
                    {
                        nodes = base.Nodes;
                    }
                    else
                    {
                        nodes = selectedNode.Nodes;
                    }
                    foreach (CatNode node in nodes)
                    {
                        if (node.Text.ToUpper() == text.ToUpper())
                        {
                            flag = true;
                            break;
                        }
                    }
                }
                while (flag);
                node2 = null;
                node2 = new CatNode(text, "", -1, Guids.EMPTY_GUID, default(NORM_ID), default(CATALOG_ID), 0) { IsNewCreated = true };
                node3 = null;
                if (!string.IsNullOrEmpty(catFromInvContentCenterStr))
                {
                    node3 = new CatNode(catFromInvContentCenterStr.Substring(catFromInvContentCenterStr.LastIndexOf("\\") + 1) + " " + s, "", -1, Guids.EMPTY_GUID, default(NORM_ID), default(CATALOG_ID), 0) { IsNewCreated = true };
                    node2.Nodes.Add(node3);
                }
                if (selectedNode == null)
                {
                    base.Nodes.Add(node2);
                }
                else
                {
                    // A pending label edit on the selected node is ended without cancelling before
                    // the child is added.
                    if (selectedNode.IsEditing)
                    {
                        selectedNode.EndEdit(false);
                    }
                    selectedNode.Nodes.Add(node2);
                    selectedNode.Specification = "";
                }
                base.Refresh();
                // Set so OnSelectedNodeChanged keeps the programmatic selection below instead of
                // clearing it.
                this.bNodeSelected = true;
                if (node3 != null)
                {
                    // The deepest new node is selected so that EditSelectedCategory opens its
                    // label for typing.
                    base.SelectedNode = node3;
                }
                else
                {
                    base.SelectedNode = node2;
                }
                this.EditSelectedCategory();
            }
            catch (Exception)
            {
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Does nothing without a selection; any exception from the removal is swallowed.
        /// </summary>
        public void DeleteSelectedCategory()
        {
            TreeNode selectedNode = base.SelectedNode;
            if (selectedNode != null)
            {
                try
                {
                    base.Nodes.Remove(selectedNode);
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Enables LabelEdit only for this edit; OnAfterLabelEdit switches it off again, so labels
        /// can only be edited when an edit is started here.
        /// </summary>
        public void EditSelectedCategory()
        {
            TreeNode selectedNode = base.SelectedNode;
            if (selectedNode != null)
            {
                try
                {
                    base.LabelEdit = true;
                    if (base.LabelEdit)
                    {
                        selectedNode.BeginEdit();
                    }
                }
                catch (Exception)
                {
                }
            }
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }

        /// <summary>
        /// Clears earlier styling, then walks from the node up to the root, setting the selected
        /// font and colUser for user nodes or colSelected for the rest. User end nodes allow add,
        /// delete and edit (isEnd true); standard ones allow none.
        /// </summary>
        private void OnEndCategorySelected(CatNode cnode)
        {
            base.ResetNodeStyles(base.Nodes);
            for (TreeNode node = cnode; node != null; node = node.Parent)
            {
                node.NodeFont = base.fontSelected;
                if (base.IsUserNode((CatNode)node))
                {
                    node.ForeColor = CatViewer.colUser;
                }
                else
                {
                    node.ForeColor = CatViewer.colSelected;
                }
            }
            if (base.IsUserNode(cnode))
            {
                this.AllowAddChanged?.Invoke(true);
                this.AllowDeleteChanged?.Invoke(true);
                this.AllowEditChanged?.Invoke(true, true);
                if (!this.bLoading)
                {
                    this.UserCategorySelected?.Invoke(cnode);
                }
            }
            else
            {
                this.AllowAddChanged?.Invoke(false);
                this.AllowDeleteChanged?.Invoke(false);
                this.AllowEditChanged?.Invoke(false, true);
                if (!this.bLoading)
                {
                    this.StdCategorySelected?.Invoke(cnode);
                }
            }
        }

        /// <summary>
        /// With nothing selected only adding is allowed, and AddCategoryToSelected then adds at
        /// root level.
        /// </summary>
        private void OnNoNodeSelected()
        {
            this.AllowAddChanged?.Invoke(true);
            this.AllowDeleteChanged?.Invoke(false);
            this.AllowEditChanged?.Invoke(false, false);
        }

        /// <summary>
        /// A parent allows adding below it but not deleting; editing is offered only for user
        /// nodes, with isEnd false.
        /// </summary>
        private void OnParentCategorySelected(CatNode cnode)
        {
            this.AllowAddChanged?.Invoke(true);
            this.AllowDeleteChanged?.Invoke(false);
            this.AllowEditChanged?.Invoke(base.IsUserNode(cnode), false);
        }

        /// <summary>
        /// When the click hits another node, that node's colours are copied onto the previous
        /// selection. If either node is null, the property access throws and the catch skips the
        /// copy. A click on empty space sets bNodeSelected false, so the selection is cleared.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            CatNode nodeAt = (CatNode)base.GetNodeAt(e.X, e.Y);
            try
            {
                if (nodeAt != base.SelectedNode)
                {
                    base.SelectedNode.BackColor = nodeAt.BackColor;
                    base.SelectedNode.ForeColor = nodeAt.ForeColor;
                }
            }
            catch
            {
            }
            this.bNodeSelected = nodeAt != null;
            base.SelectedNode = nodeAt;
        }

        /// <summary>
        /// Undoes a selection change when the last mouse click hit no node.
        /// </summary>
        protected override void OnSelectedNodeChanged(EventArgs e)
        {
            base.OnSelectedNodeChanged(e);
            if (!this.bNodeSelected)
            {
                base.SelectedNode = null;
            }
        }

        /// <summary>
        /// A null Label means the edit produced no new text, so nothing is checked. A name is
        /// rejected if it is blank after trimming, contains CATEGORY_SEPARATOR, or matches a
        /// sibling's text ignoring case; CancelEdit then restores the old label. LabelEdit is
        /// switched off at the end in every case, even after an exception.
        /// </summary>
        protected override void OnAfterLabelEdit(NodeLabelEditEventArgs e)
        {
            base.OnAfterLabelEdit(e);
            try
            {
                if (e.Label != null)
                {
                    TreeNodeCollection nodes = null;
                    if (e.Node.Parent == null)
                    {
                        nodes = base.Nodes;
                    }
                    else
                    {
                        nodes = e.Node.Parent.Nodes;
                    }
                    bool flag = true;
                    if (Strings.Len(Strings.Trim(e.Label)) < 1)
                    {
                        flag = false;
                    }
                    else if (e.Label.IndexOf(General.CATEGORY_SEPARATOR) >= 0)
                    {
                        flag = false;
                    }
                 foreach (TreeNode node in nodes)
                    if ((node != e.Node) && (node.Text.ToUpper() == Strings.Trim(e.Label).ToUpper()))
                        {
                            flag = false;
                            break;
                        }
                    if (!flag)
                    {
                        MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "peInvalidCategoryName", "#<peInvalidCategoryName>"] + "\r\n\r\n'" + e.Label + "'", MessageBoxIcon.Exclamation, AlleVia.SMAP.Base.LogMan.strApp);
                        e.CancelEdit = true;
                    }
                    else if (e.Node.Nodes.Count == 0)
                    {
                        // A valid name on a node without children replaces the node with a new
                        // CatNode carrying the trimmed label and the old node's data. bLoading
                        // hides the selection changes caused by the removal.
                        this.bLoading = true;
                        nodes.Remove(e.Node);
                        // The new node takes the trimmed label and keeps the category's own data.
                        CatNode old = (CatNode)e.Node;
                        CatNode item = new CatNode(Strings.Trim(e.Label), old.Specification, old.ID, old.catGUID, old.Norm, old.Catalog, old.nPartVersion) {
                            Tag = e.Node.Tag, Ids = old.Ids, TopBranch = old.TopBranch, VNC = old.VNC, IsVersionNode = old.IsVersionNode, DocCount = old.DocCount
                        };
                        foreach (TreeNode node3 in e.Node.Nodes)
                        {
                            item.Nodes.Add(node3);
                            node3.EnsureVisible();
                        }
                        nodes.Add(item);
                        base.Refresh();
                        // bLoading is cleared before the new node is selected, so that selection
                        // raises the user or standard category event again.
                        this.bLoading = false;
                        base.SelectedNode = item;
                    }
                }
            }
            catch (Exception)
            {
            }
            base.LabelEdit = false;
        }

        /// <summary>
        /// Sets bNodeSelected so the programmatic selection is kept. Any node found is styled and
        /// reported through OnEndCategorySelected, so it is treated as an end category.
        /// </summary>
        public override CatNode SelectNode(string strCatPath, bool bAddIfMissing = false)
        {
            this.bNodeSelected = true;
            CatNode node1 = (CatNode)base.SelectNode(strCatPath, bAddIfMissing);
            if (node1 != null)
            {
                this.OnEndCategorySelected(node1);
            }
            return node1;
        }

        /// <summary>
        /// A resize ends any running label edit without cancelling it, which fires the usual
        /// after-edit checks.
        /// </summary>
        private void CatTreeEditor_SizeChanged(object sender, EventArgs e)
        {
            if ((base.SelectedNode != null) && base.SelectedNode.IsEditing)
            {
                base.SelectedNode.EndEdit(false);
            }
        }

        public delegate void AllowAddChangedEventHandler(bool allow);

        public delegate void AllowDeleteChangedEventHandler(bool allow);

        /// <summary>
        /// isEnd is true only when OnEndCategorySelected raises the event and false for parent or
        /// empty selections.
        /// </summary>
        public delegate void AllowEditChangedEventHandler(bool allow, bool isEnd);

        public delegate void StdCategorySelectedEventHandler(CatNode cnode);

        public delegate void UserCategorySelectedEventHandler(CatNode cnode);
    }
}
