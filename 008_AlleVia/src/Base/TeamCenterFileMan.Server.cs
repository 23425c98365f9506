/*
 * Wraps calls on the Teamcenter interop object tce to check documents in and out, query checkout
 * state and existence, clear cached files and gather server error text. Check-in and cache removal
 * save se_app.DisplayAlerts, switch it off for the interop call and restore it in finally. Failed
 * calls are logged, and the text from GetErrorMessages, or the exception message when that is
 * empty, goes into a typed exception; FileExists instead returns false. The mfk flag, together
 * with a UID that has MFKAttributes, selects the key-property variants over the item/revision-ID
 * calls.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Security.AccessControl;
using Microsoft.VisualBasic;
using Microsoft.Win32;
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using SolidEdge.Framework.Interop;

namespace AlleVia.Base
{
	//manages interface to Teamcenter
	public partial class TeamCenterFileMan:ManagedFileMan
	{
		 #region protected interface
        //gets error messages
		public override string GetErrorMessages()
		{
			//get error messages
			object msg = null;
			object status = null;
			object all = null;
			// The three out parameters are null unless tce fills them, and each null one is
			// skipped below.
			tce.GetErrorMessages(ref msg, ref status, ref all);

			//add messages
			string str = "";
			// A message is left out when it is already a substring of the text built so far, so
			// "Failed" is dropped after "Failed to open". A non-empty result starts with "\r\n",
			// and with no messages the result is "".
			if (msg != null)
				foreach (string i in (dynamic)msg)
					if (!str.Contains(i))
						str += "\r\n" + i;

			//add status messages
			if (status != null)
				foreach (string i in (dynamic)status)
					if (!str.Contains(i))
						str += "\r\n" + i;

			//add all messages
			if (all != null)
				foreach (string i in (dynamic)all)
					if (!str.Contains(i))
						str += "\r\n" + i;

			//return error message
			return str;
		}

		//Remove document from document cache
		public override void RemoveDocumentFromCache(string fn)
		{
			// Read before the try so that finally restores the caller's setting even when col or
			// the delete throws.
			bool dispAlt = se_app.DisplayAlerts;

            try   
			{
				//suppress all interop queries
				se_app.DisplayAlerts = false;

				//remove cache files
				Array files = (object[])col(GetCachePath(fn));
				// Failures are only logged here and never rethrown, so the caller cannot see a
				// failed removal.
				tce.DeleteFilesFromCache(ref files);
			}
			catch (Exception e)
			{
				BaseFileMan.Log("TeamCenter:Exception [" + e.ToString() + "]", EventLogEntryType.Error);
			}
			finally
			{
				se_app.DisplayAlerts = dispAlt;
			}
		}

		//uploads file back to the server
		protected override bool CheckInDocumentsToServer(string fn, bool onlyUpload, string uploadPath)
		{
			//errors
			string strErr="";

			bool dispAlt = se_app.DisplayAlerts;
			try
			{
				//suppress all interop queries
				se_app.DisplayAlerts = false;

				Array files = (object[])col(GetCachePath(fn));
				tce.CheckInDocumentsToTeamCenterServer(ref files, onlyUpload);
			}

			catch (Exception e)
			{
				BaseFileMan.Log("TeamCenter:Exception [" + e.ToString() + "]", EventLogEntryType.Error);
				strErr = GetErrorMessages();
				// Strings.Len returns 0 for both null and "", so either case falls back to the
				// exception message.
				if (Strings.Len(strErr) == 0)
					strErr = e.Message;

				//abort
				if(e is COMException comException && comException.ErrorCode == unchecked((int)0x80040309))
					throw new WebInvalidTCID(strErr, true);

				//report conflict
				if (strErr.Contains("conflict with the filename in the existing"))
				{
					//allow override
					string str = ManagedFileMan.FormatPlatform(AlleVia.Common.Singleton<LRS>.Instance["tcManagedFileAlreadyExists", "<tcManagedFileAlreadyExists>"].Replace("? ", "?\r\n")
						+ "\r\n\r\n" + FileServer.GetDisplayPath(fn)
						+ "\r\n\r\n" + strErr);
					// Cancel throws with the abort flag set. Yes returns false rather than true
					// for this upload. No throws without the flag.
					DialogResult dr = MsgBox.Create().Show(str, LogMan.strApp,
						MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning);

					//abort engineering change
					if (dr == DialogResult.Cancel)
						throw new WebUploadException(fn, strErr, true);

					//retry
					if (dr == DialogResult.Yes)
						return false;

					//throw 
					throw new WebUploadException(fn, strErr);
				}

				//throw
				throw new WebUploadException(fn, strErr);
			}

			finally 
			{
				se_app.DisplayAlerts = dispAlt;
			}

			//success
			return true;
		}

		//checks out document from Teamcenter server to show in viewer and cache
		protected override void CheckOutDocumentsFromServer(UID ui, bool onlyDownload)
		{
			try
			{
				// The item/revision-ID call is used whenever mfk is off or the UID carries no
				// MFKAttributes.
				if (!mfk || ui.MFKAttributes == null)
					tce.CheckOutDocumentsFromTeamCenterServer(ui.ItemID, ui.RevID, onlyDownload);
				else
				{
					object attributes = ui.GetMFKAttributes();
					tce.CheckOutDocumentsFromTeamCenterServerUsingKeyProperties(ref attributes, ui.ItemType, ui.RevID, onlyDownload);
				}
			}

			catch (Exception e)
			{
				string strErr = GetErrorMessages();
				if (Strings.Len(strErr) == 0)
					strErr = e.Message;

				BaseFileMan.Log("TeamCenter:Exception [" + e.ToString() + " - " + strErr + "]", EventLogEntryType.Error);
				// ui.ToString("/", false) names the document in the exception in place of a file
				// path.
				throw new WebDownloadException(ui.ToString("/", false), strErr);
			}
		}

		//check out state
		public override FileServer.CHECK_OUT_STATE CheckOutState(UriPath uri)
		{
			// The enum cast relies on tce returning values that match FileServer.CHECK_OUT_STATE
			// numerically.
			try
			{
				//check out state
				return (FileServer.CHECK_OUT_STATE)tce.IsTeamCenterFileCheckedOut(GetCachePath(uri.ToString()));
			}
			catch (Exception e)
			{
				//get error message
				string strErr = GetErrorMessages();
				if (Strings.Len(strErr) == 0)
					strErr = e.Message;

				BaseFileMan.Log("TeamCenter:Exception [" + e.ToString() + " - " + strErr + "]", EventLogEntryType.Error);
				throw new WebCheckOutQueryException(uri.ToString(), strErr);
			}
		}


		//tests if the specified file exists
		public override bool FileExists(UriPath uriFilePath)
		{
			try
			{
				//get uid
				UID uid = GetUID(uriFilePath);
				// An empty UID means the path resolves to no Teamcenter item, so tce is not
				// queried.
				if (uid.IsEmpty())
					return false;

				//exists
				bool exist = false;

				//can file exist?
				if (!mfk || uid.MFKAttributes == null)
					get_tce(COM_CHECK.NO_CHECK).DoesTeamCenterFileExists(uid.ItemID, uid.RevID, ref exist);
				else
				{
					//fil defaults
					FillDefaults(ref uid, uriFilePath.strLocalPath);

					//check
					object attributes = uid.GetMFKAttributes();
					// Defaults are filled into the UID just before this, so the key attributes
					// read from it include them.
					get_tce(COM_CHECK.NO_CHECK).DoesTeamCenterFileExistsUsingKeyProperties(
							 uid.ItemType, ref attributes, uid.RevID, ref exist);
				}

				return exist;
			}
			catch (Exception e)
			{
				BaseFileMan.Log("TeamCenter:Exception [" + e.ToString() + "]", EventLogEntryType.Error);
				// Any exception, including one from GetUID or FillDefaults, is reported as "file
				// does not exist".
				return false;
			}
		}

		//gets property storage name
		protected PROP_ID GetPropertyName(string strPath, UID_FIELD uif)
		{
			object dummy = null;
			tce.GetStorageNameForProperties(strPath, ref dummy);
			dynamic names = dummy;
			// uif indexes a row of the two-dimensional array from tce, and PROP_ID takes that
			// row's columns in the order 2, 1, 0.
			return new PROP_ID(Convert.ToString(names[uif, 2]), Convert.ToString(names[uif, 1]), Convert.ToString(names[uif, 0]));
		}
		#endregion
    }
}
