// Stand-in for vistaBStyleFolderBrw.FolderSelectDialog: a folder picker shown through the WinForms folder dialog.
using System;
using System.Windows.Forms;

namespace vistaBStyleFolderBrw
{
    public class FolderSelectDialog
    {
        public string InitialDirectory { get; set; }
        public string Title { get; set; }
        public string FileName { get; private set; } = "";

        /// <summary>Shows the dialog over the owner window; true when a folder was chosen (then in FileName).</summary>
        public bool Show(IntPtr hWndOwner)
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog { SelectedPath = InitialDirectory, Description = Title })
            {
                if (dialog.ShowDialog(Control.FromHandle(hWndOwner)) != DialogResult.OK)
                    return false;
                FileName = dialog.SelectedPath;
                return true;
            }
        }
    }
}
