/*
 * Wraps FileServer.Browse in an open-file dialog object whose settings are plain properties.
 * Callers set Filter, Title, InitialDirectory, DefaultExt, FileName and the owner object ctrl,
 * then call ShowDialog. ShowDialog works out an owner Form from ctrl and fills an empty FileName
 * from InitialDirectory. It then calls Browse in OPEN style and writes the chosen path back to
 * FileName.
 */
using AlleVia.SMAP.Base;
using Microsoft.VisualBasic;
using System;
using System.Windows.Forms;

namespace AlleVia.SMAP.Controls
{
    public class SmapOpenFileDialog
    {
        /// <summary>
        /// Null until set. This getter maps null to an empty string, as do FileName,
        /// InitialDirectory, Title and DefaultExt, so ShowDialog passes Browse non-null strings.
        /// </summary>
        private string _Filter;
        public string Filter
        {
            get
            {
                if (_Filter is null)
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
                if (_FileName is null)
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
                if (_InitialDirectory is null)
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
                if (_Title is null)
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
        /// Source of the owner window: either an object with a ParentForm member or a Form itself.
        /// ShowDialog casts it to Form when ParentForm is missing or null.
        /// </summary>
        private object _ctrl;
        public object ctrl
        {
            get
            {
                return _ctrl;
            }

            set
            {
                _ctrl = value;
            }
        }

        private string _DefaultExt;
        public string DefaultExt
        {
            get
            {
                if (_DefaultExt is null)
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
            Form fm = default;
            try
            {
                // The dynamic call accepts any object with a ParentForm member. If ctrl lacks one
                // or is null, the binder throws and the catch casts ctrl itself, so a non-Form
                // without ParentForm makes ShowDialog throw.
                fm = ((dynamic)ctrl).ParentForm;
                if (fm is null)
                {
                    fm = (Form)ctrl;
                }
            }

            catch (Exception ex)
            {
                fm = (Form)ctrl;
            }

            // The single & evaluates both sides. FileName is filled in only when it is empty and a
            // start directory is set.
            if (string.IsNullOrEmpty(FileName) & !string.IsNullOrEmpty(InitialDirectory))
            {
                // Combines InitialDirectory with a single space as the file part and trims the
                // result, so Browse gets a starting location.
                FileName = Strings.Trim(FileServer.BuildPath(InitialDirectory, " "));
            }

            try
            {
                string p = FileName;
                // p is passed by ref so Browse can return the selected path. FileName changes only
                // when Browse returns true.
                if (FileServer.Browse(fm, ref p, Title, FileServer.BROWSE_STYLE.OPEN, Filter, "", true, DefaultExt, true))
                {
                    FileName = p;
                    return DialogResult.OK;
                }
                else
                {
                    return DialogResult.Cancel;
                }
            }

            catch (Exception ex)
            {
            }

            // Reached only when Browse throws, so None tells callers the call failed rather than
            // being accepted or cancelled.
            return DialogResult.None;
        }
    }
}
