/*
 * Shows a document's preview tab and adds one tab for each preview file found for the document's
 * category. Setting Document passes the document to the Preview control and, only when the
 * category id changes, loads the category and calls RebindCat. RebindCat removes every tab after
 * the first and searches for files in order: DXF files under the second preview path, named by the
 * category's DXF code; else image files under the first path, named by a language symbol plus the
 * category GUID; else by a language symbol plus the last branch segment. Each file becomes a tab
 * holding a DxfViewer or a CenterPictureBox, and HasDXF reports which kind the last rebind
 * produced.
 */
using System;
using System.Collections;
using System.Drawing;
using System.ComponentModel;
using DevComponents.DotNetBar;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Controls;

namespace AlleVia.SMAP.PartFinderLib
{
    [System.Runtime.InteropServices.ComVisible(false)]
	public class PreviewTab : AlleVia.SMAP.Controls.Visibility.TabControl
	{
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Sits on the first tab, which RebindCat never removes.
		/// </summary>
		public Preview PreviewControl;

		internal DevComponents.DotNetBar.SuperTabItem tpPreview;
		internal DevComponents.DotNetBar.SuperTabControlPanel tppPreview;
        protected AlleVia.SMAP.Document.DBDocument doc;
        /// <summary>
        /// Category id last bound; 0 means none, and the Document setter compares against it so
        /// unchanged ids skip reloading.
        /// </summary>
        protected int catID;
        /// <summary>
        /// One instance reused for every category; DB_Load_Cat loads into it.
        /// </summary>
        protected AlleVia.SMAP.Document.Category cat = new AlleVia.SMAP.Document.Category();

        /// <summary>
        /// These lengths, pattern and separator build the file search patterns and set picFuncLen,
        /// the prefix length cut from each file name for the tab caption.
        /// </summary>
        protected internal static int LANG_SYMBOL_LEN = 2;
        protected internal static int GUID_LEN = 32;
        protected internal static string LANG_SYMBOL_PATTERN = "*";
        protected internal static string PIC_SEP = "_";
        /// <summary>
        /// Find/replace pairs handed to Utils.ReplaceAll on the branch name before it is used in a
        /// file pattern.
        /// </summary>
        protected internal static string[,] PIC_REPL_FINDS = new string[,] { { "#I", "/" }, { "#o", "°" }, { "#_", ":" } };

        protected static string viewPath = Utils.GetPreviewPath();
        protected static string viewPath2 = Utils.GetPreview2Path();

        /// <summary>
        /// Set by RebindCat; chooses the viewer type and whether the panel gets a background
        /// colour.
        /// </summary>
        bool _hasDXF;

		public PreviewTab()
		{
			//This call is required by the Windows.Forms Designer.
			InitializeComponent();

            // Set after InitializeComponent so the localized text replaces the designer
            // placeholder.
            this.tpPreview.Text = LocalLRS.GetStr("strView", "#Preview");
            this.tpPreview.Tooltip = LocalLRS.GetStr("strView", "#Preview");
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.tpPreview = new DevComponents.DotNetBar.SuperTabItem();
            this.tppPreview = new DevComponents.DotNetBar.SuperTabControlPanel();
            this.PreviewControl = new AlleVia.SMAP.PartFinderLib.Preview();
            this.PreviewControl.TabStop = false;
            this.SuspendLayout();
            // 
            // tppPreview
            // 
            this.tppPreview.Controls.Add(this.PreviewControl);
            this.tppPreview.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tppPreview.Location = new System.Drawing.Point(0, 26);
            this.tppPreview.Name = "SuperTabControlPanel1";
            this.tppPreview.Size = new System.Drawing.Size(200, 74);
            this.tppPreview.TabIndex = 0;
            this.tppPreview.TabItem = this.tpPreview;
            // 
            // TabItem1
            // 
            this.tpPreview.AttachedControl = this.tppPreview;
            this.tpPreview.GlobalItem = false;
            this.tpPreview.Name = "tpPreview1";
            this.tpPreview.Text = "#Preview";
            // 
            // PreviewControl
            // 
            this.PreviewControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PreviewControl.index = 0;
            this.PreviewControl.Location = new System.Drawing.Point(0, 0);
            this.PreviewControl.MinSize = new System.Drawing.Size(25, 25);
            this.PreviewControl.Name = "pvPreview";
            this.PreviewControl.Size = new System.Drawing.Size(220, 159);
            this.PreviewControl.TabIndex = 0;
            // 
            // TabStrip
            // 
            this.TabStrip.TabStop = false;
            // 
            // MenuBox
            // 
            this.ControlBox.MenuBox.Name = "";
            // 
            // pvPreview
            // 
            this.ControlBox.Name = "";
            this.Controls.Add(this.tppPreview);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
            this.Location = new System.Drawing.Point(36, 35);
            this.Name = "pvPreview";
            this.ReorderTabsEnabled = true;
            this.SelectedTabFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.SelectedTabIndex = 0;
            this.Size = new System.Drawing.Size(200, 100);
            this.TabFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
            this.TabIndex = 0;
            this.Tabs.Add(this.tpPreview);
            this.Text = "TabControlC1";
            this.ResumeLayout(false);

		}
		#endregion

