/*
 * Models a file on disk whose properties and links are read and written through the CAD manager in
 * Cad.CadServer.CADMan, with file operations going through FileServer. A file whose extension the
 * CAD manager does not support is handled as a LNK_/DAT_ pair: the FilePath setter sets m_NCF and
 * ResolveNCF pairs the LNK_ file kept in FilePath with a DAT_ file of the same base name, whose
 * name sits in the DisplayFileName row. The Display* methods, Copy, Move and Delete act on both
 * files of such a pair. Link reading fills Links and InterPLinks and can recurse through other
 * documents, raising the static MissingLink and ShatteredLink events so a subscriber can abort.
 * Most operations do nothing or return false while m_CadActDoc is set.
 */
using System;
using AlleVia.SMAP.Base;
using AlleVia.Common.Streams;
using Cad = AlleVia.SMAP.Base.Cad;
namespace AlleVia.SMAP.Document
{
	public class FileDocument : Document, I_LinkHolder
	{
		//NCF implementation
		public static string NCFLink = FileServer.BuildPath(System.IO.Directory.GetParent(System.Reflection.Assembly.GetExecutingAssembly().Location).FullName, Cad.CadServer.CADMan.LNKTemplate);
		public const string NCFExt = "smp";
		public const string NCFSTDExt = "smap";
		public const string LNKPrefix = "LNK_";
		public const string DATPrefix = "DAT_";
		protected bool m_NCF;
		protected string m_NCFdisplayPath;
		private bool m_NCFLinkValid = true;
		private bool m_NCFDatvalid = true;
		private bool m_NCFSupported = true;


		protected bool m_FilePropsloaded = false;
		protected bool m_IsSubOcc = false;
		protected bool m_IsShapeTube = false;
		protected bool m_LinksLoadedMain = false;
		protected bool m_LinksLoadedAll = false;
		/// <summary>
		/// Backing store for Links, created lazily by the Links getter.
		/// </summary>
		protected I_LinkArray ad = default(I_LinkArray);
		protected I_LinkArray m_InterPLinks = default(I_LinkArray);


		public FileDocument(string aFilePath) : base(aFilePath) { }
		public FileDocument(string aFilePath, I_PropArray PropDef) : base(aFilePath, PropDef) { }
		public FileDocument(I_PropArray PropDef) : base(ref PropDef) { }
		/// <summary>
		/// The sentinel literal is compared again in the FilePath setter and in CAD_Place, so a
		/// document built here skips link resolution and cannot be placed.
		/// </summary>
		public FileDocument() : base("@#$%^&\\\\\\\\\\$%//") { }



		#region NCF section
		public bool IsLink()
		{
			return this.m_NCF;
		}
		public bool NCF_IsLinkValid()
        {
			return this.m_NCFLinkValid;
        }
		public bool NCF_IsDATValid()
        {
			return this.m_NCFDatvalid;
        }
		public bool NCF_IsFilenameSupported()
        {
			return this.m_NCFSupported;
        }
		/// <summary>
		/// The prefix test ignores case; a name without DAT_ gives null, and a null name throws.
		/// The DAT_ prefix is cut from the result of ChangeExtension and LNK_ is put in front, so a
		/// result of "DAT_pump.smp" yields "LNK_pump.smp".
		/// </summary>
		public static string NCF_GetLinkName(string datname)
        {
			if(!datname.StartsWith(DATPrefix, StringComparison.InvariantCultureIgnoreCase))
            {
				return null;
            }
			else
            {
				return LNKPrefix + FileServer.ChangeExtension(datname, NCFExt).Substring(DATPrefix.Length);
            }
        }
		public override string FilePath { get => base.FilePath;
			set
			{
				base.FilePath = value;

				// For the sentinel path m_NCF keeps its previous value, because the reset below is
				// not reached.
				if ((FilePath=="@#$%^&\\\\\\\\\\$%//"))
				{
					return;
				}
				// Reset on every real assignment so an earlier pair state never carries over to a
				// new path; an empty value leaves the document as a plain file.
				this.m_NCF = false;
				if (string.IsNullOrEmpty(value)) { return;}


				if((Cad.CadServer.CADMan.IsExtensionSupported(this.Extension)==false))
				{
					m_NCF = true;
					// During an update the pairing lookup is deferred; EndUpdate only rebuilds the
					// display path from the stored display name, so exceptions from ResolveNCF are
					// thrown only outside updates and then escape from the setter.
					if(!this.m_DuringUpdate)
					{
						this.ResolveNCF(value);
					}
									
				}
			} 
		}
		public override int ID { get => base.ID; set => base.ID = value; }

