/*
 * A composite control that pairs a path text box with a browse button, which opens an open-file,
 * save-file or folder dialog depending on DialogType. A chosen path is written back through
 * ThePath, which raises InnerTextChanged and PropertyChanged only when the text really changes.
 * Typing in the box reaches listeners through tbPath_TextChanged instead, which forwards
 * InnerTextChanged only, with the text box as sender. Three SizeChanged handlers run the same
 * layout, so resizing the control or either child keeps the button square and at the right edge.
 * Tooltip text set on the control is passed to both children.
 */
using System.IO;
using System.Windows.Forms;
using System;
using System.ComponentModel;
using System.Drawing;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{
    [ToolboxItem(true), Description("Text box with browse button intended for filesystem path input")]
    public partial class FileSystemBrowseC : ControlC, IWithToolTip, INotifyPropertyChanged
    {

        #region dialog types
        /// <summary>
        /// Selects which dialog btnBrowse_Click builds and how its result is checked.
        /// </summary>
        public enum Dialog_Type
        {
            Save, Open, Folder
        }
        #endregion

        /// <summary>
        /// Backing field for ToolTipC, starting as null; the setter stores null as "".
        /// </summary>
        private string _tooltip;

        #region constructor
        public FileSystemBrowseC()
        {
            InitializeComponent();

            DialogType = Dialog_Type.Open;
            ReadOnly = false;

            // Because _tooltip starts as null, this assignment counts as a change: both children
            // get an empty tooltip and ToolTipCChanged fires once during construction.
            ToolTipC = string.Empty;
        }
        #endregion

        #region events

        public event EventHandler InnerTextChanged;

        public event PropertyChangedEventHandler PropertyChanged;

        [Description("Tool tip text has been changed")]
        public event EventHandler ToolTipCChanged;
        protected virtual void OnToolTipCChanged(EventArgs e)
        {
            if (ToolTipCChanged != null) ToolTipCChanged(this, e);
        }
        #endregion

        #region Non-Visual Properties

        [Category("Behavior"), DefaultValue("Open"),
        Description("Open ... file for reading, Save ... filename for creation/overwrite, Folder ... Directory entry")]
        public Dialog_Type DialogType { get; set; }

        [Category("Behavior"), DefaultValue(false)]
        [Description("Do not allow user to change text")]
        public bool ReadOnly
        {
            get { return tbPath.ReadOnly; }
            // Setting ReadOnly also disables the browse button, so a dialog cannot change a path
            // the user may not edit.
            set
            {
                tbPath.ReadOnly = value;
                btnBrowse.Enabled = !value;
            }
        }

        [Category("Behavior"), DefaultValue("")]
        [Description("File filter string")]
        public string Filter { get; set; }

        [Category("Appearance"), DefaultValue("")]
        [Description("Tooltip text to show")]
        public string ToolTipC
        {
            get { return _tooltip; }
            set
            {
                // The change is decided before null is mapped to "". If the stored value is "" and
                // null is assigned, that counts as a change: the children receive null, the field
                // stays "", and the event fires.
                var b = _tooltip != value;
                _tooltip = value;
                if (_tooltip == null) _tooltip = "";
                if (b)
                {
                    btnBrowse.ToolTipC = value;
                    tbPath.ToolTipC = value;
                    OnToolTipCChanged(EventArgs.Empty);
                }
            }
        }

        #endregion

        #region visual properties

        [Description("Selected path")]
        public string ThePath
        {
            get { return tbPath.Text; }
            set
            {
                // Equal text raises neither event, so binding through PropertyChanged does not
                // loop.
                if (tbPath.Text != value)
                {
                    tbPath.Text = value;
                    if (InnerTextChanged != null)
                        InnerTextChanged(this, new EventArgs());
                    if (PropertyChanged != null)
                        PropertyChanged(this, new PropertyChangedEventArgs("ThePath"));
                }
            }
        }

        #endregion

        #region events

        public void btnBrowse_Click(object sender, EventArgs e)
        {
            string Pth;
            // Pth is the folder of a rooted path, so "C:\data\a.txt" gives "C:\data". A relative
            // path gives "", which fails the Directory.Exists checks below and leaves the dialog's
            // own start folder.
            if (Path.IsPathRooted(tbPath.Text))
                Pth = Path.GetDirectoryName(tbPath.Text);
            else
                Pth = "";
            switch (DialogType)
            {
                case Dialog_Type.Open:
                    OpenFileDialog of = new OpenFileDialog();
                    of.Filter = Filter;
                    if (tbPath.Text != "")
                    {
                        // Only the file name is prefilled; the folder is passed separately and
                        // only if it exists.
                        of.FileName = Path.GetFileName(tbPath.Text);
                        if (System.IO.Directory.Exists(Pth))
                            of.InitialDirectory = Pth;
                    }
                    else
                        of.FileName = "";
                    // An open dialog demands an existing file, while the save dialog below only
                    // requires an existing folder, so new names are accepted.
                    of.CheckFileExists = true;

                    // A cancelled dialog leaves the path unchanged; OK goes through ThePath so
                    // change events fire.
                    if (of.ShowDialog() == DialogResult.OK)
                        ThePath = of.FileName;
                    break;

                case Dialog_Type.Save:
                    SaveFileDialog sf = new SaveFileDialog();
                    sf.Filter = Filter;
                    if (tbPath.Text != "")
                    {
                        sf.FileName = Path.GetFileName(tbPath.Text);
                        if (System.IO.Directory.Exists(Pth))
                            sf.InitialDirectory = Pth;
                    }
                    else
                        sf.FileName = "";
                    sf.CheckPathExists = true;

                    if (sf.ShowDialog() == DialogResult.OK)
                        ThePath = sf.FileName;
                    break;

                case Dialog_Type.Folder:
                    FolderBrowserDialog fb = new FolderBrowserDialog();
                    // In folder mode the whole text is taken as the directory, not its parent.
                    if (System.IO.Directory.Exists(tbPath.Text))
                        fb.SelectedPath = tbPath.Text;

                    if (fb.ShowDialog() == DialogResult.OK)
                        ThePath = fb.SelectedPath;
                    break;
            }
        }

        private void tbPath_TextChanged(object sender, EventArgs e)
        {
            if (InnerTextChanged != null)
                InnerTextChanged(sender, e);
        }

        private void btnBrowse_SizeChanged(object sender, EventArgs e)
        {
            // The height grows to fit the text box, and the button becomes a square whose side
            // equals the text box height, placed at the right edge. For Width 120 and a text box
            // height of 21, the button is 21×21 at x 99 and the text box is 99 wide.
            if (tbPath.Height > Height) Height = tbPath.Height;
            btnBrowse.Size = new Size(tbPath.Height, tbPath.Height);
            btnBrowse.Location = new Point(Width - btnBrowse.Width, 0);
            tbPath.Width = Width - btnBrowse.Width;
        }

        private void tbPath_SizeChanged(object sender, EventArgs e)
        {
            // The same layout as btnBrowse_SizeChanged, run when the text box height changes.
            if (tbPath.Height > Height) Height = tbPath.Height;
            btnBrowse.Size = new Size(tbPath.Height, tbPath.Height);
            btnBrowse.Location = new Point(Width - btnBrowse.Width, 0);
            tbPath.Width = Width - btnBrowse.Width;
        }

        private void TextBoxFS_SizeChanged(object sender, EventArgs e)
        {
            // The same layout again, run when the control itself is resized.
            if (tbPath.Height > Height) Height = tbPath.Height;
            btnBrowse.Size = new Size(tbPath.Height, tbPath.Height);
            btnBrowse.Location = new Point(Width - btnBrowse.Width, 0);
            tbPath.Width = Width - btnBrowse.Width;
        }
        #endregion

    }
}
