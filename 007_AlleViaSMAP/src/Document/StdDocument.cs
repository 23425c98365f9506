/*
 * Keeps a standard part document in the database and regenerates its output file from a source
 * stream file. Generate first checks that the source exists. It then builds an SMAPInfo through
 * ReadSMAPInfoFromDB, which merges the document's stored property values into the stream's
 * property data. It adjusts the file name's version suffix and target folder, hands everything to
 * StdGen, and synchronizes the result while a user CAD client is temporarily installed. DB_Update
 * compares the document with its stored copy and decides whether a write is needed, and it may
 * persist a lower status instead. Static lookups load documents by GUID or, through obsolete
 * routines, by part name and file name.
 */
using System;
using System.Data;
using System.IO;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base;
using AlleVia.Common.Streams;
using AlleVia.Common.Streams.Datasets;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.Cad;
using AlleVia.SMAP.Base.Controls;
using AlleVia.Common;
using AlleVia.SMAP.GUIDS;

namespace AlleVia.SMAP.Document
{
	public class StdDocument : DBDocument
	{

		public StdDocument() : base()
		{
		}

		public StdDocument(I_PropArray PropDef) : base(PropDef)
		{
		}

		public StdDocument(string aFilepath) : base(aFilepath)
		{
		}

		public StdDocument(string aFilepath, I_PropArray PropDef) : base(aFilepath, PropDef)
		{
		}

		/// <summary>
		/// Fills the object from the database record with this ID, then reads its property values.
		/// </summary>
		public StdDocument(int aID)
		{
			DB_Read(aID);
			DB_ReadPropVals(true);
		}

		public override string RealPartName()
		{
			return PartName;
		}

		protected override I_LinkArray GetLinkArray()
		{
			return new StdLinkArray();
		}

		protected override I_DocArray GetNewArray()
		{
			STDDocArray functionReturnValue = new STDDocArray();
			return functionReturnValue;
		}

		protected override I_DocArray GetNewDPArray()
		{
			STDDisplayArray functionReturnValue = new STDDisplayArray();
			return functionReturnValue;
		}

		/// <summary>
		/// Optional override of the stream path; when null or empty, StreamFilename and
		/// StreamFilenameWE fall back to the document's own FileName and FileNameWE.
		/// </summary>
		private string m_StreamFN;
		public string StreamFilenameWE
		{
			get
			{
				if (string.IsNullOrEmpty(m_StreamFN))
				{
					return this.FileNameWE;
				}
				else
				{
					return FileServer.GetFileNameWithoutExtension(m_StreamFN);
				}
			}
		}

		public string StreamFilename
		{
			get
			{
				if (string.IsNullOrEmpty(m_StreamFN))
				{
					return this.FileName;
				}
				else
				{
					return m_StreamFN;
				}
			}
			set
			{
				m_StreamFN = value;
			}
		}

