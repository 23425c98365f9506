/*
 * Shows a category tree limited to bookmarked top branches and keeps those bookmarks in an XML
 * file in the temp directory. Setting BookmarkFile loads the bookmark set, and SaveBmkFile writes
 * it back. AddBookmark and RemoveBookmark change the set, then rebuild the tree through
 * LoadDS_NEW. LoadDS_NEW builds one subtree per bookmark from the report table rows beneath it,
 * with separate child nodes when a branch has several versions. FindFirstNode and GetSyncNode
 * locate a branch's node in NodesHT under the deepest bookmark that contains it.
 */
using System;
using System.Data;
using System.Linq;
using System.ComponentModel;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.Common.Streams;

namespace AlleVia.SMAP.Controls
{
    public class catBookmark : CatViewer
    {
        /// <summary>
        /// Null while no bookmark file is set. Otherwise its CatBmk rows hold the bookmarked top
        /// branches in UpPath.
        /// </summary>
        private AlleVia.SMAP.Document.CatBookmarkSet BMK = null;

        /// <summary>
        /// The setter turns null into an empty string, so this field is never null.
        /// </summary>
        private string m_BmkFile = "";
        public catBookmark()
            : base()
        {

        }
        [DefaultValue("")]
        public string BookmarkFile
        {
            get
            {
                return m_BmkFile;
            }
            set
            {
                // Null is stored as an empty string, which the next check treats as "no bookmarks"
                // and clears BMK.
                if ((value == null))
                    m_BmkFile = "";
                else
                    m_BmkFile = value;

                if (string.IsNullOrEmpty(m_BmkFile))
                {
                    BMK = null;
                    return;
                }

                // Each assignment starts a fresh set. Read exceptions are caught, so BMK stays
                // non-null even if the file is missing or unreadable.
                BMK = new AlleVia.SMAP.Document.CatBookmarkSet();
                try {
                BMK.ReadXml(FileServer.BuildPath(FileServer.GetTempDirectory(), BookmarkFile));
                }
                catch(Exception){}
            }
        }

        /// <summary>
        /// Does nothing when no file name is set. Write exceptions are caught, so a failed save
        /// gives no signal to the caller.
        /// </summary>
        public void SaveBmkFile()
        {
            if (string.IsNullOrEmpty(BookmarkFile))
                return;
            try
            {
                AlleVia.SMAP.Base.FileServer.WriteXML(this.BMK, AlleVia.SMAP.Base.FileServer.BuildPath(FileServer.GetTempDirectory(), BookmarkFile), System.Data.XmlWriteMode.IgnoreSchema);
            }
            catch(Exception){}
        }

        /// <summary>
        /// Ignores null or empty branches, a null BMK and branches already bookmarked. The bookmark
        /// is not written to disk here; SaveBmkFile must be called for that.
        /// </summary>
        public void AddBookmark(string topBranch)
        {
            if ((BMK == null) | (topBranch == null))
                return;
            if (string.IsNullOrEmpty(topBranch))
                return;

            if (BMK.CatBmk.FindByUpPath(topBranch) != null)
                return;

            BMK.CatBmk.AddCatBmkRow(topBranch);
            // Expansion is saved before the rebuild, because LoadDS_NEW clears Nodes. It is
            // restored afterwards on the new nodes.
            SaveExpansion();
            LoadDS_NEW();
            LoadExpansion();
        }

        public void RemoveBookmark(string topBranch)
        {
            if ((BMK == null) | (topBranch == null))
                return;

            if (string.IsNullOrEmpty(topBranch))
                return;

            // Removing a branch that is not bookmarked is a silent no-op.
            AlleVia.SMAP.Document.CatBookmarkSet.CatBmkRow catBmkRow = BMK.CatBmk.FindByUpPath(topBranch);
            if (catBmkRow == null)
                return;

            BMK.CatBmk.RemoveCatBmkRow(catBmkRow);
            SaveExpansion();
            LoadDS_NEW();
            LoadExpansion();
        }

        /// <summary>
        /// True only when BMK exists, the branch is non-empty and not yet bookmarked. It mirrors
        /// the guards in AddBookmark.
        /// </summary>
        public bool CanBookmark(string topBranch)
        {
            bool b = false;
            if (BMK == null | topBranch == null)
                return b;

            if (string.IsNullOrEmpty(topBranch))
                return b;

            return BMK.CatBmk.FindByUpPath(topBranch) == null;
        }

