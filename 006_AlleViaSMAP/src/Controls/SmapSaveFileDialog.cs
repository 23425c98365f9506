/*
 * Save-file counterpart that copies its settings into a new FileServer.BrowseDialog and shows it
 * in SAVE style. Callers set the string properties, the three prompt flags and ctrl, then call
 * ShowDialog. The owner Form is found from ctrl by trying ParentForm first and casting ctrl
 * directly second. Once the dialog closes, FileName holds whatever the BrowseDialog reports, and
 * its result is returned. If setting up or showing the dialog throws, Cancel is returned instead.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Controls
{
    public class SmapSaveFileDialog
    {
        /// <summary>
        /// The three flags start true, matching their DefaultValue attributes, so a designer treats
        /// true as unchanged. ShowDialog passes them to the BrowseDialog as they are.
        /// </summary>
        private bool _CheckFileExists = true;
        [DefaultValue(true), Category("SMAP")]
        public bool CheckFileExists
        {
            get
            {
                return _CheckFileExists;
            }

            set
            {
                _CheckFileExists = value;
            }
        }

        private bool _CreatePrompt = true;
        [DefaultValue(true), Category("SMAP")]
        public bool CreatePrompt
        {
            get
            {
                return _CreatePrompt;
            }

            set
            {
                _CreatePrompt = value;
            }
        }

        private bool _OverwritePrompt = true;
        [DefaultValue(true), Category("SMAP")]
        public bool OverwritePrompt
        {
            get
            {
                return _OverwritePrompt;
            }

            set
            {
                _OverwritePrompt = value;
            }
        }

        private string _Filter;
        public string Filter
        {
            get
            {
                // Null maps to an empty string, here and in the other string getters, so these
                // properties never hand the BrowseDialog a null.
                if (_Filter == null)
                {
                    return "";
                }

                return _Filter;
            }

            set
            {
                _Filter = value;
            }
        }

        private string _FileName;
        public string FileName
        {
            get
            {
                if (_FileName == null)
                {
                    return "";
                }

                return _FileName;
            }

            set
            {
                _FileName = value;
            }
        }

        private string _InitialDirectory;
        public string InitialDirectory
        {
            get
            {
                if (_InitialDirectory == null)
                {
                    return "";
                }

                return _InitialDirectory;
            }

            set
            {
                _InitialDirectory = value;
            }
        }

        private string _Title;
        public string Title
        {
            get
            {
                if (_Title == null)
                {
                    return "";
                }

                return _Title;
            }

            set
            {
                _Title = value;
            }
        }

        /// <summary>
        /// ctrl may stay null. The dynamic access then throws, and the cast in the catch yields a
        /// null owner.
        /// </summary>
        public object ctrl { get; set; } = null;

        private string _DefaultExt;
        public string DefaultExt
        {
            get
            {
                if (_DefaultExt == null)
                {
                    return "";
                }

                return _DefaultExt;
            }

            set
            {
                _DefaultExt = value;
            }
        }

        public DialogResult ShowDialog()
        {
            // Stays None unless the BrowseDialog call completes without throwing.
            DialogResult Result = DialogResult.None;
            Form fm = null; 
            // A fresh BrowseDialog is made on each call, so settings from an earlier call do not
            // carry over.
            FileServer.BrowseDialog sfd = new FileServer.BrowseDialog();

            try
            {
                // If ctrl has no ParentForm, the binder throws. The catch then needs ctrl to be a
                // Form; otherwise the cast exception escapes ShowDialog.
                fm = ((dynamic)ctrl).ParentForm;
                
                if (fm == null)
                {
                    fm = (Form)ctrl;
                }
            }

            catch (Exception ex)
            {
                fm = (Form)ctrl;
            }

            try
            {
                sfd.Title = Title;
                sfd.Filter = Filter;
                sfd.InitialDirectory = InitialDirectory;
                sfd.DefaultExt = DefaultExt;
                sfd.CheckFileExists = CheckFileExists;
                sfd.CreatePrompt = CreatePrompt;
                sfd.OverwritePrompt = OverwritePrompt;
                // FileName is set after the other settings. It is read back below whatever the
                // result is, so a cancelled dialog also replaces it with the BrowseDialog's value.
                sfd.FileName = FileName;
                Result = sfd.ShowDialog(FileServer.BROWSE_STYLE.SAVE, fm);
                FileName = sfd.FileName;
            }
            catch (Exception ex)
            {
                // Any exception while setting up or showing the dialog is reported as Cancel.
                // FileName keeps its earlier value if the failure came before the read-back.
                return DialogResult.Cancel;
            }

            return Result;
        }
    }
}
