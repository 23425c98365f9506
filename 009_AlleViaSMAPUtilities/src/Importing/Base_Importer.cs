/*
 * Collects CAD files for import and passes progress, error and link-problem notices to whoever
 * subscribes. Derived importers call the protected On methods. Most of these log through Log and
 * then raise the matching event, and several pass a ref Abort flag so a handler can stop the work.
 * File collection walks folders through FileLoader.RecurseTree and checks single files against an
 * extension filter. Results go into a StringDictionary keyed by path, whose keys are
 * case-insensitive, so a path seen twice is kept once.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using AlleVia.SMAP.Base;
using static AlleVia.SMAP.Base.Cad.CadServer;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;
using AlleVia.Common.Streams;
using Unicad = AlleVia.SMAP.Base.Unicad;

namespace AlleVia.SMAP.Utilities.Importing
{
	public abstract class Base_Importer : I_MainSubProcess
	{
		/// <summary>
		/// Static, so it is shared by all importers, and each constructor overwrites it with the
		/// localized loading text.
		/// </summary>
		protected static string xLoading;
		/// <summary>
		/// Set through the ref argument of AbortEnable handlers; loops in derived classes read it
		/// right after OnAbortEnable to decide whether to stop.
		/// </summary>
		protected bool xAbortReg;
		protected bool xUpdate;
		protected bool xIsForeingFolder;

		public delegate void MissingLinkEventHandler(I_Document d, string missFIle, ref bool Abort);
		public delegate void OrganizerReaderNeededEventHandler(UserDocument file);
		public delegate void PartEditNeededEventHandler(ref Category c, string sPAth, string msgText);
		public delegate void RelativeLinkDiffEventHandler(I_Document d, ref bool Abort);
		public delegate void ShatteredLinkEventHandler(I_Document d, ref bool Abort);
		public delegate void UserErrorEventHandler(string filename, string errtext, ref bool Abort);
		/// <summary>
		/// These localized strings are looked up once, when the class is first used; lng_strFiles
		/// is also lower-cased.
		/// </summary>
		protected static string lng_dbaReadChars = LocalLRS.GetStr("dbaReadChars");
		protected static string lng_dbaReadStruct = LocalLRS.GetStr("dbaReadStruct");
		protected static string lng_strReadFileStruct = LocalLRS.GetStr("strReadFileStruct");
		protected static string lng_strExecPartEdit = LocalLRS.GetStr("strExecPartEdit");
		protected static string lng_dbaMissingLink = LocalLRS.GetStr("dbaMissingLink");
		protected static string lng_dbaUnsupportedLink = LocalLRS.GetStr("dbaUnsupportedLink");
		protected static string lng_strIMMissingLinks = LocalLRS.GetStr("strIMMissingLinks");
		protected static string lng_strImpFile = LocalLRS.GetStr("strImpFile");
		protected static string lng_strReadingFiles = LocalLRS.GetStr("strReadingFiles");
		protected static string lng_strFiles = LocalLRS.GetStr("strFiles").ToLower();
		protected static string lng_strOK = LocalLRS.GetStr("strOK");
		protected static string lng_impLinkAdded = LocalLRS.GetStr("impLinkAdded");
		protected static string lng_impLinkNotinSTDfolder = LocalLRS.GetStr("impLinkNotinSTDfolder");
		protected static string lng_strChooseSTD = LocalLRS.GetStr("strChooseSTD");
		protected static string lng_dbaAddUCannotAddfolder = LocalLRS.GetStr("dbaAddUCannotAddfolder");
		
		public Base_Importer(bool update) {
			this.xUpdate = update;
            xLoading = LocalLRS.GetStr("strLoading");
		}

		/// <summary>
		/// With no subscriber the flag keeps its current value, so an earlier abort stays in
		/// effect.
		/// </summary>
		protected void OnAbortEnable() {
			AbortEnable?.Invoke(ref xAbortReg);
		}
		public event AbortEnableEventHandler AbortEnable;
		
		/// <summary>
		/// The error is logged even when no handler is attached.
		/// </summary>
		protected void OnErrorOccurred(string file, string message) {
			Log.LogError(file, message);
			ErrorOccurred?.Invoke(file, message);
		}
		
		public event ErrorOccurredEventHandler ErrorOccurred;

		protected void OnMainCountChange(int count) {
			MainCountChange?.Invoke(count);
		}
		
		public event MainCountChangeEventHandler MainCountChange;
		
		protected void OnMainItemChange(string descrip, int index) {
			MainItemChange?.Invoke(descrip, index);
		}
		
		public event MainItemChangeEventHandler MainItemChange;

		protected void OnSubCountChange(int count) {
			SubCountChange?.Invoke(count);
		}
		
		public event SubCountChangeEventHandler SubCountChange;

		protected void OnSubItemChange(string descrip, int index) {
			SubItemChange?.Invoke(descrip, index);
		}
		
		public event SubItemChangeEventHandler SubItemChange;

		protected void OnSubItemTextChange(string descrip) {
			SubItemTextChange?.Invoke(descrip);
		}
		
		public event SubItemTextChangeEventHandler SubItemTextChange;

		protected void OnPartEditNeeded(ref Category c, string sPAth, string msgText) {
			PartEditNeeded?.Invoke(ref c, sPAth, msgText);
		}
		
		public event PartEditNeededEventHandler PartEditNeeded;
		
		/// <summary>
		/// A non-empty text replaces the default missing-link prefix in the log; for example, text
		/// "X: " with miss "a.dwg" logs "X: a.dwg".
		/// </summary>
		protected void OnMissingLink(I_Document D, string miss, ref bool Abort, string text = "") {
			if (!string.IsNullOrEmpty(text)) {
				Log.LogWarning(D.FilePath, text + miss);
			} else {
				Log.LogWarning(D.FilePath,lng_dbaMissingLink + miss);
			}
			
			MissingLink?.Invoke(D, miss, ref Abort);
		}

		protected void OnShatteredLink(I_Document D, ref bool Abort) {
			Log.LogWarning(D.FilePath, LocalLRS.GetStr("strShatteredLinks"));
			ShatteredLink?.Invoke(D, ref Abort);
		}

		/// <summary>
		/// The handler runs before the warning is logged, the reverse of the other link
		/// notifications.
		/// </summary>
		protected void OnRelativeLinkDiff(I_Document D, ref bool Abort) {
			RelativeLinkDiff?.Invoke(D, ref Abort);
			Log.LogWarning(D.FilePath, LocalLRS.GetStr("strRelativeLinkDiffers"));
		}

		protected void onUSERErrorOccured(string filename, string text, ref bool Abort) {
			Log.LogError(filename, text);
			UserError?.Invoke(filename, text, ref Abort);
		}

		public event MissingLinkEventHandler MissingLink;
		
		public event ShatteredLinkEventHandler ShatteredLink;
		
		public event RelativeLinkDiffEventHandler RelativeLinkDiff;
		
		public event UserErrorEventHandler UserError;
		
		protected void OnOrganizerReaderNeeded(UserDocument file) {
			OrganizerReaderNeeded?.Invoke(file);
		}
		
		public event OrganizerReaderNeededEventHandler OrganizerReaderNeeded;
		
		/// <summary>
		/// Load all files and folders
		/// </summary>
		public StringDictionary LoadFiles(ICountable paths, bool WithSubfolder, string CADExtfilter, ImportMode mode) {
			StringDictionary filesandFolders = new StringDictionary();
			// Each entry of paths must be a string path; a folder is walked, and anything else is
			// treated as a single file.
			foreach (string path in (IEnumerable)paths) {
				if (FileServer.DirectoryExists(path)) {
	                LoadFiles(filesandFolders, path, WithSubfolder, CADExtfilter, mode);
                } else {
                    // The upper-cased extension is looked for as a substring of the filter, so the
                    // filter must hold upper-case extensions, and a partial match also passes.
                    if (FileServer.FileExists(path) && (CADExtfilter.Contains(FileServer.GetExtensionName(path).ToUpper())) && (!filesandFolders.ContainsKey(path))) {
						filesandFolders.Add(path, path);
					}
				}
			}
			return filesandFolders;
		}
		
		public StringDictionary LoadFiles(string path, bool WithSubfolder, string CADExtfilter, ImportMode mode) {
			StringDictionary filesandFolders = new StringDictionary();
			LoadFiles(filesandFolders, path, WithSubfolder, CADExtfilter, mode);
			return filesandFolders;
		}
		
		/// <summary>
		/// Loads all files inside loadpath
		/// </summary>
		/// <param name="fls">will be populated with all files at path</param>
		/// <param name="WithSubfolder">incl subfolders</param>
		/// <param name="CADExtfilter">extensions of the files to load</param>
		public void LoadFiles(StringDictionary fls, string path, bool WithSubfolder, string CADExtfilter, ImportMode mode) {
			string err = "";
			if (!FileServer.IsStdFolder(path)) {
                err = lng_strChooseSTD;
            }

			if (string.IsNullOrEmpty(err)) {
				// When Settings.GetUNCForFolders is on, the UNC form is used both for the walk and
				// for the path registered later.
				string UNCfilepath = Convert.ToString(Settings.GetUNCForFolders ? FileServer.GetUNC(path) : path);
				err = "";
				StringDictionary recurseFls = new StringDictionary();
				// RecurseTree fills recurseFls and returns error text; files found before an error
				// are still merged below, before the error is reported.
				err = FileLoader.RecurseTree(UNCfilepath, true, WithSubfolder, ref recurseFls, CADExtfilter);
				
				// Under AutoCAD, names starting with "~$" are skipped.
				if (Unicad.CADMaster.CADType == CAD_TYPE.AUTOCAD) {
                    foreach (string @file in recurseFls.Values) {
                        if (!FileServer.GetFileName(@file).StartsWith("~$") && !fls.ContainsKey(file)) {
                            fls.Add(file, file);
                        }
                    }
                } else {
                    foreach (string @file in recurseFls.Values) {
                        if (!fls.ContainsKey(file)) {
                            fls.Add(file, file);
                        }
                    }
                }

				// On error the method returns early, so Add_Path is not called for that folder.
				if (!string.IsNullOrEmpty(err)) {
					OnErrorOccurred(path, err);
					return;
				}
				Administrative.Add_Path(UNCfilepath, true);
			} else {
				OnErrorOccurred(path, err);
			}
		}
	}
	
}