        /// <summary>
        /// Tries each ancestor of branch as a top branch, deepest first, and returns the first node
        /// found. Each step drops the last category from branch and prepends it to vBranch. So
        /// vBranch always starts with the last category of the candidate top branch, as the node
        /// paths in LoadDS_NEW do. It returns null if no candidate matches.
        /// </summary>
        public AlleVia.SMAP.Base.CatNode FindFirstNode(string branch)
        {
            if (branch == null) 
                return null;

            string vBranch = "";

            while (!string.IsNullOrEmpty(branch))
            {
                vBranch = General.BuildCatBranch(General.GetLastCat(branch), vBranch);
                string key = branch + "@#" + vBranch;
                if (NodesHT.Contains(key))
                    return (CatNode)NodesHT[key];
                branch = General.GetParentCatBranch(branch);
            }

            return null;
        }

        private bool IsBookmark
        {
            get
            {
                return !string.IsNullOrEmpty( m_BmkFile);
            }
        }

        /// <summary>
        /// Rebuilds the whole tree. The outer loop runs over bookmarks and the inner loop over the
        /// table's DefaultView rows. A row under two bookmarks therefore appears in both subtrees,
        /// each node tagged with its own TopBranch.
        /// </summary>
        protected override void LoadDS_NEW()
        {
            // загрузить из таблицы

            string  key = "";
            // сохранить текущую позицию
            if (SelectedNode != null)
            {
                key = SelectedNode.Key;
                SelectedNode = null;
            }

            Nodes.Clear();

            // m_PC maps node keys to nodes for this rebuild, so shared path prefixes reuse one
            // node.
            m_PC.Clear();
            
            for (int k=0; k<= BMK.CatBmk.Count -1; k++)
            {
                for (int i=0; i<= ((Document.TableReport_NEW)mCDR).Table.DefaultView.Count -1; i++)
                {
                    AlleVia.SMAP.Document.repTable.CatRow rw = (AlleVia.SMAP.Document.repTable.CatRow)((Document.TableReport_NEW)mCDR).Table.DefaultView[i].Row;

                    CatNode tn = null;
                    CatNode ptn = null;

                    string[] aStr = null;
                    string vBrunch = null;
                    if (General.IsCatSubBranch(BMK.CatBmk[k].UpPath, rw.Branch))
                    {
                        // Example, writing the separator as /: UpPath "A/B" and branch "A/B/C/D"
                        // give remainder "C/D". The next line prefixes it to "B/C/D", which splits
                        // into B, C, D.
                        vBrunch = rw.Branch.Substring(BMK.CatBmk[k].UpPath.Length).Trim(General.CATEGORY_SEPARATOR);

                        vBrunch = General.GetLastCat( BMK.CatBmk[k].UpPath) + General.CATEGORY_SEPARATOR.ToString() + vBrunch;

                        vBrunch = vBrunch.Trim(General.CATEGORY_SEPARATOR);
                        aStr = vBrunch.Split(General.CATEGORY_SEPARATOR);
                        if (aStr.Length != 0)
                        {
                            string vPath = aStr[0];

                            for (int j=0; j<= aStr.Length-1; j++)
                            {
                                // Проверка на дупликаты

                                if (m_PC.Contains(CatNode.GetKey(vPath, BMK.CatBmk[k].UpPath)))
                                {
                                    // выполнить узлы с таким ключом найдено 1 или тот что только что добавлен
                                    tn = ((CatNode)m_PC[CatNode.GetKey(vPath, BMK.CatBmk[k].UpPath)]);
                                }
                                else
                                { // нету такого добавить

                                    tn = new CatNode(aStr[j], "", -1, "", NORM_ID.EMPTY, CATALOG_ID.Main, 0);
                                    tn.TopBranch = BMK.CatBmk[k].UpPath;

                                    // добавить и сохранить
                                    if (j == 0)
                                    {
                                        Nodes.Add(tn);
                                    }
                                    else
                                    {
                                        // The parent is fetched from m_PC by the key of the
                                        // preceding path. It must already have been added in an
                                        // earlier pass of this loop.
                                        ptn = ((CatNode)m_PC[CatNode.GetKey(StrFromArr(j - 1, aStr), BMK.CatBmk[k].UpPath)]);
                                        ptn.Nodes.Add(tn);

                                    }
                                    m_PC.Add(tn.Key, tn);
                                }
                                // строим следующий узел
                                if (j != aStr.Length - 1)
                                {
                                    // есть следующий. толкать строки
                                    vPath = vPath + General.CATEGORY_SEPARATOR.ToString() + aStr[j + 1];
                                }

                            } // ...for...             
                        }

                        // At this point tn is the node for the row's full branch. When other
                        // versions of that branch exist, each row gets its own version child under
                        // it.
                        if (HasMoreVersions_new(rw.Branch, (int)rw.SortVersion))
                        {
                            CatNode tn1 = null;
                            CatNode ptn1 = null;

                            ptn1 = tn;
                            // Only the row with the highest version fills the shared branch node,
                            // so the branch node shows the newest version's data.
                            if (ImIHighestVer_NEW(rw.Branch, (int)rw.SortVersion))
                            {
                                // если еще не заполнена установить строку таблицы
                                tn.Specification = rw.Spec;
                                tn.ID = rw.id_cat;
                                tn.catGUID = rw.aGUID;
                                tn.Norm = (NORM_ID)rw.norm;
                                tn.Catalog = (CATALOG_ID)rw.catalog;
                                tn.nPartVersion = (int)rw.SortVersion;
                                tn.TopBranch = BMK.CatBmk[k].UpPath;
                                tn.DocCount = rw.DocCount;


                            }

                            tn1 = new CatNode(CatVerAlias.GetVersionNodeText(rw.aGUID, (int)rw.SortVersion, true), "", -1, "", NORM_ID.EMPTY, CATALOG_ID.Main, 0);
                            ptn1.Nodes.Add(tn1);
                            tn1.TopBranch = BMK.CatBmk[k].UpPath;
                            m_PC.Add(tn1.Key, tn1);
                            // From here the row data below goes onto the version node instead of
                            // the branch node.
                            tn = tn1;


                        }

                        // заполнить

                        tn.Specification = rw.Spec;
                        tn.ID = rw.id_cat;
                        tn.catGUID = rw.aGUID;
                        tn.Norm = (NORM_ID)rw.norm;
                        tn.Catalog = (CATALOG_ID)rw.catalog;
                        tn.nPartVersion = (int)rw.SortVersion;
                        tn.TopBranch = BMK.CatBmk[k].UpPath;
                        tn.DocCount = rw.DocCount;
                    }
                }
            } // ...for...
            
            // key is empty if nothing was selected. The selection is restored only if a node with
            // the same key was rebuilt.
            if (NodesHT.Contains(key))
                SelectedNode = ((CatNode)NodesHT[key]);
        }

       
        /// <summary>
        /// Scans the full table, not the filtered DefaultView. It is true if any row has the same
        /// branch and a different SortVersion.
        /// </summary>
        protected bool HasMoreVersions_new(string Path, int Ver)
        {
            foreach (AlleVia.SMAP.Document.repTable.CatRow rw in (AlleVia.SMAP.Document.repTable.CatDataTable)((Document.TableReport_NEW)mCDR).Table)
            {
                if ((rw.Branch == Path) & (rw.SortVersion != Ver))
                    return true;
            }
            return false;

        }

        /// <summary>
        /// A tie counts as highest. With versions 1 and 3 on a branch, Ver 3 gives true and Ver 1
        /// gives false.
        /// </summary>
        protected bool ImIHighestVer_NEW(string branch, int Ver)
        {
            foreach (AlleVia.SMAP.Document.repTable.CatRow rw in (AlleVia.SMAP.Document.repTable.CatDataTable)((Document.TableReport_NEW)mCDR).Table)
            {
                if ((rw.Branch == branch) & (rw.SortVersion > Ver)  )
                    return false;
            }
            return true;

        }

        /// <summary>
        /// Synchronisation uses the bookmark-aware lookup, so it finds the node under the deepest
        /// bookmark containing the branch.
        /// </summary>
        protected override CatNode GetSyncNode(string branch)
        {
            return FindFirstNode(branch);
        }
    }
}