		public void Generate(LogMan lm, bool ShowProgress = true, CADClient userCAD = null, bool bRunCADAsProcess = false)
		{
			// Without a source file nothing is generated: MissingSource is stored, and data-change
			// listeners and the document-updated handlers are notified.
			if (!FileServer.FileExists(this.SourceFP))
			{
				StatusID = STATUS.MissingSource;
				DBDoc.UpdateStatus(this.ID, Convert.ToInt32(STATUS.MissingSource));
				this.OnDataChange(new EventArgs());
				DBDoc.onDocUpdated(this);
				return;
			}
			// A source that exists again lifts MissingSource, so the document is treated as a
			// pending stream.
			if (this.StatusID == STATUS.MissingSource)
			{
				this.StatusID = STATUS.StreamCreated;
			}

			var pm = new PropMan();
			var smapInfo = ReadSMAPInfoFromDB(pm);

			// The stream header's part version goes to an integer and back, so the suffix uses the
			// normalized version text rather than the raw header string.
			string verSufiix = "_v" + new SmapVersion(new SmapVersion(smapInfo.stream.SH.strPartVersion).ToInteger()).ToString();
			// The file name is made to match the AddVersionSuffix setting by stripping or
			// appending the suffix. FilePath is rebuilt in the same folder with the same
			// extension.
			if (FileNameWE.EndsWith(verSufiix) & !Settings.AddVersionSuffix)
			{
				this.FileNameWE = this.FileNameWE.Substring(0, FileNameWE.Length - verSufiix.Length);
				this.FilePath = FileServer.BuildPath(FileServer.GetParentFolderName(FilePath), FileServer.AddExtension(FileNameWE, Extension));
			}
			else if (!FileNameWE.EndsWith(verSufiix) & Settings.AddVersionSuffix)
			{
				this.FileNameWE += verSufiix;
				this.FilePath = FileServer.BuildPath(FileServer.GetParentFolderName(FilePath), FileServer.AddExtension(FileNameWE, Extension));
			}

			// The target folder may be redirected into the generating folder before StdGen writes
			// the file.
			FilePath = GetUpdatedGenerationPath(FilePath);
			StdGen.GenerateFromSMAPInfo(new StdGenOptions(), pm, lm, smapInfo, iVariant, SourceFP, FilePath, userCAD, ShowProgress, bRunCADAsProcess);
			// Success is judged only by whether the output file exists after StdGen returns.
			if (FileServer.FileExists(this.FilePath))
			{
				this.StatusID = STATUS.Updated;

				//switch cad if it is user cad
				CADClient origCAD = null;
				// CadServer.CADMan is a shared setting, so a user-supplied client is installed
				// only for the synchronization below and the previous one is put back afterwards.
				if (userCAD != null)
				{
					origCAD = CadServer.CADMan;
					CadServer.CADMan = userCAD;
				}

				// These flags are set only around LoadVirtualProps and Synchronize, and are reset
				// right after them.
				this.m_AfterGener = true;
				LoadVirtualProps(false);
				DBDoc._DeleteUGSrecord = false;
				this.Synchronize();
				DBDoc._DeleteUGSrecord = true;
				this.m_AfterGener = false;
				this.OnDataChange(new EventArgs());

				//return back
				if (origCAD != null)
				{
					CadServer.CADMan = origCAD;
				}
			}
			else
			{
				MsgBox.Create().Show(LocalLRS.GetStr("strGenerateError") + FileServer.GetErrorMessages(), System.Windows.Forms.MessageBoxIcon.Exclamation, "");
			}
		}

		/// <summary>
		/// When the branding check passes and GeneratingFolder is set, the path is moved into that
		/// folder. The first standard folder that prefixes the parent folder (case-insensitive) is
		/// swapped out and the rest is kept: standard C:\Std, parent C:\Std\Bolts and generating
		/// D:\Gen give D:\Gen\Bolts. With no match, the parent's own parent is replaced:
		/// C:\Other\Nuts becomes D:\Gen\Nuts. Otherwise the path comes back unchanged.
		/// </summary>
		private string GetUpdatedGenerationPath(string Path)
		{
			if (Branding.BrandingType == BRANDING_TYPE.AlleVia && !string.IsNullOrEmpty(Settings.GeneratingFolder))
			{
				var FolderPath = FileServer.GetParentFolderName(Path);
				string newFolderPath = null;

				foreach (var item in Settings.StandardFoldersAll)
				{
					if (FolderPath.StartsWith(item, StringComparison.OrdinalIgnoreCase))
					{
						newFolderPath = Settings.GeneratingFolder + FolderPath.Substring(item.Length);
						break;
					}
				}

				if (newFolderPath == null)
				{
					newFolderPath = FolderPath.Replace(FileServer.GetParentFolderName(FolderPath), Settings.GeneratingFolder);
				}
				return FileServer.BuildPath(newFolderPath, FileServer.GetFileName(Path));
			}
			return Path;
		}