		/// <summary>
		/// For a LNK_ file with the NCF extension, searches its folder for "DAT_&lt;name&gt;.*" and
		/// stores the first hit as the display name, e.g. LNK_pump.smp finds DAT_pump.*. A DAT_
		/// file is checked against a matching LNK_ file instead. Any other name unmarks the NCF
		/// extension case or throws with m_NCFSupported cleared.
		/// </summary>
		protected virtual void ResolveNCF(string val)
		{
			string path = FileServer.GetParentFolderName(val);
			string[] result = null; 
			//resolve link
			if (this.Extension.ToUpper() == NCFExt.ToUpper())
			{
				if (this.FileNameWE.StartsWith(LNKPrefix))
				{
					result = FileServer.GetFiles(path, (this.FileNameWE +  ".*").Replace(LNKPrefix,DATPrefix)); 
					//throw exception of dat does not exist
					if (result.Length==0)
					{
						m_NCF = false;
						m_NCFDatvalid = false;
						// m_NCF is cleared before throwing, so the document reads as a plain file
						// afterwards.
						throw new NCFCannotResolveException(val);
					}

					this.m_Row[(int)DOCATTRIB.DisplayFileName] = FileServer.GetFileName(result[0]);
					this.CreateNCFDisplayPath();
				}
				else
				{
					m_NCF = false;
					return;
				}

			}
			//link is a dat - this should not go together with change of file extension scenario !
			else if (this.FileNameWE.StartsWith(DATPrefix))
			{
				//if there is not dat file with an equal name
				result = FileServer.GetFiles(path, (this.FileNameWE + ".*").Replace(DATPrefix, LNKPrefix));
				if (result.Length==0)
				{
					this.m_NCFLinkValid = false;
					// The link is missing; the DAT flag is also cleared when the data file itself
					// is absent, so callers can tell which half is gone.
					if (!FileServer.FileExists(val))
                    {
						m_NCFDatvalid = false;
                    }
					throw new NCFCannotResolveException(val);
					
				}

				//already linked, in case of changing file extension etc, dat and link file must be in same folder
				if (FileServer.FileExists(val))
				{ 
					// Re-enters the FilePath setter with the LNK_ file found, so the document is
					// redirected from the data file to its link file.
					this.FilePath = result[0];
				}
				else
				{
					this.m_NCFDatvalid = false;
				}
				
			}
			else
			{
				this.m_NCFSupported = false;
				throw new NCFCannotResolveException(val);
			}

		}
		/// <summary>
		/// Writes the row and cached name fields directly instead of through the FilePath setter,
		/// so no pairing lookup runs; the path held before is kept as the display path.
		/// </summary>
		protected void ncf_SetDefLink()
		{
			string m_strFilePath = this.FilePath;
			m_Row[(int)DOCATTRIB.filename] = NCFLink;
			this.m_FilenameWE = FileServer.GetFileNameWithoutExtension(Cad.CadServer.CADMan.LNKTemplate);
			this.m_Ext = NCFExt;
			this.m_NCFdisplayPath = m_strFilePath;
		}
		protected void CreateNCFDisplayPath()
		{
			// The data file is taken to sit in the same folder as FilePath.
			this.m_NCFdisplayPath = FileServer.BuildPath(FileServer.GetParentFolderName(this.FilePath) ,m_Row[(int)DOCATTRIB.DisplayFileName].ToString());
		}
		public override string DisplayPath()
		{
			if (!this.m_NCF)
			{
				return this.FilePath;
			}
			else
			{
				return this.m_NCFdisplayPath;
			}
		}
		public virtual string FriendlyPath()
		{
			return FileServer.GetDisplayPath(FilePath);
		}
		/// <summary>
		/// For a pair the extension shown is the data file's, not the LNK_ file's.
		/// </summary>
		public override string DisplayExtension()
		{
			if (this.m_NCF)
			{
				return FileServer.GetExtensionName(this.DisplayPath());
			}
			return base.Extension;
		}
		public override string DisplayFileName()
		{
			if (this.m_NCF)
			{
				return  m_Row[(int)DOCATTRIB.DisplayFileName].ToString();
			}
			return base.FileName;
		}
		public override string DisplayFileNameWE()
		{
			if (this.m_NCF)
			{
				return FileServer.GetFileNameWithoutExtension(m_Row[(int)DOCATTRIB.DisplayFileName].ToString());
			}
			return base.FileNameWE;
		}


