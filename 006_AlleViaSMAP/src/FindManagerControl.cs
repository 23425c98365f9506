/*
 * A search bar that raises FindFirst for a new query and FindNext on later searches, plus static
 * helpers that find database documents by part name. A click or Enter in the text box sends the
 * query, whole-word and case flags in a FindEventArgs. The shared first flag is set again whenever
 * the text or either option changes, so the next search starts over. FindDocumentsInDB narrows
 * candidates with a database LIKE filter, checks each name against the regex from GetRegEx, sorts
 * the matches, and maps each to a category-and-version number.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic.CompilerServices;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

namespace AlleVia.SMAP
{
	namespace Controls
	{
		public partial class FindManagerControl : AlleVia.Common.UserInterfaces.Controls.ControlC
		{
			/// <summary>
			/// Multiplier that puts the category ID in the high digits of a long key, e.g. ID_Cat
			/// 3, variant 2, ID 45 gives 30000000000 + 2000000 + 45 = 30002000045.
			/// </summary>
			public const long CAT_VER_SHIFT = 10000000000L;
			/// <summary>
			/// When set, FindDocumentsInDB sorts matches by the text this returns for each category
			/// instead of by the numeric key.
			/// </summary>
			public static GetCatBranchDelegate GetCatBranch;

			public delegate string GetCatBranchDelegate(int id_cat);

			private bool bCaseSensitive;
			private bool bWholeWord;
			public delegate void FindFirstEventHandler(object sender, FindEventArgs e);

			public event FindFirstEventHandler FindFirst;
			public delegate void FindNextEventHandler(object sender, FindEventArgs e);

			public event FindNextEventHandler FindNext;
			private void btnFind_Click(object sender, EventArgs e)
			{
				try
				{
					if (string.IsNullOrEmpty(this.txtFind.Text))
					{
						return;
					}

					var fea = new FindEventArgs();
					// Holding Ctrl during the search sets skipGroup for the handlers.
					fea.skipGroup = new Microsoft.VisualBasic.Devices.Keyboard().CtrlKeyDown;
					if (first)
					{
						fea.query = this.txtFind.Text;
						fea.wholeWord = bWholeWord;
						fea.caseSens = bCaseSensitive;
						FindFirst?.Invoke(this, fea);
						// Handlers report matches through resultsFound; if it stays 0, a not-found
						// message is shown and first stays true, so the next search is again a
						// FindFirst.
						if (fea.resultsFound == 0)
						{
							AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(AlleVia.SMAP.Base.LocalLRS.GetStr("FindDocNotFound", "#No matching document found.") + "\r\n\r\n" + "'" + this.txtFind.Text + "'", MessageBoxIcon.Exclamation, this.txtFind.Text);
						}
						else
						{
							first = false;
						}
					}
					else
					{
						FindNext?.Invoke(this, fea);
					}
				}
				catch (Exception)
				{
				}
			}
			private bool first = true;
			private void txtFind_TextChanged(object sender, EventArgs e)
			{
				// Editing the query forces the next search to raise FindFirst.
				first = true;
			}

			public FindManagerControl() : base()
			{
				this.Load += new EventHandler(FindManagerControl_Load);

				//This call is required by the Windows.Forms Designer.
				InitializeComponent();
				this.btnFind.Click += new EventHandler(this.btnFind_Click);
				this.txtFind.TextChanged += new EventHandler(this.txtFind_TextChanged);
				this.txtFind.KeyPress += new KeyPressEventHandler(this.txtFind_KeyPress);
				this.chkCaseSensitive.Click += new EventHandler(this.chkCaseSensitive_Click);
				this.chkWholeWord.Click += new EventHandler(this.chkWholeWord_Click);
				// Each time the control is shown, the three buttons take the text box height.
				this.VisibleChanged += (s, e) =>
				{
					if (this.Visible)
					{
						this.btnFind.Height = (int)(this.txtFind.Height);
						this.chkCaseSensitive.Height = (int)(this.txtFind.Height);
						this.chkWholeWord.Height = (int)(this.txtFind.Height);
					}
				};
			}
			private void txtFind_KeyPress(object sender, KeyPressEventArgs e)
			{
				// Char 13 is Enter; marking it handled keeps the text box from processing the key
				// further.
				if (e.KeyChar == (char)13)
				{
					this.btnFind_Click(this, e);
					e.Handled = true;
				}
			}

			public class FindEventArgs : System.EventArgs
			{
				public string query;
				public bool wholeWord;
				public bool caseSens;
				public int resultsFound;
				public bool skipGroup;
			}

			public static System.Text.RegularExpressions.Regex GetRegEx(string query, bool whole, bool cases)
			{
				// Case-insensitive unless cases is true.
				var opt = RegexOptions.IgnoreCase;
				if (cases)
				{
					opt = RegexOptions.None;
				}

				// Example: whole-word query "pump" matches "main pump" and "pump 2" but not
				// "pumpA".
				if (whole)
				{
					// The query is inserted as literal text. The match must start the name or
					// follow whitespace, and must end it or precede whitespace.
					return new Regex("(^|.*\\s)" + Regex.Escape(query) + "($|\\s.*)", opt);
				}
				else
				{
					// The .* on each side lets the escaped query match anywhere in the name.
					return new Regex(".*" + Regex.Escape(query) + ".*", opt);
				}
			}

			public static Dictionary<Document.DBDocument, long> FindDocumentsInDB(string query, bool wholeWord, bool caseSens)
			{
				var docAr = new AlleVia.SMAP.Document.MultiDocArray(true)
				{
					Filter = new AlleVia.SMAP.Base.DBFilter()
				};
				var d = new Base.DocDNFTerm();
				// Wildcard LIKE on the part name narrows the set in the database; the regex below
				// then applies the whole-word and case rules.
				d.AddDocClause(Base.DOCATTRIB.partfile, Base.Comparation.C_LIKE, "*" + query + "*");
				docAr.Filter.DocFilter.Add(d);
				docAr.Filter.Order = Convert.ToInt32(Base.DOCATTRIB.ID_CAT);
				docAr.Filter.UpdateFilterContent();
				var rx = GetRegEx(query, wholeWord, caseSens);
				List<Document.DBDocument> docs = null;
				if (GetCatBranch is null)
				{
					var dict = new Dictionary<long, Document.DBDocument>();
					foreach (System.Collections.DictionaryEntry pair in docAr)
					{
						var doc = (Document.DBDocument)pair.Value;
						if (rx.IsMatch(doc.PartName))
						{
							// Sorting by this key orders by category, then variant, then ID; Add
							// throws if two documents give the same key.
							dict.Add(Convert.ToInt64(doc.ID_Cat) * CAT_VER_SHIFT + Convert.ToInt64(doc.iVariant) * 1000000L + Convert.ToInt64(doc.ID), doc);
						}
					}

					docs = (from pair in dict
							orderby pair.Key
							select pair.Value).ToList();
				}
				else
				{
					var dict = new Dictionary<string, Document.DBDocument>();
					foreach (System.Collections.DictionaryEntry pair in docAr)
					{
						var doc = (Document.DBDocument)pair.Value;
						if (rx.IsMatch(doc.PartName))
						{
							var path = GetCatBranch(doc.ID_Cat);
							// The key is compared as text, so variant "10" sorts before "2".
							dict.Add(path + "#" + doc.iVariant.ToString() + "#" + doc.ID.ToString(), doc);
						}
					}

					docs = (from pair in dict
							orderby pair.Key
							select pair.Value).ToList();
				}

				var resultDict = new Dictionary<Document.DBDocument, long>();
				foreach (var doc in docs)
				{
					// The value holds the category in the high digits and the version number in
					// the low ones.
					resultDict.Add(doc, Convert.ToInt64(doc.ID_Cat) * CAT_VER_SHIFT + Convert.ToInt64(doc.Version.ToInteger()));
				}

				return resultDict;
			}

			private void FindManagerControl_Load(object sender, EventArgs e)
			{
				this.ttpFind.SetToolTip(this.btnFind, Common.Singleton<Common.LRS>.Instance["AlleVia.SMAP.Controls", "btnFindNextTooltip", "#Find next occurence"]);
				this.setButtons();
			}

			private void setButtons()
			{
				// Image indices follow the list's key names: 0/1 case-insensitive/sensitive, 2/3
				// any substring/whole word.
				this.chkCaseSensitive.Image = this.imActions.Images[Convert.ToInt32(bCaseSensitive ? 1 : 0)];
				this.chkWholeWord.Image = this.imActions.Images[Convert.ToInt32(bWholeWord ? 3 : 2)];
				int imCaseSens = 1;
				int imWholeWord = 3;
				if (bCaseSensitive)
				{
					this.chkCaseSensitive.Tooltip = Base.LocalLRS.GetStr("FindCaseSensitive", "#Case-sensitive search. Click to change to case-insensitive.");
					imCaseSens = 1;
				}
				else
				{
					this.chkCaseSensitive.Tooltip = Base.LocalLRS.GetStr("FindCaseInsensitive", "#Case-insensitive search. Click to change to case-sensitive.");
					imCaseSens = 0;
				}

				if (bWholeWord)
				{
					this.chkWholeWord.Tooltip = Base.LocalLRS.GetStr("FindMatchWholeWorkOnly", "#Match whole word only. Click to match any substring.");
					imWholeWord = 3;
				}
				else
				{
					this.chkWholeWord.Tooltip = Base.LocalLRS.GetStr("FindMatchAnySubstring", "#Match any substring. Click to match whole word only.");
					imWholeWord = 2;
				}

				this.chkCaseSensitive.Image = this.imActions.Images[imCaseSens];
				this.chkWholeWord.Image = this.imActions.Images[imWholeWord];
			}

			private void chkCaseSensitive_Click(object sender, EventArgs e)
			{
				// Changing an option also sends the next search through FindFirst, so it runs with
				// the new settings.
				this.first = true;
				this.bCaseSensitive = !this.bCaseSensitive;
				this.setButtons();
			}

			private void chkWholeWord_Click(object sender, EventArgs e)
			{
				this.first = true;
				this.bWholeWord = !this.bWholeWord;
				this.setButtons();
			}
		}
	}
}