		/// <summary>
		/// Builds the SMAPInfo for generation. It copies the database values into pm, reads the
		/// stream from SourceFP or from the existing output file, and then overwrites header data
		/// and property values with the document's own.
		/// </summary>
		public SMAPInfo ReadSMAPInfoFromDB(PropMan pm)
		{
			SMAPInfo smapInfo = new SMAPInfo();
			var LangCountStd = LangStr.Count;
			DBDoc.LoadDocML(this);
			foreach (PropValTwin v in Properties)
			{
				ValueDef va = Properties[v.Id_prop];
				// Each document property value is registered in the caller's PropMan, which
				// Generate later passes to StdGen.
				pm.Add(va.ID_Doc, va.ID_Prop, va.NumVal, va.StrVal, va.ValFormat);
			}
			// With an empty SourceFP or no source file, the output at FilePath is read instead; on
			// any exception smapInfo is returned as far as it was filled.
			if (Strings.Len(SourceFP) < 1 | !(FileServer.FileExists(this.SourceFP)))
			{
				try
				{
					smapInfo.Read(FileServer.DownloadForRead(FilePath), false, true, false);
					DataGuide.dg.AssignGUIDs(smapInfo, new EmptyLogMan(false), true, false, false);
				}
				catch (Exception ex)
				{

				}

			}
			else
			{
				smapInfo.Read(FileServer.DownloadForRead(this.SourceFP), false, true, false);
				DataGuide.dg.AssignGUIDs(smapInfo, new EmptyLogMan(false), true, false, false);

				// Languages not in SupportedLanguages are removed from a stream read from the
				// source; an exception while removing one language is ignored.
				foreach (Language item in smapInfo.Langs)
				{
					if (!Settings.SupportedLanguages.Contains(item))
					{
						try
						{
							smapInfo.RemoveLang(item);
						}
						catch (Exception EX)
						{
						}
					}
				}

			}
			// Forces a single stream and points the stream path at the output file.
			smapInfo.nStreamType = STREAM_TYPE.SINGLE_STREAM;
			smapInfo.strStreamFilePath = this.FilePath;
			smapInfo.ss.SD.nPriority = PriorityID;
			smapInfo.ss.SD.guidPart = this.GUIDVer.GUID;
			// Lang is switched to each supported language present in the stream, so PartName and
			// FileName are read in that language; afterwards it is reset to the local language.
			foreach (Language l in Settings.SupportedLanguages)
			{
				if (smapInfo.HasLang(l))
				{
					Lang = l;
					smapInfo.ss.LD(l).strPartName = PartName;
					smapInfo.ss.LD(l).strPartFileName = FileName;
				}
			}
			Lang = LocalLRS.Lang;
			// Temporary category: the document is added so DB_Load_Defaults can load defaults,
			// then removed. STDcat.Defaults is used below to flag default values.
			Category STDcat = new Category();
			STDcat.ID = this.ID_Cat;
			STDcat.Add(this);
			STDcat.DB_Load_Defaults();
			STDcat.Delete(this.ID);

			int index = 0;
			PropertyDataSet.PartRow partrow = null;
			foreach (PropValTwin itemprop in Properties)
			{
				// Only SMAP, SMAPVAR and PROP_PARM properties are matched to a stream property
				// index; other classes leave index at -1 and are skipped.
				index = -1;
				switch (itemprop.SmapTyp)
				{
					case PROP_CLASS.SMAP:
					case PROP_CLASS.SMAPVAR:
					case PROP_CLASS.PROP_PARM:

						//search sotred index smaller chance of mestmatch
						for (int index2 = 0; index2 <= smapInfo.pm.pds.Type.Count - 1; index2++)
						{
							// GUID match first, ignoring the empty GUID; if several type rows
							// match, the last one wins.
							if (smapInfo.pm.pds.Type[index2].guidProp == itemprop.GUIDprop && itemprop.GUIDprop != Guids.EMPTY_GUID)
							{
								index = smapInfo.pm.pds.Type[index2].iProp;
							}
						}

						// Without a GUID match, the property name is compared against the language
						// rows, and the last match wins again.
						if (index == -1)
						{
							//search overall
							for (int index2 = 0; index2 <= smapInfo.pm.pds.Lang.Count - 1; index2++)
							{
								if (smapInfo.pm.pds.Lang[index2].strName == itemprop.Name)
								{
									index = smapInfo.pm.pds.Lang[index2].iProp;
								}
							}
						}
						if (index != -1)
						{
							// Writes value slot 0. When the category defaults hold this document
							// and property pair, the part row is flagged bIsDef.
							smapInfo.pm.AddVal(0, index, 0, itemprop.numVal[0], itemprop.strVal, itemprop.ValFormat);
							foreach (I_Value Dv in STDcat.Defaults)
							{
								if (Dv.ID_Doc == this.ID & Dv.ID_Prop == itemprop.Id_prop)
								{
									partrow = smapInfo.pm.pds.Part.FindByiPropiPart(index, 0);
									if ((partrow != null))
										partrow.bIsDef = true;
								}
							}

							// PROP_PARM also carries a second value, written to slot 1 from
							// numVal[1].
							if (itemprop.SmapTyp == PROP_CLASS.PROP_PARM)
							{
								smapInfo.pm.AddVal(0, index, 1, itemprop.numVal[1], itemprop.strVal, itemprop.ValFormat);
							}
						}
						break;
				}
			}

			return smapInfo;
		}

