/*
 * Builds a tree of navigation nodes from the categories of a CatDict into a VisNavSet, whose
 * VisualNode table relates each row to its parent by code and version. Load clears the nodes,
 * recreates the root and adds each category whose norm is selected. Before adding a node,
 * AddNodeRow recursively adds a structure node (version -1, category -1) for every parent code not
 * yet present. The Norm table fills on the way and is kept between loads, so a norm's IsSelected
 * flag carries over to the next Load. Callers then walk the tree from RootVisualNode with
 * GetSortedChildNodes.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Linq;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
    /// <summary>The nodes of the visual navigation (by code and version) and the norms they belong to.</summary>
    public class VisNavSet : DataSet
    {
        public readonly VisualNodeDataTable VisualNode = new VisualNodeDataTable();
        public readonly NormDataTable Norm = new NormDataTable();

        public VisNavSet()
        {
            DataSetName = "VisNavSet";
            Tables.AddRange(new DataTable[] { VisualNode, Norm });
            // createConstraints is false, so a row whose parent key has no matching row is
            // allowed. The root's parent key ("", -2) never matches, which leaves its parent null.
            Relations.Add(new DataRelation("VisualNode_Parent", new[] { VisualNode.Columns["VNC"], VisualNode.Columns["Version"] },
                new[] { VisualNode.Columns["ParentVNC"], VisualNode.Columns["ParentVersion"] }, false));
        }

        public class VisualNodeDataTable : AlleVia.Common.Streams.Datasets.TypedTable<VisualNodeRow>
        {
            /// <summary>
            /// VNC and Version form the key that FindByVNCVersion searches.
            /// </summary>
            public VisualNodeDataTable() : base("VisualNode", new[] { "VNC", "Version" }, "ID_cat", typeof(int), "VNC", typeof(string), "Version", typeof(int),
                "LangDesc", typeof(string), "ParentVNC", typeof(string), "ParentVersion", typeof(int), "ID_norm", typeof(int))
            {
            }

            public VisualNodeRow FindByVNCVersion(string VNC, int Version) => Find(VNC, Version);

            /// <summary>
            /// A null description is stored as "", which is what IsLangDescNull relies on.
            /// </summary>
            internal VisualNodeRow AddVisualNodeRow(int ID_cat, string VNC, int Version, string LangDesc, string ParentVNC, int ParentVersion, int ID_norm) =>
                AddRow(ID_cat, VNC, Version, LangDesc ?? "", ParentVNC, ParentVersion, ID_norm);
        }

        public class VisualNodeRow : AlleVia.Common.Streams.Datasets.TypedRow
        {
            public VisualNodeRow(DataRowBuilder builder) : base(builder)
            {
            }

            public int ID_cat { get => Get<int>("ID_cat"); set => this["ID_cat"] = value; }
            public string VNC { get => Get<string>("VNC"); set => this["VNC"] = value; }
            public int Version { get => Get<int>("Version"); set => this["Version"] = value; }
            public string LangDesc { get => Get<string>("LangDesc"); set => this["LangDesc"] = value; }
            /// <summary>
            /// An empty description counts as null here.
            /// </summary>
            public bool IsLangDescNull() => LangDesc.Length == 0;
            public VisualNodeRow VisualNodeRowParent => (VisualNodeRow)GetParentRow("VisualNode_Parent");
            public VisualNodeRow[] GetChildNodes() => GetChildRows("VisualNode_Parent").Cast<VisualNodeRow>().ToArray();
        }

        public class NormDataTable : AlleVia.Common.Streams.Datasets.TypedTable<NormRow>
        {
            public NormDataTable() : base("Norm", new[] { "ID" }, "ID", typeof(int), "Name", typeof(string), "IsValid", typeof(bool), "IsSelected", typeof(bool))
            {
            }

            public DataColumn NameColumn => Columns["Name"];
            public DataColumn IsValidColumn => Columns["IsValid"];
            public NormRow FindByID(int ID) => Find(ID);
            /// <summary>
            /// A new norm starts out both valid and selected.
            /// </summary>
            internal NormRow AddNormRow(int ID, string Name) => AddRow(ID, Name, true, true);
        }

        public class NormRow : AlleVia.Common.Streams.Datasets.TypedRow
        {
            public NormRow(DataRowBuilder builder) : base(builder)
            {
            }

            public int ID { get => Get<int>("ID"); set => this["ID"] = value; }
            public string Name { get => Get<string>("Name"); set => this["Name"] = value; }
            public bool IsValid { get => Get<bool>("IsValid"); set => this["IsValid"] = value; }
            public bool IsSelected { get => Get<bool>("IsSelected"); set => this["IsSelected"] = value; }
        }
    }

    /// <summary>
    /// The visual navigation of the categories of a CatDict: each category is a node under its
    /// navigation code (Navigation, version), below the structure nodes of the code's parents
    /// (version -1, category -1), up to the root (code ""). Categories of an unselected norm are
    /// left out.
    /// </summary>
    public class VisNavReport : BaseReport
    {
        protected readonly VisNavSet mVN = new VisNavSet();

        public VisNavSet DataSet
        {
            get { return mVN; }
        }

        public VisNavSet.VisualNodeRow RootVisualNode { get; private set; }

        public static readonly IComparer NodeComparer = new VisualNodeComparer();

        public VisNavReport()
        {
            // The root is made at construction so that RootVisualNode is not null even before the
            // first Load.
            RootVisualNode = AddNodeRow(-1, "", -1, null, null);
        }

        protected override bool IsDataSourceTypeSupported(object Ds)
        {
            return Ds is CatDict;
        }

        protected override void Load()
        {
            // Only the nodes are cleared here; Norm rows and their IsSelected values persist.
            mVN.VisualNode.Clear();
            // The root has to be added again because Clear removed it.
            RootVisualNode = AddNodeRow(-1, "", -1, null, null);
            if (DataSource == null)
                return;
            // AddNormRow registers an unseen norm as selected. Categories are left out only when
            // their norm was deselected after an earlier Load.
            foreach (I_Category cat in (ICollection)DataSource.Data)
                if (AddNormRow(cat.Norma).IsSelected)
                    AddNodeRow(cat);
        }

        protected virtual VisNavSet.VisualNodeRow AddNodeRow(I_Category cat)
        {
            return AddNodeRow(cat.ID, cat.Navigation, cat.GUIDVer.Version.ToInteger(), AddNormRow(cat.Norma), cat.Specification);
        }

        /// <summary>The node of that code and version, added (with its missing parents) when it is not there yet.</summary>
        protected VisNavSet.VisualNodeRow AddNodeRow(int id_cat, string vnc, int version, VisNavSet.NormRow norm, string desc)
        {
            // A node that already exists is returned as is. A second category with the same code
            // and version adds nothing, and neither does a category of version -1 whose code
            // already has a structure node.
            VisNavSet.VisualNodeRow row = mVN.VisualNode.FindByVNCVersion(vnc, version);
            if (row != null)
                return row;
            string parent = vnc.Length == 0 ? "" : VisNavHelper.GetNodeParent(vnc);
            // Example: if GetNodeParent("X") gives "P" and P's parent is "", adding X version 2
            // adds ("P", -1) under the root ("", -1), then ("X", 2) under ("P", -1). Recursion
            // stops at a code that exists or is empty.
            if (vnc.Length > 0)
                AddNodeRow(-1, parent, -1, norm, null);
            // A structure node takes its text from VisNavHelper in LocalLRS.Lang and the norm of
            // the category that first needed it. The root gets parent version -2 and norm 0.
            return mVN.VisualNode.AddVisualNodeRow(id_cat, vnc, version, desc ?? (vnc.Length == 0 ? "" : GetNodeText(vnc)), parent,
                vnc.Length == 0 ? -2 : -1, norm == null ? 0 : norm.ID);
        }

        protected VisNavSet.NormRow AddNormRow(NORM_ID id)
        {
            // A norm is added only the first time its ID is seen, named by General.NormToString.
            return mVN.Norm.FindByID((int)id) ?? mVN.Norm.AddNormRow((int)id, General.NormToString(id));
        }

        protected virtual string GetNodeText(string VNC)
        {
            return VisNavHelper.GetNodeText(VNC, LocalLRS.Lang);
        }

        public VisNavSet.VisualNodeRow[] GetSortedChildNodes(VisNavSet.VisualNodeRow parent)
        {
            VisNavSet.VisualNodeRow[] rows = parent.GetChildNodes();
            // Sorts in place, by ordinal code and then by version. So "A10" comes before "A2", and
            // a structure node (-1) comes before the versions of the same code.
            Array.Sort(rows, NodeComparer);
            return rows;
        }

        /// <summary>True when the node's parent stands for a category's versions (category -2).</summary>
        public bool HasVirtualParentNode(VisNavSet.VisualNodeRow row)
        {
            VisNavSet.VisualNodeRow p = row.VisualNodeRowParent;
            return p != null && p.ID_cat == -2;
        }

        /// <summary>The node's picture, null when it has none.</summary>
        public static Bitmap GetNodeBitmap(VisNavSet.VisualNodeRow row)
        {
            string path = VisNavHelper.FindNodeImagePath(row.VNC, true);
            // The Bitmap keeps the image file open until it is disposed, which falls to the
            // caller.
            return FileServer.FileExists(path) ? new Bitmap(path) : null;
        }

        /// <summary>Orders nodes by code, then by version.</summary>
        private class VisualNodeComparer : IComparer
        {
            public int Compare(object x, object y)
            {
                VisNavSet.VisualNodeRow a = (VisNavSet.VisualNodeRow)x, b = (VisNavSet.VisualNodeRow)y;
                int c = string.CompareOrdinal(a.VNC, b.VNC);
                return c != 0 ? c : a.Version.CompareTo(b.Version);
            }
        }
    }
}
