/*
 * Generates one variant file from a mother file and stores the variant's data in it.
 * GenerateFromSMAPInfo cuts a multi-stream SMAPInfo down to the chosen variant and fills the
 * PropMan with part name, version, author, company and material. It then either drives CAD through
 * GenerateInCAD, for a local or a managed target, or just copies the mother and writes properties.
 * Finally it replaces the target's SMAP, piping and BC streams with the variant's own and uploads
 * the file. GenerateInCAD opens the mother, applies material, threads and variables, saves under
 * the target name and closes it, restoring the CAD delay-compute and alert state. StdGenOptions
 * pins every option to a constant or a setting.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
using static AlleVia.SMAP.Base.PDMCad;
using Microsoft.VisualBasic;
using FeatureStatusConstants = global::SolidEdge.RevisionManager.Interop.FeatureStatusConstants;

namespace AlleVia.SMAP.Document
{
	public class StdGen
	{
		/// <summary>
		/// Expects the target folder to be writable and the mother to exist. Any failure other than
		/// GenCADFailedException is rewrapped as one carrying the full exception text, so callers
		/// see a single exception type.
		/// </summary>
		protected static void GenerateInCAD(GenerateOptions go, PropMan pm, LogMan lm, SMAPInfo si, GenStream gs, int idVariant, string strMotherName, string strFinalName, CADClient cm, GenProgressForm genf)
		{
			// Restored in finally on every path. If the connection fails before GetDelayCompute
			// runs, this default of false is what gets restored.
			var cad_delay_state = false;
			// Stays null until the alert state is captured just before the mother is opened. The
			// catch block uses it to tell whether a document may be open and needs closing.
			bool? cdi = null;
			try
			{
				genf.Advance("CAD");
				// CAD Start
				if (cm.IsConnected() == false)
					if (cm.Connect(false, false) == false)
						throw new GenCADFailedException(LocalLRS.GetStr("strCADNotOpened", "Can't connect to CAD."));

				// Keep delayed parameter values, in case of late variables
				cad_delay_state = cm.GetDelayCompute();

				// Immediate
				cm.SetDelayCompute(false);
				CADMaster.CADAppDelayCompute = false;

				// Mother exists?
				if (FileServer.FileExists(strMotherName) == false)
					throw new FileNotFoundException(strMotherName);

				// Create a dir if not exist, normally handled by StdGen (in Standard Generation)
				FileServer.CreateDirIfNotExist(FileServer.GetParentFolderName(strFinalName));

				// Open Mother
				cdi = cm.DisplayAlerts;
				// Alerts are suppressed so that CAD dialogs do not block the unattended open, save
				// and close.
				cm.DisplayAlerts = false;

				genf.Advance(strMotherName);
				// The second argument is false only when CAD is visible and the hide-window option
				// is set. Any other combination passes true.
				cm.g_DocOpen(strMotherName, !(cm.Visible & go.cadHideWindow));
				Utils.MagicWait(5);

				genf.Advance("V" + Convert.ToString(idVariant));
				// A failure to apply material is ignored and generation goes on.
				if (go.cadApplyMaterial)
					try
					{
						// Apply Material
						cm.g_ApplyMaterial(strMotherName, si, pm);
					}
					catch (Exception)
					{
					}

				// Threads
				var hasThreads = gs != null;
				// Thread data comes from the GenStream read off the mother. When its Vars table
				// has no rows, hasThreads drops back to false and the plain "V<id>" family member
				// path is used instead.
				if (hasThreads)
				{
					// We'll use the thread values for thread lengths and make a swap of long and short thread properties
					(new GenStream()).Process(gs.gds, idVariant, cm, si, pm);
					// Proceed?
					if (gs.gds.Vars.Rows.Count < 1)
						// No thread lengths, so we dont need family members
						hasThreads = false;
				}
				if (hasThreads == false)
					// Proceed without Family Member
					cm.g_SetFamilyMember("V" + Convert.ToString(idVariant), null);

				// Autos
				genf.Advance("Auto");
				cm.g_UpdateVariables();

				Utils.MagicWait(5);

				// The returned dictionary holds the thread values CAD actually set, keyed by name.
				// The feature check below compares it with the expected values.
				var LMDefined = cm.g_AutoThreader();

				Utils.MagicWait(5);

				if (go.cadFitWindow)
					try
					{
						// Zoom extent
						cm.g_Fit(strMotherName);
					}
					catch (Exception)
					{
					}

				// Variant Properties
				genf.Advance("FileProps");
				cm.WriteAllProps(strMotherName, pm, false);

				try
				{
					// Locale errors are ignored, since a wrong locale does not stop the save.
					cm.g_SetLocale((long)(go.fileLocale));
				}
				catch (Exception)
				{
				}

				Utils.MagicWait(5);

				// Save
				genf.Advance(strFinalName);
				// The read-only flag is cleared so that SaveAs can overwrite a file left read-only
				// by an earlier generation.
				if (FileServer.FileExists(strFinalName))
                {
					try
					{
                        FileServer.ClearReadOnly(strFinalName);
					}
					catch (Exception)
					{
					}
				}

				if (go.fileSetReleased)
				{
					try
					{
                        // The status is set on the open mother document before SaveAs, so the
                        // saved target carries the released status.
                        cm.g_SetStatus(CADClient.rmDocumentStatus.igStatusReleased, strMotherName);
					}
					catch (Exception)
					{
					}
				}
                // From here on, CAD knows the document by strFinalName, which is why the check and
                // the close use that name.
                cm.g_SaveAs(strFinalName, true);
				Utils.MagicWait(5);

				genf.Advance("Check");
				if (go.cadCheckFeatures && lm != null)
				{
					try
					{
						foreach (var i in cm.DocFeatureInfo(strFinalName))
						{
							// Each entry is a feature name mapped to a status code. Every status
							// other than OK is logged with its enum name, for example "Extrude1:
							// <status>".
							if (Convert.ToInt32(((System.Collections.DictionaryEntry)i).Value) != (int)FeatureStatusConstants.rmFeatureStatusOK)
								lm.Log(new FeatureCheckException(Convert.ToString(((System.Collections.DictionaryEntry)i).Key) + ": " + ((FeatureStatusConstants)((Int32)((System.Collections.DictionaryEntry)i).Value)).ToString()));
						}

						var dicVals = gs.GetThreadValues(idVariant);
						foreach (var i in dicVals.Keys)
						{
							if (LMDefined.ContainsKey(i))
							{
								// Commas become dots on both sides so that "2,5" and "2.5" count
								// as equal. A mismatch is logged as "name: actual >> expected",
								// and a name CAD did not define is logged with " ?".
								if (LMDefined[i].Replace(',', '.') != dicVals[i].Replace(',', '.'))
									lm.Log(new FeatureCheckException(i + ": " + LMDefined[i] + " >> " + dicVals[i]));
							}
							else
								lm.Log(new FeatureCheckException(i + ": " + dicVals[i] + " ?"));
						}
					}
					catch (Exception)
					{
					}
				}

				// Close Mother
				cm.g_DocClose(strFinalName);
				cm.DisplayAlerts = (bool)cdi;

				Utils.MagicWait(5);

				// The target is checked only after the close, so a save that reported no error but
				// wrote nothing still fails here.
				if (FileServer.FileExists(strFinalName) == false)
					throw new FileNotFoundException(strFinalName);
			}
			catch (GenCADFailedException cc)
			{
				// Already the wrapper type, so it is rethrown as is instead of being wrapped a
				// second time.
				throw cc;
			}
			catch (Exception cc)
			{
				// A step that failed after the mother was opened would leave it open with its
				// changes for the next variant: it is closed without saving and the alerts are
				// restored.
				if (cdi != null)
				{
					cm.g_DocClose();
					cm.DisplayAlerts = (bool)cdi;
				}
				throw new GenCADFailedException(cc.ToString());
			}
			finally
			{
				cm.SetDelayCompute(cad_delay_state);
			}
		}


		/// <summary>
		/// Enum ids are mapped to the English resource string named after the enum member. Any
		/// other object, such as a custom property name, is used through ToString. An empty input
		/// string gives back an empty name.
		/// </summary>
		private static string getPropNameFromObject(object propName)
		{
			if (propName is CAD_ID)
				return LocalLRS.GetStr(((CAD_ID)propName).ToString(), null, Language.English);
			else if (propName is FILE_ID)
				return LocalLRS.GetStr(((FILE_ID)propName).ToString(), null, Language.English);
			else
				return propName.ToString();
		}

		/// <summary>
		/// Returns the single-variant SMAPInfo written into the target. For a checked-in managed
		/// target, it returns the info read from the server copy and generates nothing. On any
		/// failure the local target file is deleted and the exception is rethrown.
		/// </summary>
		public static SMAPInfo GenerateFromSMAPInfo(GenerateOptions go, PropMan pm, LogMan lm, SMAPInfo si, int idVariant, string strMother, string strTarget, CADClient cm = null, bool bShowProgress = true, bool bRunCADAsProcess = false)
		{
            if (cm == null)
				cm = CadServer.CADMan;
			var genf = new GenProgressForm();
			genf.Start(FileServer.GetFileName(strMother), 15, bShowProgress);
			// Saved because the thread culture is forced to invariant before the streams are
			// written. The finally block puts it back.
			var previousCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
			SMAPInfo ssi = null;
			try
			{
				// Try to split SMAPInfo
				if (si.nStreamType == STREAM_TYPE.MULTI)
				{
					try
					{
						SingleStream ss;

						// A missing variant index or a failed Separate is reported as
						// GenSMAPInfoCreationException.
						ss = si.ms[idVariant];
						genf.Advance("SS[" + Convert.ToString(idVariant) + "]");

						ssi = ss.Separate();
					}
					catch (Exception cc)
					{
						throw new GenSMAPInfoCreationException(cc.ToString());
					}
				}
				else
				{
					ssi = si;
				}

				var strProcessingObject = "";
				try
				{
					// Serves as a log and progress label; when the part name lookup throws, the
					// stream file path is used instead.
					strProcessingObject = ssi.ss.LD().strPartName + " [" + strTarget + "]";
				}
				catch (Exception )
				{
					strProcessingObject = ssi.strStreamFilePath;
				}

				if (lm != null)
				{
					lm.Log(strProcessingObject, MsgBoxStyle.Information);
				}

				genf.Advance(strProcessingObject);
				// The display name falls back from the UI language to the write language and then
				// to the default language, whenever the name is empty.
				var obj = ssi.ss.LD(LocalLRS.Lang);
				if (string.IsNullOrEmpty(obj.strPartName))
					obj = ssi.ss.LD(Settings.WritePartNameLanguage);
				if (string.IsNullOrEmpty(obj.strPartName))
					obj = ssi.ss.LD(Settings.DefaultLanguage);
				genf.strPartName = obj.strPartName;

				// PropMan Setup
				if (go.fileWritePartName)
				{
					try
					{
						// The written name skips the UI language and tries only the write language
						// and then the default language.
						obj = ssi.ss.LD(Settings.WritePartNameLanguage);
						if (string.IsNullOrEmpty(obj.strPartName))
							obj = ssi.ss.LD(Settings.DefaultLanguage);

						object PartNameWrittenIn = "";
						switch (Settings.WritePartNameIn)
						{
							case Settings.EWritePartNameIn.Custom:
								pm.SetCustom(Settings.WritePartNameInCustom, obj.strPartName);
								PartNameWrittenIn = Settings.WritePartNameInCustom;

								break;
							case Settings.EWritePartNameIn.SpecificStandard:
								if (Settings.WritePartNameInStandard > 0)
								{
									// Ids up to and including CADPropsStartID are file properties.
									// Higher ids are turned into CAD property ids by GetCADID. A
									// value of 0 or less writes nothing.
									if (Settings.WritePartNameInStandard <= General.CADPropsStartID)
									{
										PartNameWrittenIn = (FILE_ID)(Settings.WritePartNameInStandard);
										pm.NewStd((FILE_ID)(Settings.WritePartNameInStandard), obj.strPartName);
									}
									else
									{
										PartNameWrittenIn = General.GetCADID(Settings.WritePartNameInStandard);
										pm.NewCad(General.GetCADID(Settings.WritePartNameInStandard), obj.strPartName);
									}
								}

								break;
							default:
					   // No Props
							break;
						}

						// Each listed language that has a part name gets a custom property
						// "<symbol>_<prop>", for example "EN_Title". When nothing was written
						// above, the name is empty and the loop is skipped.
						if (Settings.WritePartNamesInCustomByLangs)
						{
							var sCustomByLangsProp = getPropNameFromObject(PartNameWrittenIn);

							if (string.IsNullOrEmpty(sCustomByLangsProp) == false)
							{
								foreach (Language l in (System.Collections.ArrayList)Settings.WritePartNamesInCustomByLangsList)
								{
									var ol = ssi.ss.LD(l);
									if (string.IsNullOrEmpty(ol?.strPartName) == false)
										pm.SetCustom(LocalLRS.LangToSymbol(l) + "_" + sCustomByLangsProp, ol.strPartName);
								}
							}
						}
					}
					catch (Exception cc)
					{
						// A failure while writing the part name is logged and generation
						// continues.
						if (lm != null)
							lm.Log(cc);
					}
				}

				if (go.fileWriteVersion)
				{
					try
					{
						pm.SetCustom(LocalLRS.GetStr("strVersion"), ssi.ss.SH.strPartVersion);
					}
					catch (Exception cc)
					{
						if (lm != null)
							lm.Log(cc);
					}
				}

				if (go.fileClearAuthor)
				{
					pm.NewStd(FILE_ID.AUTHOR, "");
				}
				else
				{
					// Unless clearing is requested, the author is the current Windows user name.
					pm.NewStd(FILE_ID.AUTHOR, SystemInformation.UserName);
				}

				try
				{
					var strReg = "";
					// The company is read from the 64-bit HKLM Company value under the
					// CurrentVersion key. A missing key or an empty value falls back to the fixed
					// default name.
					if (Branding.BrandingType == BRANDING_TYPE.ENGINEERING_TEAM)
					{
						using (var reg = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64))
						{
							using (var SEKey = reg.OpenSubKey(Utils.SE_KEY + "\\CurrentVersion", false))
							{
								if (SEKey != null)
								{
									strReg = Convert.ToString(SEKey.GetValue("Company", "Example Engineering Ltd"));
								}

								if (Strings.Len(strReg) == 0)
									strReg = "Example Engineering Ltd";
							}
						}

						pm.NewStd(FILE_ID.COMPANY, strReg);
					}
				}
				catch (Exception )
				{
				}

				try
				{
					if (go.cadTranslateMaterial)
					{
						// The lookup key is "mtr" plus the material name with whitespace and the
						// listed separators removed. The material is replaced only when a string
						// exists for the CAD install language.
						var sMtr = "mtr" + General.RemoveWhiteSpace(pm.GetCad(CAD_ID.MATERIAL).Trim(), " _-.,;|/\\");
						if (LocalLRS.HasMulStr(sMtr, cm.CADInstallLang))
							pm.SetCad(CAD_ID.MATERIAL, (string)LocalLRS.GetMulStr(sMtr, cm.CADInstallLang).Trim());
					}
				}
				catch (Exception )
				{
				}

				genf.Advance("GenStream");
				// The GenStream is cached on the caller's SMAPInfo, so it is read from the mother
				// only once across variants. If reading fails it stays null and the CAD step runs
				// without threads.
				if (si.gs == null)
				{
					si.gs = new GenStream();
					try
					{
						si.gs.Read(strMother, false);
					}
					catch (Exception )
					{
						si.gs.Dispose();
						si.gs = null;
					}
				}

				// The local path is used for all the post-generation stream and property writes,
				// whatever the file system.
				var targetLocalPath = FileServer.GetLocalPath(strTarget);
				// Generate with CAD
				if (go.cadEnabled)
				{
					// CAD Application
					if (cm.IsConnected() == false)
						cm.Connect(false, bRunCADAsProcess);

					var fs = FileServer.GetFileSystem(strTarget);

					switch (fs)
					{
						case FILE_SYSTEM.LOCAL:
						{
							// Take Reserved Number
							var docNumber = "";
							try
							{
								docNumber = pm.GetCad(CAD_ID.CID_DOCNUM_CAD);
							}
							catch (Exception )
							{
							}

							var revNumber = "";
							try
							{
								revNumber = pm.GetCad(CAD_ID.CID_DES_REVIS);
							}
							catch (Exception )
							{
							}

							// The stored number and revision, or empty strings, are offered to
							// CAD. Only when CAD assigns them are the non-null results written
							// back into the properties.
							if (cm.g_AssignDocNumRev(ref docNumber, ref revNumber))
							{
								if (docNumber != null)
									pm.SetCad(CAD_ID.CID_DOCNUM_CAD, docNumber);
								if (revNumber != null)
									pm.SetCad(CAD_ID.CID_DES_REVIS, revNumber);
							}

							// Copy File
							FileServer.Copy(strMother, strTarget, true);

							// Do Gen with CAD
							GenerateInCAD(go, pm, lm, ssi, si.gs, idVariant, strMother, strTarget, cm, genf);
							break;
						}

						case FILE_SYSTEM.MANAGED:
						{
							// THIS WILL REMOVE ALL STREAMS WITHOUT SENDING A MESSAGE!
							// 1. Check the target file exists on the server and is checked out - if so remove all streams, or
							if (FileServer.CheckExistingManaged(strTarget))
							{
								try
								{
									// if the file is 'readonly', only read its info and return it
									if (FileServer.CheckOutState(strTarget) == FileServer.CHECK_OUT_STATE.CHK_IN)
									{
										ssi.Read(FileServer.DownloadForRead(strTarget), false, false, false);
										return ssi;
									}

									FileServer.DownloadForEdit(strTarget);
								}
								catch (Exception )
								{
								}
							}

							// Generate with CAD
							var bConnectionCreatedHere = false;
							// Managed generation uses its own CAD client rather than the shared
							// one, and quits it afterwards only if it was created here.
							if (cm is null || ReferenceEquals(cm, CadServer.CADMan))
							{
								cm = new CADClient();
								cm.CAD_Create_Object(false);
								bConnectionCreatedHere = true;
							}

							var filesOnDisk = cm.CADManagedMode;
							// Managed mode is switched off so that CAD works on the local paths,
							// and it is restored once generation returns.
							cm.CADManagedMode = false;


							try
							{
								// Removed the pre-existing target file(s) so not to confuse the local cache
								if (FileServer.FileExists(targetLocalPath))
                                    FileServer.DeleteFile(targetLocalPath, true);

								// And remove all references to it from the local cache
								var solidWorkspath = FileServer.GetCADPath(strTarget, FileServer.CAD_ACTION.CAD_SW_FORMAT);
								if (FileServer.FileExists(solidWorkspath))
									FileServer.mfm.RemoveDocumentFromCache(solidWorkspath);
							}
							catch (Exception )
							{
								// Nothing
							}

							// THIS LINE IS PERFORMING THE GENERATION
							GenerateInCAD(go, pm, lm, ssi, si.gs, idVariant, FileServer.GetCADPath(strMother, FileServer.CAD_ACTION.CAD_Open), targetLocalPath, cm, genf);

							cm.CADManagedMode = filesOnDisk;
							if (bConnectionCreatedHere)
								cm.Quit();
							break;
						}
					}
				}
				else
				{
					// No CAD
					var gs = new GenStream();
					if (si.gs != null)
					{
						// Without CAD, thread data is still processed into the properties by
						// passing a null CAD client.
						gs.Process(si.gs.gds, idVariant, null, ssi, pm);
					}

					// Copy File
					FileServer.Copy(strMother, strTarget, true);
					CadServer.CADMan.WriteAllProps(strTarget, pm, false);
				}

				// Post Generation Operations
				if (FileServer.FileExists(targetLocalPath) == false)
					throw new FileNotFoundException(targetLocalPath);

				// The streams below are written under the invariant culture so their number
				// formatting does not depend on the user's locale.
				System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
				// CAD generation may have changed the culture to auto-detect, see CAD-521
				SMAPInfo.DeleteAll(targetLocalPath);
				PipingStream.Remove(targetLocalPath);
				BCStream.Remove(targetLocalPath);
				genf.Advance("SmapInfo");
				ssi.Write(targetLocalPath);
				pm.WriteFile(targetLocalPath);
				genf.Advance("Piping");
				try
				{
					// The piping stream is copied only when the mother has one, cut down to this
					// variant. Errors are ignored.
					var si0 = new PipingStream();
					if (si0.HasStream(strMother))
					{
						si0.Read(strMother);
						var si1 = si0.Separate(idVariant);
						si1.Write(targetLocalPath);

						si0.Dispose();
						si1.Dispose();
					}
				}
				catch (Exception )
				{
				}

				genf.Advance("BC");
				try
				{
					// Handled the same way as the piping stream.
					var si0 = new BCStream();
					if (si0.HasStream(strMother))
					{
						si0.Read(strMother);
						var si1 = si0.Separate(idVariant);
						si1.Write(targetLocalPath);

						si0.Dispose();
						si1.Dispose();
					}
				}
				catch (Exception )
				{
				}

				// Properties on the server are overwritten, but the release state on the server is
				// left as it is.
				FileServer.UploadAfterEdit(strTarget, overwrite_props_on_server: true, overwrite_release_state_on_server: false);

				if (go.fileSetReadonly)
				{
					FileServer.SetReadOnly(strTarget);
				}
			}
			catch (Exception cc)
			{
				// The partial local target is removed so that a failed run leaves no
				// half-generated file behind.
				try
				{
					if (FileServer.FileExists(FileServer.GetLocalPath(strTarget)))
						FileServer.DeleteFile(FileServer.GetLocalPath(strTarget), true);
				}
				catch (Exception )
				{
				}

				throw cc;
			}
			finally
			{
				System.Threading.Thread.CurrentThread.CurrentCulture = previousCulture;
				genf.Dispose();
				genf = null;
			}

			return ssi;
		}
	}

	public class GenCADFailedException : MultiLangException
	{
		public GenCADFailedException(string det) : base(det)
		{
		}
	}

	public class GenSMAPInfoCreationException : MultiLangException
	{
		public GenSMAPInfoCreationException(string det) : base(det)
		{
		}
	}

	/// <summary>
	/// Every option is fixed and every setter discards its value, so callers cannot change standard
	/// generation through these properties.
	/// </summary>
	public class StdGenOptions : GenerateOptions
	{
		public override bool cadEnabled
		{
			get => true;
            set
			{
			}
		}

		public override bool cadFitWindow
		{
			get => true;
            set
			{
			}
		}
		public override bool cadHideWindow
		{
			get => true;
            set
			{
			}
		}
		public override bool cadCheckFeatures
		{
			get => false;
            set
			{
			}
		}
		public override bool fileClearAuthor
		{
			get => false;
            set
			{
			}
		}
		public override string fileGenPath
		{
			get => "";
            set
			{
			}
		}
		public override int fileLocale
		{
			// Read each time it is accessed, so the current thread culture at that moment decides
			// the value.
			get => System.Globalization.CultureInfo.CurrentCulture.LCID;
            set
			{
			}
		}
		public override Language filePathLang
		{
			get => LocalLRS.Lang;
            set
			{
			}
		}
		public override bool fileWritePartName
		{
			get => true;
            set
			{
			}
		}
		public override bool fileWriteVersion
		{
			get => true;
            set
			{
			}
		}
		public override bool fileAppendVersion
		{
            get => false;
            set
			{
			}
		}
		public override bool fileSetReadonly
		{
            get => Settings.ReadOnlyAfterGenerate;
            set
			{
			}
		}
		public override bool fileSetReleased
		{
            // True only when the target platform is SMAP and release-after-generate is set.
            get => Settings.TargetPlatform == Settings.ETargetPlatform.SMAP & Settings.ReleaseAfterGenerate;
            set
			{
			}
		}
		public override GEN_MODE genMode
		{
			get => GEN_MODE.STD;
            set
			{
			}
		}
		/// <summary>
		/// Holds no resources, so there is nothing to release.
		/// </summary>
		public override void Dispose()
		{
		}

		public override bool cadTranslateMaterial
		{
			get => false;
            set
			{
			}
		}
		public override bool miscProcessLayoutCS
		{
            get => false;
            set
			{
			}
		}
		public override bool cadApplyMaterial
		{
            get => Settings.ApplyMaterial;
            set
			{
			}
		}
	}
}