		/// <summary>
		/// Rebuilds the display path that the FilePath setter skipped while m_DuringUpdate was set.
		/// </summary>
		public override void EndUpdate()
		{
			base.EndUpdate();
			if (this.m_NCF)
			{
				CreateNCFDisplayPath();
			}
		}
		#endregion

		public bool File_PropsLoaded {  get => m_FilePropsloaded; set => m_FilePropsloaded = value;  }
		public bool IsSubOcc { get => m_IsSubOcc; set => m_IsSubOcc = value; }


		/// <summary>
		/// An active CAD document is reread on every call; a file is read only until a read
		/// succeeds, after which the cached flag short-circuits. Virtual properties are created
		/// only on the file branch.
		/// </summary>
		public virtual bool File_ReadProps(bool bOnlySupported = true, bool bClearProps = true)
		{
			if (this.m_CadActDoc == true)
			{

				//read from cad

				I_PropMan myProps = this.Properties;
				m_FilePropsloaded = Cad.CadServer.CADMan.ReadAllProps(ref myProps, bOnlySupported, bClearProps);

			}
			else if (!m_FilePropsloaded)
			{
				this.m_FilePropsloaded = Cad.CadServer.CADMan.ReadAllProps(this.Properties, this.FilePath, bOnlySupported, bClearProps);
				this.LoadVirtualProps(true);
			}

			return m_FilePropsloaded;
		}
		public void ReloadVirtualProps()
		{
			this.LoadVirtualProps(false);
		}
		protected void LoadLastModifiedFromFile()
        {
			if (FileServer.FileExists(FilePath))
			{
				System.DateTime fc = FileServer.GetFileTime(FilePath, FileServer.FILE_TIME.LastWriteTime);
				// A missing file is marked with -1 instead of a file time.
				this.LastModified = fc.ToFileTimeUtc();
			}
			else
            {
				this.LastModified = -1;
            }
        }
		/// <summary>
		/// Fills virtual slots at VirtualStartPos offsets: 1 name, 2 upper-case extension, 4
		/// creation, 5 last write, 6 last access; slot 3 is left to ResolveUserProperty. With
		/// create the slots are added, otherwise updated through SetVirtual.
		/// </summary>
		protected void LoadVirtualProps(bool create)
		{
			System.DateTime myDate = default(System.DateTime);
			if (create == true)
			{
				//name
				try
				{
					// Failures on a single slot are swallowed so the remaining slots are still
					// filled.
					Properties.Add(new ValueDef(this.DisplayFileName(), 1 + Cache.StdProperties.VirtualStartPos));
				}
				catch
				{
				}
				//ext
				try
				{
					Properties.Add(new ValueDef(this.DisplayExtension().ToUpper(), 2 + Cache.StdProperties.VirtualStartPos));
				}
				catch
				{
				}
				//creation
				myDate = FileServer.GetFileTime(this.FilePath, FileServer.FILE_TIME.CreationTime);
				// Round-tripping through the short date string drops the time of day, so e.g.
				// 14:37 on a day is stored as midnight of that day, converted to a UTC file time
				// string.
				myDate = DateTime.Parse(myDate.ToShortDateString());
				try
				{
					Properties.Add(new ValueDef(myDate.ToFileTimeUtc().ToString(), 4 + Cache.StdProperties.VirtualStartPos));
				}
				catch
				{
				}
				//last visit
				myDate = FileServer.GetFileTime(FilePath, FileServer.FILE_TIME.LastAccessTime);
				myDate = DateTime.Parse(myDate.ToShortDateString());
				try
				{
					Properties.Add(new ValueDef(myDate.ToFileTimeUtc().ToString(), 6 + Cache.StdProperties.VirtualStartPos));
				}
				catch
				{
				}
				//modified
				myDate = FileServer.GetFileTime(this.FilePath, FileServer.FILE_TIME.LastWriteTime);

				// Taken before the date is truncated, so LastModified keeps full precision while
				// the virtual slot holds only the day.
				this.LastModified = myDate.ToFileTimeUtc(); //share lastmodified with virtual

				myDate = DateTime.Parse(myDate.ToShortDateString());
				try
				{
					Properties.Add(new ValueDef(myDate.ToFileTimeUtc().ToString(), 5 + Cache.StdProperties.VirtualStartPos));
				}
				catch
				{
				}
			}
			else
			{

				try
				{
					Properties.SetVirtual(1, this.DisplayFileName());
				}
				catch
				{
				}
				Properties.SetVirtual(2, this.DisplayExtension().ToUpper());

				//creation
				myDate = FileServer.GetFileTime(FilePath, FileServer.FILE_TIME.CreationTime);
				myDate = DateTime.Parse(myDate.ToShortDateString());
				try
				{
					Properties.SetVirtual(4, myDate.ToFileTimeUtc().ToString());
				}
				catch
				{
				}
				//last visit
				myDate = FileServer.GetFileTime(FilePath, FileServer.FILE_TIME.LastAccessTime);
				myDate = DateTime.Parse(myDate.ToShortDateString());
				try
				{
					Properties.SetVirtual(6, myDate.ToFileTimeUtc().ToString());
				}
				catch
				{
				}
				//Last modified
				myDate = FileServer.GetFileTime(this.FilePath, FileServer.FILE_TIME.LastWriteTime);

				this.LastModified = myDate.ToFileTimeUtc(); //share lastmodified with virtual

				myDate = DateTime.Parse(myDate.ToShortDateString());

				try
				{
					Properties.SetVirtual(5, myDate.ToFileTimeUtc().ToString());
				}
				catch
				{
				}

			}



			// Runs after the virtual slots so both paths end with the same GUID and slot 3
			// handling.
			this.ResolveGUIDfromCustProp();
			this.ResolveUserProperty();
		}

