/*
 * Writes document GUIDs stored in the database back into the standard files. Assing_STD_GUIDS
 * shows a message and returns when CADMan.CAD_Get_Object() is true. Otherwise it loads the
 * standard-document rows and reports progress for each. It hands each row to WriteToDoc with
 * UpdateSTDGUID as the writer, and stops once an AbortEnable handler sets the abort flag.
 * WriteToDoc saves the GUID to the database first, then picks how to touch the file from its
 * read-only and CAD-open state.
 */
using System;
using System.IO;
using System.Windows.Forms;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using static AlleVia.SMAP.Base.Cad.CadServer;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.GUIDS;
using AlleVia.SMAP.Document;
namespace AlleVia.SMAP.Utilities.Importing
{
	public class Guidator : Base_Importer
	{

		/// <summary>
		/// Passes true to the base constructor, which sets xUpdate.
		/// </summary>
		public Guidator() : base(true) {
			
		}
		
        
		/// <summary>
		/// The signature for a per-file GUID writer; UpdateSTDGUID and UpdateUSerGUID both fit it.
		/// </summary>
		public delegate void WriteGUIDMethod(string path, string aguid);
        
		public void Assing_STD_GUIDS(bool forceRO) {
			if (CADMan.CAD_Get_Object()) {
				MsgBox.Create().Show(LocalLRS.GetStr("guidder.stopSE"), System.Windows.Forms.MessageBoxIcon.Asterisk);
                return;
            }

			Log.LogAppFunc(nameof(Assing_STD_GUIDS), LocalLRS.GetStr("guidder.AssignStdG"));

			OnMainCountChange(0);
			OnMainItemChange(xLoading, 0);

			var ds = new dsguidder();
			int i = 0;
			DBDoc.gd_FillDoc(ds, false);

			OnMainCountChange(ds.docSTD.Count);
			string aguid = null;
			foreach (var r in ds.docSTD) {
				i++;
				OnMainItemChange(FileServer.GetDisplayPath(r.filepath), i);

				aguid = r.aguid;
				WriteToDoc(aguid, r.filepath, r.id_doc, forceRO, new WriteGUIDMethod(UpdateSTDGUID));
				OnAbortEnable();
				if (xAbortReg) {
					break;
				}
			}
			// Runs only when the loop ends without an exception.
			ds.Dispose();
        }

		/// <summary>
		/// A null or empty GUID does nothing, not even the database update.
		/// </summary>
		private void WriteToDoc(string og, string FP, int ID, bool forceRO, WriteGUIDMethod F) {
			if (!string.IsNullOrEmpty(og)) {
				short status = 0;
				bool openedInCad = false;

				//Save in DB
				DBDoc.gd_UpdateDocGUID(ID, og);

				// The database is updated even when the file no longer exists.
				if (!FileServer.FileExists(FP)) {
					return;
				}

				// A status above zero counts as open in CAD; with forceRO it is set to 0 for the
				// write and restored afterwards.
				status = CADMan.GetDocStatus(FP);
				openedInCad = status > 0;
				if (forceRO && status > 0) {
					CADMan.SetDocStatus(FP, 0);
					openedInCad = false;
				}

				// A read-only or open file is written directly only under forceRO, with its
				// attributes set to NORMAL and then restored; otherwise DataGuide assigns the
				// GUID.
				if (FileServer.IsReadOnly(FP) | openedInCad) {
					if (forceRO) {
						var attr = FileServer.GetFileAttribute(FP);
						FileServer.SetFileAttribute(FP, FileServer.FILE_ATTRIBUTE.NORMAL);

						F.Invoke(FP, og);

						FileServer.SetFileAttribute(FP, attr);
					}
					else {
						DataGuide.dg.AssignDocGUID(FP, ref og);
					}
				} else {
					F.Invoke(FP, og);
				}

				if (forceRO && status > 0) {
					CADMan.SetDocStatus(FP, status);
				}
			}
        }

        private void UpdateUSerGUID(string path, string og) {
			var ud = new FileDocument(path);
			ud.File_ReadProps(true, true);
            // Stores the GUID as the custom property "UserGUID".
            ud.Properties.SetCustom("UserGUID", og);
			ud.File_WriteProps(true);
		}

		private void UpdateSTDGUID(string path, string og) {
			var nf = new SMAPInfo();
			try {
			    nf.Read(path, false, false, true);
			}
			catch (Exception) {
                // Files that cannot be read are skipped without logging.
                return;
			}

			if (nf.stream.nStreamType == STREAM_TYPE.STREAM_TYPE_COMPANION) {
				Log.LogWarning(path, nf.stream.nStreamType.ToString());
				return;
			}

			// The comparison is case-insensitive, so a GUID differing only in case is not
			// rewritten.
			if (nf.ss.SD.guidPart.ToUpper() == og.ToUpper()) { //no need to update
				return;
			}

			nf.ss.SD.guidPart = og;
			try {
				nf.Write();
			} catch (Exception ex) {
				// If writing the file fails, DataGuide assigns the GUID instead.
				Log.LogWarning(path, ex.Message);
				DataGuide.dg.AssignDocGUID(path, ref og);
			}
		}
	}

}
