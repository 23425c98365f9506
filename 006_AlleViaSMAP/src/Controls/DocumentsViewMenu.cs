/*
 * Builds a context menu of ten top-level items, one of which (miExport) holds an HTML and a Text
 * sub-item. The items are public fields, so the owning view can attach Click handlers and switch
 * Visible or Enabled at runtime. The constructor only creates the items, sets their captions and
 * positions, and adds them in one call. Of the top-level entries, only miVeiwSetting, miQuickView
 * and miExport start visible, so a newly built menu shows just those three until the owner reveals
 * the others.
 */
using System.Windows.Forms;

namespace AlleVia.SMAP.Controls {
    public class DocumentsViewMenu : System.Windows.Forms.ContextMenu {
        /// <summary>
        /// Public and assigned only inside InitializeComponent, so a handler attached from outside
        /// must wait until the constructor has run.
        /// </summary>
        public System.Windows.Forms.MenuItem miAddBookmark;
        public System.Windows.Forms.MenuItem miRemoveBookmark;
        public System.Windows.Forms.MenuItem miSep0;
        public System.Windows.Forms.MenuItem miVeiwSetting;
        public System.Windows.Forms.MenuItem miQuickView;
        public System.Windows.Forms.MenuItem miExport;
        public System.Windows.Forms.MenuItem miExportHTML;
        public System.Windows.Forms.MenuItem miExportText;
        public System.Windows.Forms.MenuItem miLinks;
        public System.Windows.Forms.MenuItem miSep1;
        public System.Windows.Forms.MenuItem miExpandAll;
        public System.Windows.Forms.MenuItem miCollapseAll;

        public DocumentsViewMenu () {
            InitializeComponent();
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent () {
            miAddBookmark = new System.Windows.Forms.MenuItem();
            miRemoveBookmark = new System.Windows.Forms.MenuItem();
            miSep0 = new System.Windows.Forms.MenuItem();
            miVeiwSetting = new System.Windows.Forms.MenuItem();
            miQuickView = new System.Windows.Forms.MenuItem();
            miLinks = new System.Windows.Forms.MenuItem();
            miExport = new System.Windows.Forms.MenuItem();
            miExportHTML = new System.Windows.Forms.MenuItem();
            miExportText = new System.Windows.Forms.MenuItem();
            miSep1 = new System.Windows.Forms.MenuItem();
            miExpandAll = new System.Windows.Forms.MenuItem();
            miCollapseAll = new System.Windows.Forms.MenuItem();
            // miAddBookmark
            miAddBookmark.Enabled = false;
            // Top-level Index values 0 to 9 follow the same order as the array passed to
            // MenuItems.AddRange, so reordering one means changing both.
            miAddBookmark.Index = 0;
            // The bookmark entries start both disabled and hidden, so showing a usable one
            // requires setting Enabled and Visible.
            miAddBookmark.Text = "#Add Bookmark";
            miAddBookmark.Visible = false;
            // miRemoveBookmark
            miRemoveBookmark.Enabled = false;
            miRemoveBookmark.Index = 1;
            miRemoveBookmark.Text = "#Remove Bookmark";
            miRemoveBookmark.Visible = false;
            // miSep0
            miSep0.Index = 2;
            // A Text of "-" makes Windows Forms draw the item as a separator line instead of a
            // clickable entry.
            miSep0.Text = "-";
            miSep0.Visible = false;
            // miVeiwSetting
            miVeiwSetting.Index = 3;
            miVeiwSetting.Text = "#PropsToViewCol";
            // miQuickView
            miQuickView.Index = 4;
            miQuickView.Text = "#Quick view";
            // miLinks
            miLinks.Index = 5;
            miLinks.Text = "#Check Links";
            miLinks.Visible = false;
            // miExport
            miExport.Index = 6;
            // The sub-items are attached before their own Index and Text are set; this works
            // because every MenuItem object was already created above.
            miExport.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {miExportHTML, miExportText});
            miExport.Text = "#Export";
            // miSep1
            miSep1.Index = 7;
            miSep1.Text = "-";
            miSep1.Visible = false;
            // miExpandAll
            miExpandAll.Index = 8;
            miExpandAll.Text = "#Expand All";
            // Expand All and Collapse All start hidden like the separator above them, so that
            // group stays out of sight until the owner turns it on.
            miExpandAll.Visible = false;
            // miCollapseAll
            miCollapseAll.Index = 9;
            miCollapseAll.Text = "#Collapse All";
            miCollapseAll.Visible = false;
            // miExportHTML
            miExportHTML.Index = 0;
            miExportHTML.Text = "#HTML";
            // miExportText
            miExportText.Index = 1;
            miExportText.Text = "#Text";
            // DocumentsViewMenu
            MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                    miAddBookmark,
                    miRemoveBookmark,
                    miSep0,
                    miVeiwSetting,
                    miQuickView,
                    miLinks,
                    miExport,
                    miSep1,
                    miExpandAll,
                    miCollapseAll});
        }
    }
}