		protected virtual void ResolveGUIDfromCustProp()
        {
			// A UserGUID custom property replaces the document's GUIDVer, keeping the current
			// GUIDVer.Version.
			if (Properties.HasCustom("UserGUID"))
			{
				this.GUIDVer = new GUIDVer(Properties.GetCustom("UserGUID"), GUIDVer.Version);
			}
        }
		protected virtual void ResolveUserProperty()
		{
			string userdef = "";
			bool provide = true;
			if (userdef == null || userdef.Length == 0)
			{
				provide = false;
			}

			if (this.Properties.Has(Cache.StdProperties.VirtualStartPos + 3)==false)
			{
				if (provide)
				{
					this.Properties.Add(new ValueDef(userdef, Cache.StdProperties.VirtualStartPos + 3));
				}
			}
			else
			{
				if (provide)
				{
					this.Properties[Cache.StdProperties.VirtualStartPos + 3].StrVal = userdef;
				}
				else
				{
					this.Properties.RemoveVal(Cache.StdProperties.VirtualStartPos + 3);
				}
			}



		}


		/// <summary>
		/// OnBeforeFileWrite is always called, OnAfterFileWrite only when the CAD manager reports
		/// success. A sub-occurrence is written with Overwrite forced to false and the last flag
		/// set, whatever the caller passed.
		/// </summary>
		public virtual bool File_WriteProps(bool Overwrite = true)
		{
			var result = false;

			this.OnBeforeFileWrite(true, false);

			if (this.m_CadActDoc == true)
			{
				result = (Cad.CadServer.CADMan.WriteAllProps(this.Properties, Overwrite));

			}
			else if (this.IsSubOcc)
			{
				result = (Cad.CadServer.CADMan.WriteAllProps(this.FilePath, this.Properties, false, true));
			}
			else
			{
				result = (Cad.CadServer.CADMan.WriteAllProps(this.FilePath, this.Properties, Overwrite, false));

			}
			//File has been Saved (by SMAP)
			if (result)
			{
				this.OnAfterFileWrite();
			}

			return result;
		}

		protected virtual I_DocArray GetNewArray()
		{
			return new FileDocArray();
		}
		protected virtual I_LinkArray GetLinkArray()
		{
			return new LinkArray();
		}
		protected virtual I_DocArray GetNewDPArray()
		{
			return new FileDisplayArray();
		}



