/*
 * A toolbar search strip made of a text box, a search button and two toggle buttons for whole-word
 * and case-sensitive matching. It raises FindFirst for the first search after the text or an
 * option changes, and FindNext for later searches. The shared _first flag drives this: editing the
 * text or toggling an option sets it, and a FindFirst that reports results clears it. Apart from
 * the control, FindDocumentsInDB runs a database filter on part file names and rechecks each hit
 * with GetRegEx. It then sorts the hits and returns each document with a number built from its
 * category and version.
 */
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;
using DevComponents.DotNetBar;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.VisualBasic.Devices;

namespace AlleVia.SMAP.Controls
{
    public class FindManagerItem : ItemContainer
    {
        #region "Custom Types"
        public delegate void FindFirstEventHandler(object sender, FindEventArgs e);
        public delegate void FindNextEventHandler(object sender, FindEventArgs e);
        public delegate string GetCatBranchDelegate(int id_cat);
        /// <summary>
        /// Handlers report their hit count in ResultsFound. Query, WholeWord and CaseSensitive are
        /// filled only for FindFirst; FindNext receives only SkipGroup.
        /// </summary>
        public class FindEventArgs : EventArgs
        {
            public string Query;
            public bool WholeWord;
            public bool CaseSensitive;
            public int ResultsFound;
            public bool SkipGroup;
        }
        #endregion
        public event FindFirstEventHandler FindFirst;
        public event FindNextEventHandler FindNext;
        /// <summary>
        /// Moves ID_Cat above the lower parts of a combined key. For example, ID_Cat 3, iVariant 2
        /// and ID 45 give 30002000045 in the sort key below.
        /// </summary>
        public const long CAT_VER_SHIFT = 10000000000;
        /// <summary>
        /// When this is null, FindDocumentsInDB sorts hits by a numeric key. When it is set, hits
        /// are sorted by the branch text it returns for each category.
        /// </summary>
        public static GetCatBranchDelegate GetCatBranch;
        readonly TextBoxItem txtSearch;
        readonly ButtonItem btnSearch;
        readonly ButtonItem btnWholeWord;
        readonly ButtonItem btnCaseSensitive;
        /// <summary>
        /// True means the next search must start over with FindFirst, using the current text and
        /// options.
        /// </summary>
        bool _first;
        bool _caseSensitive;
        bool _wholeWord;
        public FindManagerItem()
        {
            _first = true;

            ItemSpacing = 0;

            txtSearch = new TextBoxItem { Name = "txtSearch", TextBoxWidth = 140, TextBoxHeight = 22, Style = eDotNetBarStyle.Office2010 };
            btnSearch = new ButtonItem { Name = "btnSearch", Image = Resources._16_Find.ToBitmap(), Tooltip = LRS.Instance["AlleVia.SMAP.Controls", "btnFindNextTooltip", "#Search parts from the categories"], Style = eDotNetBarStyle.Office2010 };
            btnWholeWord = new ButtonItem { Name = "btnWholeWord", Style = eDotNetBarStyle.Office2010 };
            btnCaseSensitive = new ButtonItem { Name = "btnCaseSensitive", Style = eDotNetBarStyle.Office2010 };

            SubItems.AddRange(new BaseItem[] { txtSearch, btnSearch, btnWholeWord, btnCaseSensitive });

            txtSearch.TextChanged += TxtSearch_TextChanged;
            txtSearch.KeyPress += TxtSearch_KeyPress;
            // Focus changes of the inner text box are reported as focus changes of this container.
            txtSearch.GotFocus += (s, e) => OnGotFocus(new EventArgs());
            txtSearch.LostFocus += (s, e) => OnLostFocus(new EventArgs());

            btnSearch.Click += BtnSearch_Click;
            btnCaseSensitive.Click += BtnCaseSensitive_Click;
            btnWholeWord.Click += BtnWholeWord_Click;
            SetButtons();
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                txtSearch.TextChanged -= TxtSearch_TextChanged;
                txtSearch.KeyPress -= TxtSearch_KeyPress;

                btnSearch.Click -= BtnSearch_Click;
                btnCaseSensitive.Click -= BtnCaseSensitive_Click;
                btnWholeWord.Click -= BtnWholeWord_Click;
            }
            base.Dispose(disposing);
        }
        void TxtSearch_TextChanged(object sender, EventArgs e)
        {
            _first = true;
        }
        void TxtSearch_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter runs the same path as a button click.
            if (e.KeyChar == '\r') //equal to ENTER
            {
                //Search and swallow the enter key
                BtnSearch_Click(this, e);
                e.Handled = true;
            }
        }
        void BtnSearch_Click(object sender, EventArgs e)
        {
            try
            {
                if (string.IsNullOrEmpty(txtSearch.Text)) return;
                // SkipGroup is true when Ctrl is held at the moment of the search.
                var a = new FindEventArgs { SkipGroup = new Keyboard().CtrlKeyDown };
                if (_first)
                {
                    a.Query = txtSearch.Text;
                    a.WholeWord = _wholeWord;
                    a.CaseSensitive = _caseSensitive;
                    FindFirst?.Invoke(this, a);
                    // ResultsFound stays 0 when no handler is attached or none sets it. In that
                    // case the warning is shown and _first stays true, so the next click tries
                    // FindFirst again.
                    if (a.ResultsFound == 0)
                    {
                        MsgBox.Create().Show(LocalLRS.GetStr("FindDocNotFound", "#No matching document found.") + "\r\n\r\n" + "'" + txtSearch.Text + "'", MessageBoxIcon.Warning, txtSearch.Text);
                        return;
                    }
                    _first = false;
                }
                else
                {
                    FindNext?.Invoke(this, a);
                }
            }
            catch (Exception)
            {
            }
        }
        void BtnCaseSensitive_Click(object sender, EventArgs e)
        {
            _first = true;
            // Setting _first forces the next search to rerun FindFirst with the new option.
            _caseSensitive = !_caseSensitive;
            SetButtons();
        }
        void BtnWholeWord_Click(object sender, EventArgs e)
        {
            _first = true;
            _wholeWord = !_wholeWord;
            SetButtons();
        }
        /// <summary>
        /// The query is placed into the pattern as is, so callers must escape it first. With whole
        /// set, the query must be bounded by the string edges or whitespace: "bolt" matches "hex
        /// bolt M8" but not "bolts". Without it, any substring matches. Setting cases drops
        /// IgnoreCase.
        /// </summary>
        public static Regex GetRegEx(string query, bool whole, bool cases)
        {
            var o = RegexOptions.IgnoreCase;
            if (cases) o = RegexOptions.None;
            return whole ? new Regex($@"(^|.*\s){query}($|\s.*)", o) : new Regex($@".*{query}.*", o);
        }
        public static Dictionary<DBDocument, long> FindDocumentsInDB(string query, bool wholeWord, bool caseSens)
        {
            //Query
            var a = new MultiDocArray(true);
            a.Filter = new DBFilter();
            var clause = new DocDNFTerm();
            // The database narrows the candidates by a wildcard contains test. The regex below
            // then applies the whole-word and case options to PartName.
            clause.AddDocClause(DOCATTRIB.partfile, Comparation.C_CONTAINS, "*" + query + "*");
            a.Filter.DocFilter.Add(clause);
            a.Filter.Order = Convert.ToInt32(DOCATTRIB.partfile);
            a.Filter.UpdateFilterContent();
            //Regex
            var r = GetRegEx(Regex.Escape(query ?? string.Empty), wholeWord, caseSens);
            if (GetCatBranch == null)
            {
                var list = new Dictionary<long, DBDocument>();
                foreach (System.Collections.DictionaryEntry pair in a)
                {
                    var doc = (DBDocument)pair.Value;
                    if (r.IsMatch(doc.PartName))
                        list.Add(Convert.ToInt64(doc.ID_Cat) * CAT_VER_SHIFT + Convert.ToInt64(doc.iVariant) * 1000000 + Convert.ToInt64(doc.ID), doc);
                }

                // Documents are added to the result in ascending key order.
                var temp = list.OrderBy(pair => pair.Key).Select(pair => pair.Value).ToList();
                var result = new Dictionary<DBDocument, long>();
                foreach (var doc in temp)
                    result.Add(doc, Convert.ToInt64(doc.ID_Cat) * CAT_VER_SHIFT + Convert.ToInt64(doc.Version.ToInteger()));
                return result;
            }
            else
            {
                var list = new Dictionary<string, DBDocument>();
                foreach (System.Collections.DictionaryEntry pair in a)
                {
                    var doc = (DBDocument)pair.Value;
                    if (r.IsMatch(doc.PartName))
                    {
                        var branch = GetCatBranch.Invoke(doc.ID_Cat);
                        // The key is compared as text, so the variant and ID parts sort character
                        // by character: variant "10" sorts before "9".
                        list.Add(branch + "#" + doc.iVariant.ToString() + "#" + doc.ID.ToString(), doc);
                    }
                }

                var temp = list.OrderBy(pair => pair.Key).Select(pair => pair.Value).ToList();
                var result = new Dictionary<DBDocument, long>();
                foreach (var doc in temp)
                    result.Add(doc, Convert.ToInt64(doc.ID_Cat) * CAT_VER_SHIFT + Convert.ToInt64(doc.Version.ToInteger()));
                return result;
            }
        }
        /// <summary>
        /// Brings the checked state, image and tooltip of both toggle buttons in line with the
        /// flags. It is called from the constructor and after each toggle.
        /// </summary>
        void SetButtons()
        {
            if (_caseSensitive)
            {
                btnCaseSensitive.Checked = true;
                btnCaseSensitive.Image = Resources._16_CaseSensitive.ToBitmap();
                btnCaseSensitive.Tooltip = LocalLRS.GetStr("FindCaseSensitive", "#Case-sensitive search. Click to change to case-insensitive.");
            }
            else
            {
                btnCaseSensitive.Checked = false;
                btnCaseSensitive.Image = Resources._16_CaseInsensitive.ToBitmap();
                btnCaseSensitive.Tooltip = LocalLRS.GetStr("FindCaseInsensitive", "#Case-insensitive search. Click to change to case-sensitive.");
            }
            if (_wholeWord)
            {
                btnWholeWord.Checked = true;
                btnWholeWord.Image = Resources._16_MatchWholeWord.ToBitmap();
                btnWholeWord.Tooltip = LocalLRS.GetStr("FindMatchWholeWorkOnly", "#Match whole word only. Click to match any substring.");
            }
            else
            {
                btnWholeWord.Checked = false;
                btnWholeWord.Image = Resources._16_MatchNoWholeWord.ToBitmap();
                btnWholeWord.Tooltip = LocalLRS.GetStr("FindMatchAnySubstring", "#Match any substring. Click to match whole word only.");
            }
        }
    }
}
