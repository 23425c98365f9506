/*
 * Opens the bulk part adder dialog for new parts, for existing files or for extending existing
 * documents, and maps how it closed to a three-way BulkAddResult. Each entry method stores the
 * instance in the static bpa before building the form. The constructor writes static fields, so
 * the callback and force flags of the most recently constructed instance apply to all instances.
 * Also builds three-character variant suffixes from ExtSuffixDigits.
 */
using System;
using System.Windows.Forms;
using Win = System.Windows.Forms;

using AlleVia.Common;
using AlleVia.SMAP;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Base;


namespace AlleVia.SMAP.BulkPartAdder
{
    public class BulkPartApp
    {
        private AdderForm frm;

        /// <summary>
        /// Set by each entry method before its form opens, so it refers to whichever instance ran
        /// an entry method last.
        /// </summary>
        public static BulkPartApp bpa = null;

        public enum BulkAddResult
        {
            Cancel = 0,
            Finish = 1,
            GoBack = 2,
        }

		/// <summary>
		/// These 36 symbols are the digit values of the three-place numbers built by GetVarSuffix.
		/// </summary>
		public const string ExtSuffixDigits = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ";
		public static MessageLogMan lm = new MessageLogMan(true);
		static bool _createMulti = false;
		static bool _editMode = false;
		static bool _forceEditMode = false;
		static bool _forceSingleStream = false;

		/// <summary>
		/// A forced single stream turns multi creation off whatever was set.
		/// </summary>
		internal static bool CreateMulti {
			get { return !_forceSingleStream && _createMulti; }
			set { _createMulti = value; }
		}
		/// <summary>
		/// Forced edit mode always wins; otherwise edit mode holds only when multi creation is off.
		/// </summary>
		internal static bool EditMode {
			get { 
				if(_forceEditMode)
					return true;
                return Convert.ToBoolean(!CreateMulti && _editMode); 
            }
			set { _editMode = value; }
		}

		public delegate bool GenerateDelegate(MultiDocArray aDocs);
		internal static GenerateDelegate GenerateFunct = null;

        /// <summary>
        /// Overwrites the static callback and force flags, so a later construction changes them for
        /// every instance.
        /// </summary>
        public BulkPartApp(GenerateDelegate dlgGenerate, bool bForceEditMode = false, bool bForceSingleStream = false)
        {
			GenerateFunct = dlgGenerate;
			_forceEditMode = bForceEditMode;
			_forceSingleStream = bForceSingleStream;
        }

        public BulkAddResult AddParts(Form parent = null)
        {
            BulkAddResult result = BulkAddResult.Cancel;

            bpa = this;
            frm = new AdderForm(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "AdderFormTitleStdPartsAssistant", "#Add Standard Parts"],
                                "BulkPartAdder_Overview.htm");
            frm.Init();
            frm.ShowDialog(parent);

            // Retry becomes GoBack, and any result other than OK, Cancel or Retry stays Cancel.
            switch (frm.DialogResult)
            {
                case DialogResult.OK:
                    result = BulkAddResult.Finish;
                    break;
                case DialogResult.Cancel:
                    result = BulkAddResult.Cancel;
                    break;
                case DialogResult.Retry:
                    result = BulkAddResult.GoBack;
                    break;
                default:
                    break;
            }
            frm.Dispose();

            return result;
        }

		public BulkAddResult AddExistingParts(string[] aFiles, Form parent = null, bool forceFinishButton = true)
		{
			bpa = this;
			frm = new AdderForm(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "AdderFormTitleStdPartsAssistant", "#Add Standard Parts"],
								"BulkPartAdder_Overview.htm");
			frm.InitAddExisting(aFiles);
			// When forceFinishButton is true, the form's DisableCancelOnFinish is set before it is
			// shown.
			frm.DisableCancelOnFinish = forceFinishButton;
			frm.ShowDialog(parent);

			BulkAddResult result = BulkAddResult.Cancel;
			switch (frm.DialogResult)
			{
				case DialogResult.OK:
					result = BulkAddResult.Finish;
					break;
				case DialogResult.Cancel:
					result = BulkAddResult.Cancel;
					break;
				case DialogResult.Retry:
					result = BulkAddResult.GoBack;
					break;
				default:
					break;
			}
			frm.Dispose();

			return result;
		}

		public BulkAddResult ExtendParts(Form parent, int id_cat, int[] id_docs)
		{
			BulkAddResult result = BulkAddResult.Cancel;

			bpa = this;
			frm = new AdderForm(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "AdderFormTitleExtendExisting", "#Add Standard Parts"],
								"Creating_by_Extending_Characteristics_and_Properties.htm");
			// InitFrom runs only with a parent and always before InitExt.
			if(parent!=null)
				frm.InitFrom(parent);
			frm.InitExt(id_cat, id_docs);
			frm.ShowDialog(parent);

			switch (frm.DialogResult)
			{
				case DialogResult.OK:
					result = BulkAddResult.Finish;
					break;
				case DialogResult.Cancel:
					result = BulkAddResult.Cancel;
					break;
				case DialogResult.Retry:
					result = BulkAddResult.GoBack;
					break;
				default:
					break;
			}
			frm.Dispose();

			return result;
		}

		/// <summary>
		/// Writes var as three base-36 places, most significant first: 1300 gives p3=1300/1296=1,
		/// p2=4/36=0, p1=4, so "104". Negative input gives "". Valid input runs from 0 to
		/// ExtMaxVariants-1.
		/// </summary>
		public static string GetVarSuffix(int var)
		{
			if (var < 0) return "";
			int n = ExtSuffixDigits.Length;
			int p3 = var / (n * n);
			int p2 = (var % (n * n)) / n;
			int p1 = (var % (n * n)) % n;
			return ExtSuffixDigits[p3].ToString() + ExtSuffixDigits[p2].ToString() + ExtSuffixDigits[p1].ToString();
		}

		/// <summary>
		/// 36*36*36 = 46656 distinct suffixes.
		/// </summary>
		public static int ExtMaxVariants
		{
			get { int n = ExtSuffixDigits.Length;  return n * n * n; }
		}
		/// <summary>
		/// Reads frm, which an entry method must have created first.
		/// </summary>
		public string[] FilesToAdd { get { return frm.FilesToLoad; } }
	}
}