		/// <summary>
		/// Returns false without copying for an active CAD document. For a pair, the data file is
		/// copied next to newPath as well.
		/// </summary>
		public bool Copy(string newPath, bool bChangeLoc)
		{
			if (!this.m_CadActDoc)
			{
				PDMCad.CADMaster.CopyFile(this.FilePath, newPath, true, true);
				string fn = FileServer.GetFileNameWithoutExtension(newPath);
				if(this.m_NCF)
				{
					if (fn.StartsWith(LNKPrefix))
                    {
						// 4 is the length of LNKPrefix; e.g. newPath ...\LNK_pump.smp with display
						// extension step gives DAT_pump.step.
						fn = DATPrefix + fn.Substring(4) + "." + this.DisplayExtension();
					}
				
				PDMCad.CADMaster.CopyFile(this.DisplayPath(), FileServer.BuildPath(FileServer.GetParentFolderName(newPath), fn), true, true);
				//copy
				}
				//import
				if (bChangeLoc)
				{
					//root
					this.ID = -1;
					if (m_NCF && fn.StartsWith(DATPrefix))
                    {
						this.m_Row[(int)DOCATTRIB.DisplayFileName]= fn;
                    }
					// Goes through the FilePath setter, so an unsupported extension triggers pair
					// resolution in the new folder.
					this.FilePath = newPath;
					this.LoadVirtualProps(false);
				
				}
				return true;
			}
			else
			{
				return false;
			}
		}
		public bool Move(string newPath, ref string sErrMsg)
		{
			if (!this.m_CadActDoc)
			{
				// Both halves of a pair are checked for locks before either is moved, so a lock
				// never leaves one file moved and the other behind.
				if (FileServer.IsLocked(this.DisplayPath()))
				{
					throw new FileLockedException(this.DisplayPath());
				}
				if (FileServer.IsLocked(this.FilePath))
				{
					throw new FileLockedException(this.FilePath);
				}

				Cad.CadServer.CADMan.im_Move_file(this.FilePath, newPath);
				string fn = FileServer.GetFileNameWithoutExtension(newPath);
				if (this.m_NCF)
				{
					if (fn.StartsWith(LNKPrefix))
                    {
						// The display name is renamed to match the new LNK_ name before GetVal
						// reads it for the data file's target path.
						this.m_Row[(int)DOCATTRIB.DisplayFileName]= DATPrefix + fn.Substring(4) + "." + this.DisplayExtension();
					}
					Cad.CadServer.CADMan.im_Move_file(this.DisplayPath(), FileServer.BuildPath(FileServer.GetParentFolderName(newPath), Convert.ToString(GetVal(DOCATTRIB.DisplayFileName))));
				}
				// Set only after both files are in place so pair resolution finds them.
				this.FilePath = newPath;
				this.LoadVirtualProps(false);
				

				return true;
			}
			else
			{
				// The message template is filled with the display path of the open document.
				sErrMsg = string.Format(LocalLRS.GetStr("strCADActOpenUnsaved"), this.DisplayPath());
				return false;
			}
		}
		public bool Delete()
		{
			if (!this.m_CadActDoc)
			{
				// The main file goes first; for a pair the data file at the display path follows.
				Cad.CadServer.CADMan.deleteFile(this.FilePath);
				if(this.m_NCF)
                {
					FileServer.DeleteFile(this.DisplayPath(), true);
				}
				return true;
			}
			else
			{
				return false;
			}
		}



		#region smap dokument uchovavaj linku na base document
		public I_LinkArray Links
		{
			get
			{
				// A freshly created array resets both loaded flags so cached link counts are not
				// trusted.
				if (this.ad == null)
				{
					this.ad = GetLinkArray();
					this.m_LinksLoadedAll = false;
					this.m_LinksLoadedMain = false;

				}
				return this.ad;
			}
		}

		public I_LinkArray InterPLinks
		{
			get
			{
				if (this.m_InterPLinks == null)
				{
					this.m_InterPLinks = this.GetLinkArray();
				}
				return this.m_InterPLinks;
			}
		}

		public delegate void MissingLinkEventHandler(I_Document d, string missing, ref bool Abort, string text);