		/// <summary>
		/// Reads the default-language part name from the database; a "#" result or any exception
		/// falls back to PartName.
		/// </summary>
		public string GetDefaultLangPartName()
		{
			try
			{
				string Result = DBProp.GetDefLngPArtname(ID);
				if (Result == "#")
				{
					Result = PartName;
				}
				return Result;
			}
			catch (Exception EX)
			{
				return PartName;
			}
		}

		/// <summary>
		/// When the OriginDoc custom property has a value, a new UserDocument is passed by ref to
		/// the latest-revision lookup. That same instance is what gets returned.
		/// </summary>
		public override DBDocument ReregActDoc
		{
			get
			{
				I_SMAPDocument tempRvDoc;
				UserDocument ud = new UserDocument();
				tempRvDoc = ud;
				int id = 0;
				if (this.Properties.HasCustom("OriginDoc", ref id) == PropMan.HAS_CUSTOM.HasValue)
				{
					DBDoc.rvGetLatestRevisionORIG(this.Properties[id].StrVal, ref tempRvDoc);
				}
				return ud;
			}
		}

		public override string DisplayRevision()
		{
			return DISPLAY_NONE;
		}

		public virtual string DisplayVersion()
		{
			return GUIDVer.Version.ToString();
		}

		/// <summary>
		/// For StreamCreated documents, builds the path that generation would target. It applies
		/// the same suffix setting and generating-folder redirection, but takes the version from
		/// GUIDVer. Other statuses use the base path.
		/// </summary>
		public override string DisplayPath()
		{
			if (this.StatusID == STATUS.StreamCreated)
			{
				string v = "_v" + this.DisplayVersion();
				string fileNameWE = this.FileNameWE;
				if (fileNameWE.EndsWith(v) & !Settings.AddVersionSuffix)
				{
					fileNameWE = fileNameWE.Substring(0, FileNameWE.Length - v.Length);
				}
				else if (!fileNameWE.EndsWith(v) & Settings.AddVersionSuffix)
				{
					fileNameWE += v;
				}

				var genPath = FileServer.BuildPath(FileServer.GetParentFolderName(FilePath), FileServer.AddExtension(fileNameWE, Extension));
				return GetUpdatedGenerationPath(genPath);
			}
			else
			{
				return base.DisplayPath();
			}

		}

		protected override void ResolveGUIDfromCustProp()
		{
		}

		/// <summary>
		/// Returns whether the record should be written. An ID change always writes. Without an ID,
		/// the ID is looked up by file path, and the stored copy is reloaded to compare status and
		/// times.
		/// </summary>
		protected override bool DB_Update()
		{
            if (IDchange)
            {
				return true;
            }
			if (ID <= 0)
			{
				int tempID = DBDoc.Get_DocID_By_FilePath(FilePath);
				if (tempID > 0)
					ID = tempID;
			}
			if (ID > -1)
			{
				StdDocument doc = new StdDocument(ID);
				// Stored MissingSource: an existing output file turns the status into Updated and
				// the checks continue. Otherwise there is no write; if the source is present,
				// StreamCreated is persisted first and listeners are notified.
				if (doc.StatusID == STATUS.MissingSource)
				{
					if (doc.FileExists())
					{
						StatusID = STATUS.Updated;
					}
					else
					{
						//derive is source changed
						if (FileServer.FileExists(SourceFP))
						{
							StatusID = STATUS.StreamCreated;
							DBDoc.UpdateStatus(ID, Convert.ToInt32(StatusID));
							OnDataChange(new EventArgs());
							AlleVia.SMAP.Base.DB.DBDoc.onDocUpdated(this);
							return false;
						}
						return false;
					}
				}

				// Stored Updated but the output file is gone: the status drops to StreamCreated,
				// or to MissingSource when SourceFP is "#". The change is logged, persisted
				// directly and announced, and the regular write is skipped.
				if (!doc.FileExists() & doc.StatusID == STATUS.Updated)
				{
					if (SourceFP != "#")
					{
						StatusID = STATUS.StreamCreated;
					}
					else
					{
						StatusID = STATUS.MissingSource;
					}
					Log.LogInformation(FriendlyPath(), StatusResolver.GetStatus(STATUS.Updated) + " >> " + StatusResolver.GetStatus(StatusID));
					DBDoc.UpdateStatus(ID, Convert.ToInt32(StatusID));
					OnDataChange(new EventArgs());
					AlleVia.SMAP.Base.DB.DBDoc.onDocUpdated(this);
					return false;
				}
				if (ID > 0)
				{
					//compare LastChange time for updated files
					if (-1 == LastModified | StatusID != STATUS.StreamCreated)
					{
						// The modification time is read again from the file when it is unset (-1)
						// or when the status is not StreamCreated.
						LoadLastModifiedFromFile();
					}

					// A difference below 15000000 from the stored value counts as unchanged, so
					// nothing is written.
					if (System.Math.Abs((this.LastModified - doc.LastModified)) < 15000000.0)
					{
						return false;
					}
				}
				// Once database property definitions are loaded, both load flags and the property
				// list are cleared before the write goes ahead.
				if (m_dbPropsDefLoaded == true)
				{
					m_FilePropsloaded = false;
					m_dbPropsDefLoaded = false;
					Properties.Clear();
				}
				return true;
			}
			else
			{
				return true;
			}
		}