		// Stelle ein neues Document ein
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public AlleVia.SMAP.Document.DBDocument Document
		{
			get
			{
                return doc;
			}
			set
			{
                doc = value;
                PreviewControl.Document = doc;
                // A null document or an ID_Cat of 0 or less maps to 0; e.g. ID_Cat 5 with catID 0
                // loads category 5 and rebinds, and setting a document with the same ID_Cat again
                // does neither.
                int newCatID = 0;
                if (value != null && value.ID_Cat > 0)
                {
                    newCatID = value.ID_Cat;
                }
                if (newCatID != catID)
                {
                    catID = newCatID;
                    // With id 0 the category is not loaded; RebindCat then stops right after
                    // removing the extra tabs.
                    if (newCatID > 0)
                    {
                        cat.DB_Load_Cat(newCatID);
                    }
                    RebindCat();
                }
            }
		}

        protected void RebindCat()
        {
            // Saved here and restored in finally, so the caller's selection survives the rebuild.
            int selectedIndex = this.SelectedTabIndex;
            bool orgAllowPageSelection = this.AllowPageSelection;
            this.AllowPageSelection = false;
            try
            {
                // Counts down to index 1 so the Preview tab at 0 stays and removals do not shift
                // the remaining indices.
                for (int tab = this.Tabs.Count - 1; tab >= 1; tab--)
                {
                    this.Tabs.RemoveAt(tab);
                }
                if (catID <= 0) return;

                ArrayList files = new ArrayList();
                int picFuncLen=0;

                // E.g. DXF code "AB" searches "AB_*" and sets picFuncLen to 3, so the caption
                // drops "AB_".
                if (!string.IsNullOrEmpty(viewPath2) && !string.IsNullOrEmpty(cat.DXFcode) && !General.IsDBEmpty(cat.DXFcode))
                {
                    picFuncLen = cat.DXFcode.Length + PIC_SEP.Length;
                    files = new ArrayList(FileServer.GetFiles(viewPath2, cat.DXFcode + PIC_SEP + "*"));
                }
                _hasDXF = files.Count > 0;

                if (_hasDXF == false && !string.IsNullOrEmpty(viewPath))
                {
                    if (cat.GUIDVer.GUID != AlleVia.Common.Streams.Guids.EMPTY_GUID)
                    {
                        // 2 + 32 = 34 characters; the "*" pattern matches any language, so the
                        // loop below filters by symbol.
                        picFuncLen = LANG_SYMBOL_LEN + GUID_LEN;
                        string[] fi = FileServer.GetFiles(viewPath, LANG_SYMBOL_PATTERN + cat.GUIDVer.GUID + "*");
                        UInt32 i;
                        string[] sym = new string[] { LocalLRS.LangToSymbol(LocalLRS.Lang), LocalLRS.LangToSymbol(Settings.DefaultLanguage) };
                        // Tries the current language symbol first, then the default language's,
                        // stopping at the first one that yields files.
                        for (i = 0; i <= (UInt32)sym.GetUpperBound(0); i++)
                        {
                            foreach (string s in fi)
                            {
                                if (FileServer.GetFileNameWithoutExtension(s).Substring(0, picFuncLen) == sym[i] + cat.GUIDVer.GUID)
                                {
                                    files.Add(s);
                                }
                            }
                            if (files.Count > 0) break;
                        }
                    }
                    if (files.Count == 0)
                    {
                        // Fallback when no GUID file matched: language symbol, separator, last
                        // branch segment after replacements, separator; its full length becomes
                        // picFuncLen.
                        string searchFor = LocalLRS.LangToSymbol(LocalLRS.Lang) + PIC_SEP + Utils.ReplaceAll(General.GetLastCat(cat.Branch), PIC_REPL_FINDS) + PIC_SEP;
                        picFuncLen = searchFor.Length;
                        files = new ArrayList(FileServer.GetFiles(viewPath, searchFor + "*"));
                    }
                }

                // Sorting by path fixes the tab order.
                files.Sort();
                for (int i = 0; i <= files.Count - 1; i++)
                {
                    var fn = Convert.ToString(files[i]);
                    string fileName = FileServer.GetFileNameWithoutExtension(fn);

                    DevComponents.DotNetBar.SuperTabItem TabItem = new DevComponents.DotNetBar.SuperTabItem();
                    TabItem.Text = LocalLRS.GetStr("strView") + " " + fileName.Substring(picFuncLen);
                    DevComponents.DotNetBar.SuperTabControlPanel TabControlPanel = new DevComponents.DotNetBar.SuperTabControlPanel();
                    TabItem.AttachedControl = TabControlPanel;
                    TabControlPanel.TabItem = TabItem;

                    System.Windows.Forms.Control c = null;
                    if (_hasDXF)
                    {
                        c = new DxfViewer(fn);
                    }
                    else
                    {
                        c = new CenterPictureBox(fn);
                    }
                    c.Dock = System.Windows.Forms.DockStyle.Fill;

                    TabControlPanel.Controls.Add(c);
                    TabControlPanel.Dock = System.Windows.Forms.DockStyle.Fill;
                    // The panel must be among the control's children as well as attached to its
                    // tab item.
                    this.Controls.Add(TabControlPanel);
                    if (_hasDXF == false)
                    {
                        TabControlPanel.BackColor = System.Drawing.Color.FromArgb(255, 255, 238);
                    }
                    this.Tabs.Add(TabItem);
                }
            }
            catch (System.Exception)
            {
            }
            finally
            {
                this.AllowPageSelection = orgAllowPageSelection;
                // Clamps the restored index; e.g. tab 3 was selected and only 2 tabs remain, so
                // index 1 is selected.
                this.SelectedTabIndex = Math.Min(selectedIndex, this.Tabs.Count-1);
            }
        }

        /// <summary>
        /// Reflects only the most recent RebindCat.
        /// </summary>
        public bool HasDXF
        {
            get { return _hasDXF; }
        }
    }
}