		/// <summary>
		/// Static, so every subscriber is told about every document; a handler sets Abort to stop
		/// the read in progress.
		/// </summary>
		public static event MissingLinkEventHandler MissingLink;
		protected void OnMissingLink(I_Document d, string missing, ref bool Abort, string text = "")
		{
			var handler = MissingLink;
			if (handler != null)
			{
				handler(d, missing, ref Abort, text);
			}
		}

		public delegate void ShatteredLinkEventHandler(I_Document d, ref bool Abort);
		public static event ShatteredLinkEventHandler ShatteredLink;
		protected void OnShatteredLink(I_Document d, ref bool Abort)
		{
			var handler = ShatteredLink;
			if (handler != null)
			{
				handler(d, ref Abort);
			}
		}



		/// <summary>
		/// Returns 0 for an unsupported display extension, an active CAD document, an abort after a
		/// shattered link, or a missing linked file; a cached count when already loaded.
		/// m_LinksLoadedMain is set only after all checks pass, so a failed read is retried on the
		/// next call.
		/// </summary>
		public int File_ReadMainLinks(bool bUseAbsolutePath = false)
		{
			int rtFileReadMainLinks = 0;
			if(!Cad.CadServer.CADMan.IsExtensionSupported(this.DisplayExtension()))
            {
				return rtFileReadMainLinks;
            }

			if (m_LinksLoadedMain)
			{
				return this.Links.Count();
			}

			// Both arrays are emptied before rvmGetMainLinks receives this document, so a reread
			// does not keep stale entries.
			this.Links.Clear();
			this.InterPLinks.Clear();
			if (!(this.m_CadActDoc))
			{


				
				bool bShattered = false, bMissing = false;
				Cad.CadServer.CADMan.rvmGetMainLinks(this, false, bUseAbsolutePath, null, ref  bShattered, ref bMissing);
				if (bShattered)
				{
					var bAbort = false;
					OnShatteredLink(this, ref bAbort);
					if (bAbort)
                    {
						return rtFileReadMainLinks;
                    }
				}
				if (this.ChecklnkExist(Links))
				{
					return rtFileReadMainLinks;
				}
				if (this.ChecklnkExist(InterPLinks))
				{
					return rtFileReadMainLinks;
				}
				this.m_LinksLoadedMain = true;
				return this.Links.Count();
			}

			return 0;
		}


		/// <summary>
		/// Raises MissingLink for each linked document whose display path does not exist and
		/// returns true only if a handler aborts; missing files without an abort are passed over.
		/// The array must be a LinkArray or the cast throws.
		/// </summary>
		public bool ChecklnkExist(I_LinkArray il)
		{
			bool bAbort = false;
			foreach (I_DocDisplay v in (LinkArray)il)
			{
				if (!FileServer.FileExists(v.DisplayPath()))
				{
					OnMissingLink(this, v.DisplayPath(), ref bAbort);
					if (bAbort) { return true; }
				}
			}
			return false;
		}
		/// <summary>
		/// Reads this document's links, then walks into every linked document found in
		/// GlobaImportColl. mainAsmColl holds the FilePaths already walked, so each document is
		/// read once and cycles end. A missing linked file sets bAbort, which the caller sees
		/// through the ref.
		/// </summary>
		public void File_ReadAllLinks(ref I_DocArray GlobaImportColl, System.Collections.Specialized.StringCollection mainAsmColl, ref bool bAbort, bool bForceRead, bool UseDisplayP)
		{
			if (!Cad.CadServer.CADMan.IsExtensionSupported(this.DisplayExtension()))
			{
				return;
			}
			if (!(this.m_CadActDoc))
			{
				// With bForceRead the cached state is ignored and the whole tree is read again.
				if ((this.m_LinksLoadedAll) & !(bForceRead))
				{
					return;
				}

				
				this.Links.Clear();
				this.InterPLinks.Clear();

				bool bShattered = false, bMissinUnknownLink = false;
				Cad.CadServer.CADMan.rvmGetMainLinks(this, false, false, GlobaImportColl, ref bShattered, ref bMissinUnknownLink);
				if (bShattered)
				{
					OnShatteredLink(this, ref bAbort);
					if (bAbort) { return; }
				}

				//one of the components (skel / root / pipework component) does not exist
				if (this.ChecklnkExist(this.Links))
				{
					bAbort = true;
					return;
				}
				if (this.ChecklnkExist(this.InterPLinks))
				{
					bAbort = true;
					return;
				}
				// Marked before recursing so a nested visit back to this document returns the
				// cached count.
				this.m_LinksLoadedMain = true;
				this.fr_ReadLinkedLinks(this.Links, GlobaImportColl, ref bAbort, bForceRead, mainAsmColl, UseDisplayP);
				this.fr_ReadLinkedLinks(this.InterPLinks, GlobaImportColl, ref bAbort, bForceRead, mainAsmColl, UseDisplayP);

				this.m_LinksLoadedAll = true;
			}
		}