		/// <summary>
		/// Returns the first document found for the GUID, or null. The ID constructor has already
		/// read the record and its values, and they are read once more here.
		/// </summary>
		public static new StdDocument DB_GetDOCByGUID(string guidD)
		{
			int[] retVal = null;
			retVal = DBDoc.Get_DocIDs_By_GUID(guidD);
			if (retVal != null && retVal.Length > 0)
			{
				StdDocument doc = new StdDocument(retVal[0]);
				doc.DB_Read(doc.ID);
				doc.DB_ReadPropVals(true);
				return doc;
			}
			return null;
		}


		[Obsolete("using PARTNAME & FILENAME to identify a document is not supported anymore from parts of version 6.5. Use std_GUIDVerID instead.")]
		public static StdDocument DB_GetDOCByPartnameFilename(string xPartname, string xFilenameWE)
		{
#pragma warning disable 0618
			DataTable doc_ids = null;
			doc_ids = DBDoc.std_PartNameVerID(xPartname, xFilenameWE);
			if (doc_ids != null && doc_ids.Rows.Count > 0)
			{
				StdDocument doc = new StdDocument(Convert.ToInt32(doc_ids.Rows[0][0]));
				doc.DB_Read(doc.ID);
				doc.DB_ReadPropVals(true);
				return doc;
			}
			return null;
#pragma warning restore 0618
		}

		/// <summary>
		/// Same lookup, but it returns the row whose version column equals ver.ToInteger(), or null
		/// when no row matches.
		/// </summary>
		[Obsolete("using PARTNAME & FILENAME to identify a document is not supported anymore from parts of version 6.5. Use std_GUIDVerID instead.")]
		public static StdDocument DB_GetDOCByPartnameFilename(string xPartname, string xFilenameWE, AlleVia.Common.SmapVersion ver)
		{
#pragma warning disable 0618
			DataTable doc_ids = null;
			doc_ids = DBDoc.std_PartNameVerID(xPartname, xFilenameWE);
			if (doc_ids != null && doc_ids.Rows.Count > 0)
			{
				for (int i = 0; i <= doc_ids.Rows.Count - 1; i++)
				{
					if (System.Convert.ToInt32(doc_ids.Rows[i]["version"]) == ver.ToInteger())
					{
						StdDocument doc = new StdDocument(Convert.ToInt32(doc_ids.Rows[i][0]));
						doc.DB_Read(doc.ID);
						doc.DB_ReadPropVals(true);
						return doc;
					}
				}
			}
			return null;
#pragma warning restore 0618
		}

		/// <summary>
		/// Reads a stream file into a temporary category and returns the entry keyed by path, cast
		/// to StdDocument. Any exception, including a failed cast, gives null.
		/// </summary>
		public static StdDocument GetStdDocFromStream(string path)
		{
			try
			{
				Category SDef = new Category();
				bool bTemp = false;
				SDef.ReadSmapInfo(path, ref bTemp, true, true);
				return (StdDocument)SDef[path];
			}
			catch (Exception ex)
			{
			}
			return null;
		}

		/// <summary>
		/// A NCFCannotResolveException from the base is rethrown as a new instance of the same
		/// type, so callers see the exception without the base call's stack.
		/// </summary>
		protected override void ResolveNCF(string val)
		{
			try
			{
				base.ResolveNCF(val);
			}
			catch (FileDocument.NCFCannotResolveException)
			{
				throw new FileDocument.NCFCannotResolveException();
			}
		}

	}

}
