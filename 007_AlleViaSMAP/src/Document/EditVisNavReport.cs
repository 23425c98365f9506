/*
 * Adds editing of user-defined navigation nodes to a visual-navigation report. Nodes are keyed by
 * dot-separated codes, and each code is checked against two places: the report's data set rows and
 * the helper's stored node texts. NewUserNode picks a free code, and AddUserNode or
 * GetNodeRowByVNC create the row for it. DeleteUserNode removes a node from both places.
 * SaveAllUserNodes and SaveUserNodePath write descriptions back to the helper. Node text is read
 * in the language given to the constructor.
 */
using System;
using Microsoft.VisualBasic;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
    public class EditVisNavReport : VisNavReport
    {
        private readonly Language m_lang;

        public Language LoadedLang
        {
            get
            {
                return m_lang;
            }
        }

        public EditVisNavReport(Language lang)
        {
            this.m_lang = lang;
        }

        /// <summary>
        /// Categories whose Navigation does not match the helper's pattern get no row and return
        /// null. Otherwise the row is added for the parent code that GetNodeParent returns, with a
        /// norm row built from the category's norm.
        /// </summary>
        protected override VisNavSet.VisualNodeRow AddNodeRow(I_Category cat)
        {
            if (!VisNavHelper.VNCRegEx.IsMatch(cat.Navigation))
            {
                return null;
            }
            else
            {
                return AddNodeRow(-1, VisNavHelper.GetNodeParent(cat.Navigation), -1, AddNormRow((NORM_ID)cat.Norma), (string)null);
            }
        }

        /// <summary>
        /// Probes vncRoot.1, vncRoot.2, ... and returns the first code unused both in the data set
        /// (versions 0 and -1) and in the helper's store; an empty root yields plain "1", "2". With
        /// bEndCodeOnly only the trailing number is returned, e.g. "3" instead of "A.B.3".
        /// </summary>
        public string NewUserNode(string vncRoot, bool bEndCodeOnly = false)
        {
            // Numbering starts at 1 and rises until a candidate is free in all three lookups. For
            // root "A.B", if "A.B.1" and "A.B.2" are taken, the result is "A.B.3". The loop has no
            // upper bound.
            int i = 1;
            string vnc = vncRoot;
            while (true)
            {
                vnc = vncRoot;
                if (vnc.Length > 0)
                {
                    vnc += ".";
                }
                vnc += i.ToString();
                if (DataSet.VisualNode.FindByVNCVersion(vnc, 0) == null && !HasUserNode(vnc) && !VisNavHelper.NodeExists(vnc))
                {
                    break;
                }
                i++;
            }
            if (bEndCodeOnly)
            {
                return i.ToString();
            }
            else
            {
                return vnc;
            }
        }

        /// <summary>
        /// Checks version -1 rows and the helper's store, but not version 0 rows, so it is narrower
        /// than the test NewUserNode uses.
        /// </summary>
        public bool UserNodeExists(string vnc)
        {
            if (HasUserNode(vnc))
            {
                return true;
            }
            if (VisNavHelper.NodeExists(vnc))
            {
                return true;
            }
            return false;
        }

        public bool HasUserNode(string vnc)
        {
            // Version -1 is the lookup used for user rows; NewUserNode also probes version 0.
            return DataSet.VisualNode.FindByVNCVersion(vnc, -1) != null;
        }

        public VisNavSet.VisualNodeRow AddUserNode(string vnc)
        {
            // The code is used as given, with an empty norm and no parent check.
            return AddNodeRow(-1, vnc, -1, AddNormRow(NORM_ID.EMPTY), (string)null);
        }

        /// <summary>
        /// Expects a version -1 row for the code to exist. The data set row is deleted first, then
        /// the helper entry.
        /// </summary>
        public void DeleteUserNode(string vnc)
        {
            DataSet.VisualNode.FindByVNCVersion(vnc, -1).Delete();
            VisNavHelper.DeleteUserNode(vnc);
        }

        /// <summary>
        /// Only rows the helper classifies as user nodes are saved, each under LoadedLang.
        /// </summary>
        public void SaveAllUserNodes()
        {
            foreach (VisNavSet.VisualNodeRow r in DataSet.VisualNode)
            {
                if (VisNavHelper.IsUserNode(r.VNC))
                {
                    string desc = "";
                    // Any exception while reading LangDesc leaves the description empty, so the
                    // code itself is saved as its text.
                    try
                    {
                        desc = r.LangDesc;
                    }
                    catch (Exception)
                    {
                    }
                    if (Strings.Len(desc) == 0)
                    {
                        desc = r.VNC;
                    }
                    VisNavHelper.SaveUserNode(r.VNC, LoadedLang, desc);
                }
            }
        }

        /// <summary>
        /// Only the starting code is tested with IsUserNode. The loop then saves it and each code
        /// GetNodeParent returns, until that is an empty string.
        /// </summary>
        public void SaveUserNodePath(string vnc)
        {
            if (!VisNavHelper.IsUserNode(vnc))
            {
                return;
            }
            while (Strings.Len(vnc) > 0)
            {
                VisNavSet.VisualNodeRow r = DataSet.VisualNode.FindByVNCVersion(vnc, -1);
                string desc = "";
                try
                {
                    if (r != null)
                    {
                        desc = r.LangDesc;
                    }
                }
                catch (Exception)
                {
                }
                if (Strings.Len(desc) == 0)
                {
                    desc = vnc;
                }
                // Unlike SaveAllUserNodes, this saves under the local language rather than
                // LoadedLang.
                VisNavHelper.SaveUserNode(vnc, LocalLRS.Lang, desc);
                // The same text is also written for the default language, but only when that
                // language differs and has no text yet. This keeps existing default-language texts
                // intact.
                if (LocalLRS.Lang != Settings.DefaultLanguage && Strings.Len(VisNavHelper.GetNodeText(vnc, Settings.DefaultLanguage)) == 0)
                {
                    VisNavHelper.SaveUserNode(vnc, Settings.DefaultLanguage, desc);
                }
                vnc = VisNavHelper.GetNodeParent(vnc);
            }
        }

        /// <summary>
        /// Get-or-create: returns the version -1 row, adding a user node row when none exists.
        /// </summary>
        public VisNavSet.VisualNodeRow GetNodeRowByVNC(string vnc)
        {
            VisNavSet.VisualNodeRow ret;
            ret = DataSet.VisualNode.FindByVNCVersion(vnc, -1);
            if (ret == null)
            {
                ret = AddUserNode(vnc);
            }
            return ret;
        }

        public void LoadFromFile(bool bUserOnly = false)
        {
            foreach (VisNavHelpSet.NavTextRow n in VisNavHelper.ds.NavText.Rows)
            {
                // An entry is skipped only when bUserOnly is set and the helper does not classify
                // it as a user node. Otherwise every NavText entry gets a row.
                if (!(bUserOnly & !VisNavHelper.IsUserNode(n.vnc)))
                {
                    // Failures from AddUserNode are ignored, so one entry that cannot be added
                    // does not stop the rest.
                    try
                    {
                        AddUserNode(n.vnc);
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Node captions come from the helper in the language fixed at construction.
        /// </summary>
        protected override string GetNodeText(string VNC)
        {
            return VisNavHelper.GetNodeText(VNC, m_lang);
        }
    }
}