		public void File_ReadAllLinks(ref I_DocArray GlobaImportColl, bool bForceRead = false)
		{
			bool bAbort = false;
			// Starts a walk with an empty visited set and file paths, not display paths, as lookup
			// keys.
			File_ReadAllLinks(ref GlobaImportColl, new System.Collections.Specialized.StringCollection(), ref bAbort, bForceRead, false);
		}
		/// <summary>
		/// Seeds the lookup collection with this document alone and looks linked documents up by
		/// display path. Failures here return silently, with no abort flag for the caller.
		/// </summary>
		public void File_ReadAllLinks(bool bForceRead = false)
		{
			if (!Cad.CadServer.CADMan.IsExtensionSupported(this.DisplayExtension()))
			{
				return;
			}
			if (!(this.m_CadActDoc))
			{
				if (this.m_LinksLoadedAll & !(bForceRead))
				{
					return;
				}

				
				this.Links.Clear();
				this.InterPLinks.Clear();

				I_DocArray mainDocsColl = GetNewDPArray();
				mainDocsColl.Add(this);
				System.Collections.Specialized.StringCollection mainAsmColl = new System.Collections.Specialized.StringCollection();
				bool bAbort = false;

				bool bShattered = false, bMissinUnknownLink = false;
				Cad.CadServer.CADMan.rvmGetMainLinks(this, false, false, mainDocsColl, ref bShattered, ref bMissinUnknownLink);
				if (bShattered)
				{
					OnShatteredLink(this, ref bAbort);
					if (bAbort) { return; }
				}

				// one of the components (skel / root / pipework component) does not exist
				if (this.ChecklnkExist(this.Links))
				{
					return;// error
				}
				if (this.ChecklnkExist(this.InterPLinks))
				{
					return;// error
				}
				this.m_LinksLoadedMain = true;
				this.fr_ReadLinkedLinks(this.Links, mainDocsColl, ref bAbort, bForceRead, mainAsmColl, true);
				this.fr_ReadLinkedLinks(this.InterPLinks, mainDocsColl, ref bAbort, bForceRead, mainAsmColl, true);

				this.m_LinksLoadedAll = true;
			}
		}



		/// <summary>
		/// The indexer of GlobaImportColl is keyed by display path or file path according to
		/// bUseDisplayP, and the entry found must be a FileDocument or the cast throws.
		/// </summary>
		private void fr_ReadLinkedLinks(I_LinkArray iL, I_DocArray GlobaImportColl, ref bool bAbort, bool bforceread, System.Collections.Specialized.StringCollection mainAsmColl, bool bUseDisplayP)
		{
			FileDocument m_CADoc = null;
			string path = null;
			for (int i = 0; i <= iL.Count() - 1; i++)
			{
				if (bUseDisplayP)
					path = ((I_DocDisplay)iL[i]).DisplayPath();
				else
					path = iL[i].FilePath;

				m_CADoc = (FileDocument)((I_DocEnumerable)GlobaImportColl)[path];

				// Recording the path before recursing is what stops a document that links back to
				// an ancestor from being walked again.
				if (!mainAsmColl.Contains(m_CADoc.FilePath))
				{
					mainAsmColl.Add(m_CADoc.FilePath);
					m_CADoc.File_ReadAllLinks(ref GlobaImportColl, mainAsmColl, ref bAbort, bforceread, bUseDisplayP);
					if (bAbort) { return; }
				}
			}

		}


		/// <summary>
		/// Skipped for an active CAD document; the write is bracketed by OnBeforeFileWrite with
		/// docChanged false and OnAfterFileWrite.
		/// </summary>
		public void File_WriteLink(int iLink, string oldLinkName, bool linksChanged = true)
		{
			if (!(this.m_CadActDoc))
			{
				this.OnBeforeFileWrite(false, linksChanged);

				Cad.CadServer.CADMan.rvmSaveLink(this, iLink, oldLinkName);

				this.OnAfterFileWrite();
			}
		}
		public void File_WriteMainLinks(bool createRM = false, bool linksChanged = true)
		{

			// With both arrays empty nothing is saved and neither write hook is called.
			if (Links.Count() == 0 & InterPLinks.Count() == 0)
			{
				return;
			}
			if (!(m_CadActDoc))
			{
				// createRM brackets the save with rvmStartRMApp and rvmStopRMApp.
				if (createRM)
				{
					Cad.CadServer.CADMan.rvmStartRMApp();
				}
				//File has been saved
				this.OnBeforeFileWrite(false, linksChanged);
				Cad.CadServer.CADMan.rvmSaveMainLinks(this);
				this.OnAfterFileWrite();
				if (createRM)
				{
					Cad.CadServer.CADMan.rvmStopRMApp();
				}
			}
		}
		protected virtual void OnBeforeFileWrite(bool docChanged, bool linksChanged)
		{
			//we are going to save the file now
		}
		protected virtual void OnAfterFileWrite()
		{
			//File saved
		}
		#endregion
		/// <summary>
		/// Returns false for the sentinel path or for a status equal to AccessRight.NONE; otherwise
		/// success means Pf_Place left the error at NONE.
		/// </summary>
		public bool CAD_Place(bool embed, bool simplify)
		{
			if (this.FilePath == "@#$%^&\\\\\\\\\\$%//")
				return false;

			if ((int)this.StatusID == (int)AlleVia.SMAP.Base.Unicad.AccessRight.NONE)
				return false;

			AlleVia.SMAP.Base.Unicad.UNICAD_ADD_DOCUMENT_ERRORS err = default(AlleVia.SMAP.Base.Unicad.UNICAD_ADD_DOCUMENT_ERRORS);
			Cad.CadServer.CADMan.Pf_Place(FilePath, embed, simplify, Settings.SMAPFolder, ref err);
			return err == AlleVia.SMAP.Base.Unicad.UNICAD_ADD_DOCUMENT_ERRORS.NONE;
		}
		public class CannotReadPropertiesException : Common.MultiLangException
		{
			public CannotReadPropertiesException()
			{
			}
		}


		public class NCFCannotResolveException : Common.MultiLangException
		{
			public NCFCannotResolveException(string file) : base(file)
            {
            }
			public NCFCannotResolveException()
			{
			}
        }
		public enum PowerPipType
		{
			None=-1,
			PTDocument = 0,
			PTAuxTube = 1,
			PTTube = 2,
			PTShapeTube = 3,
			PTInsulation = 4,
			PTFitting = 5
		}
		public const string strPipType = "PowerPipType";

		/// <summary>
		/// Parses the custom property as an integer: "2" gives PTTube, while an absent property,
		/// text that is not a number, or an undefined number such as 9 gives None.
		/// </summary>
		public PowerPipType PipType
        {

			get {
				int idx = 0;
				
				if (Properties.HasCustom(strPipType, ref idx) != PropMan.HAS_CUSTOM.HasValue)
					return PowerPipType.None;

				int cadPipType = 0;
				if (!(int.TryParse(Properties[idx].Value, out cadPipType )))
				{
					return PowerPipType.None;
				}

				if (Enum.IsDefined(typeof(PowerPipType), cadPipType))
                {
					return (PowerPipType)cadPipType;
				}
				else
                {
					return PowerPipType.None; 
                }
            }
        }
		/// <summary>
		/// For a pair both the link and the data file must exist; for a plain file DisplayPath is
		/// FilePath, so the same file is checked twice.
		/// </summary>
		public bool FileExists() { return FileServer.FileExists(this.FilePath) && FileServer.FileExists(this.DisplayPath()); }
		public bool CanMoveWorkflow
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// True as soon as one property is of class SMAPVAR; every item in Properties is cast to
		/// PropValTwin.
		/// </summary>
		public bool HasVariant
		{
			get
			{
				foreach (PropValTwin prop in this.Properties)
				{
					if (prop.SmapTyp == PROP_CLASS.SMAPVAR)
						return true;
				}
				return false;
			}
		}


	}
}
