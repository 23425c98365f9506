using System;
using AlleVia.Common;
using AlleVia.SMAP.Base;
using System.Windows.Forms;
using System.IO;

using AlleVia.SMAP.Document;
using AlleVia.SMAP.Base.DB;


namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>
	/// PF modes (PDM.PFS.App and RU.RTM.PF.App).
	/// Factory to define difference of the modes 
	/// (the code has some addtitional/excessive checks to be more strict when switching between different builds)
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public abstract class PFmode
	{
		/// <summary>
		/// PF-Admin is enabled. Build and PF settings allow World Search/local queries
		/// </summary>
		public abstract bool allowQuery();
		/// <summary>
		/// Actions menu is available
		/// </summary>
		public abstract bool allowActions();
		/// <summary>
		/// Enable selecting single file and just to run it in CAD using file path properties
		/// </summary>
		public abstract bool allowASMpath();

		/// <summary>
		/// Enable editing from DesignManager (PDM-lite only)
		/// </summary>
		public abstract AlleVia.SMAP.PartEditor.EDIT_MODE partEditMode(AlleVia.SMAP.Document.DBDocument doc);

		/// <summary>
		/// Enable DocMan button
		/// </summary>
		public abstract bool allowDocMan();
		/// <summary>
		/// Enable Export data button
		/// </summary>
		public abstract bool allowExport();
		/// <summary>
		/// Enable Managing panel with DocMan, PartEditor, LinkMan and PropMan shortcuts
		/// </summary>
		public abstract bool allowManagPanel();
		/// <summary>
		/// Enable menu with WF/Sav/Dwx/Dur bookmarks
		/// </summary>
		public abstract bool allowBookmarks();
		/// <summary>
		/// Enable Rev/Var items in Settings
		/// </summary>
		public abstract bool allowRevVer();
		/// <summary>
		/// Enable checking if LOD-models are valid or not
		/// </summary>
		public abstract bool allowCheckOldLinks();
		/// <summary>
		/// Enable Status panel
		/// </summary>
		public abstract bool allowStatus();
		/// <summary>
		/// Allow to manage doccumet saveset/space using CDM
		/// </summary>
		public abstract bool allowSS();
		/// <summary>
		/// Alow to manage projects
		/// </summary>
		public abstract bool allowProjs();

		/// <summary>
		/// Copies document file to the working folder
		/// </summary>
		/// <param name="doc">Document to copy</param>
		/// <returns>New document</returns>
		public abstract AlleVia.SMAP.Document.DBDocument CopyToWF(AlleVia.SMAP.Document.DBDocument doc, 
																  string whereFilePath,
																  bool useIndex);


		/// <summary>
		/// Proposes WorkingFolder path preserving collisions if value specified
		/// </summary>
		public abstract string getCopyPath(string whereFilePath,
										   bool useIndex);
		/// <summary>
		/// Reserve name explicitely if no flag AllowPreserve is not set
		/// </summary>
		/// <param name="templatePath">Template file path</param>
		public abstract void ReserveFileName(string templatePath);
		/// <summary>
		/// Release explicitely resrved name if no flag AllowPreserve is not set
		/// </summary>
		public abstract void UnreserveFileName();

		/// <summary>
		/// This exception is thrown by CopyToWF when the copy fails or the import reports failure.
		/// </summary>
		public class CopyToWFException : MultiLangException
		{
			public CopyToWFException() { }
			public CopyToWFException(string details) : base(details) { }
		}

		/// <summary>
		/// Enable Explorer for choosing folders for copying
		/// </summary>
		public abstract bool allowEditCopyPath();

		/// <summary>
		/// This is the initial check state for the standard constant option in
		/// copy-to-working-folder.
		/// </summary>
		public abstract CheckState cwfStdConstBehavior();

		/// <summary>
		/// Enable variant updating after LOD placed
		/// </summary>
		public abstract void updateVariant(AlleVia.SMAP.Document.DBDocument doc);

		/// <summary>
		/// This is the initial check state for the standard variant option in
		/// copy-to-working-folder.
		/// </summary>
		public abstract CheckState cwfStdVariantBehavior();

		/// <summary>
		/// This is the initial check state for the user option in copy-to-working-folder.
		/// </summary>
		public abstract CheckState cwfUserBehavior();

		/// <summary>
		/// Check part file autoupdate
		/// </summary>
		public abstract void AfterOccPlace(int occIdx, bool allOccs = false);

		/// <summary>
		/// Check part file autoupdate
		/// </summary>
		public abstract void BeforePlace();

		/// <summary>
		/// Check part file autoupdate
		/// </summary>
		public abstract void AfterPlace();
	}

	/// <summary>
	/// PFAmode (Pdm = PDM-Full/Active and RTm = RTM-PF full). PF Administration mode.
	/// </summary>
	public class PFAmode : PFmode
	{
		/// <summary>
		/// An empty string means no name is reserved. CopyToWF, getCopyPath and UnreserveFileName
		/// all test for empty.
		/// </summary>
		private string ReservedFileName = "";

		/// <summary>
		/// PF-Admin is enabled. Build and PF settings allow World Search/local queries
		/// </summary>
		public override bool allowQuery()
		{
			return true;
		}
		/// <summary>
		/// Actions menu is available
		/// </summary>
		public override bool allowActions()
		{
			return true;
		}
		/// <summary>
		/// Disable selecting single file by path
		/// </summary>
		public override bool allowASMpath()
		{
			return false;
		}

		/// <summary>
		/// Enable editing from DesignManager (PDM-lite only)
		/// </summary>
		public override AlleVia.SMAP.PartEditor.EDIT_MODE partEditMode(AlleVia.SMAP.Document.DBDocument doc)
		{
			return AlleVia.SMAP.PartEditor.EDIT_MODE.EDIT_NONE;
		}

		/// <summary>
		/// Enable DocMan button unless the CAD is NX
		/// </summary>
		public override bool allowDocMan()
		{
			return AlleVia.SMAP.Base.Unicad.CADMaster.CADType != AlleVia.Common.Streams.CAD_TYPE.CAD_TYPE_NX;
		}
		/// <summary>
		/// Export in not deprecated
		/// </summary>
		public override bool allowExport()
		{
			return true;
		}

		/// <summary>
		/// Copies document file to the working folder
		/// </summary>
		/// <param name="doc">Document to copy</param>
		/// <returns>New document</returns>
		public override AlleVia.SMAP.Document.DBDocument CopyToWF(AlleVia.SMAP.Document.DBDocument doc, string whereFilePath, bool useIndex)
		{
			string newNamePath = string.Empty;

			try
			{
				// A name is reserved only when none is held. A name left over from an earlier call
				// is reused.
				if (string.IsNullOrEmpty(ReservedFileName))
				{
					ReserveFileName(whereFilePath);
				}

				SmapManagProperties newProps = new SmapManagProperties(FunctionTypes.AddDoc, TemplateSuffixes.Create);

				string oldPath = doc.ViewPath();

				Document.UserDocument newUD = new AlleVia.SMAP.Document.UserDocument(oldPath);
				// The document is imported from the view path of the source under the reserved
				// name. The name is released only on success, so a failed import keeps the
				// reservation.
				if (newUD.Import(newProps, ReservedFileName, true, true, ref newNamePath))
				{
					UnreserveFileName();
					return newUD;
				}
			}
			catch (System.Exception ex)
			{
				// Any exception is rewrapped with its full text. A false import result falls
				// through to the throw below, which carries the path reported by Import.
				throw new CopyToWFException(ex.ToString());
			}
			throw new CopyToWFException(newNamePath);
		}

		/// <summary>
		/// Enable managing panel
		/// </summary>
		public override bool allowManagPanel()
		{
			return true;
		}

		/// <summary>
		/// Proposes WorkingFolder path preserving collisions if value specified
		/// </summary>
		public override string getCopyPath(string whereFilePath,
										   bool useIndex)
		{
			if (string.IsNullOrEmpty(ReservedFileName))
			{
				ReserveFileName(whereFilePath);
			}

			// The target folder is picked from the working folder. When UseNumberOfFiles is off, a
			// count of 0 is passed.
			return FileServer.BuildPath(
					FileServer.GetFolderByCount(Settings.WorkingFolder,
												Settings.UseNumberOfFiles ? Convert.ToInt64(Settings.NumberOfFiles) : 0,
												true
						),
					FileServer.AddExtension(ReservedFileName
						, FileServer.GetExtensionName(whereFilePath))
				);
		}

		public override void UnreserveFileName()
		{
			// This does nothing when no name is held, so extra calls are harmless.
			if (String.IsNullOrEmpty(ReservedFileName)) return;
			DBDoc.ReleaseFilename(ReservedFileName);
			ReservedFileName = "";
		}

		/// <summary>
		/// Reserve name explicitely if no flag AllowPreserve is not set
		/// </summary>
		/// <param name="templatePath">Template file path</param>
		public override void ReserveFileName(string templatePath)
		{
			// In this mode reserving only clears the held name. No name is requested here.
			ReservedFileName = "";
		}

		/// <summary>
		/// Enable Explorer for choosing folders for copying
		/// </summary>
		public override bool allowEditCopyPath()
		{
			return false;
		}

		public override CheckState cwfStdConstBehavior()
		{
			// Managed platforms start unchecked. Others start in the indeterminate state.
			return Settings.ManagedPlatform ? CheckState.Unchecked : CheckState.Indeterminate;
		}

		public override CheckState cwfStdVariantBehavior()
		{
			return CheckState.Checked;
		}

		public override CheckState cwfUserBehavior()
		{
			return CheckState.Unchecked;
		}

		/// <summary>
		/// Enable add and change top modes of Bookmarks menu
		/// </summary>
		public override bool allowBookmarks()
		{
			return true;
		}

		/// <summary>
		/// Enable Rev/Var flag
		/// </summary>
		public override bool allowRevVer()
		{
			return true;
		}

		/// <summary>
		/// Synchronizes the document after it is placed
		/// </summary>
		public override void updateVariant(AlleVia.SMAP.Document.DBDocument doc)
		{
			doc.Synchronize();
		}

		/// <summary>
		/// Check part links after document placed (valid when disconnect parts but has limited sence)
		/// </summary>
		public override bool allowCheckOldLinks()
		{
			return true;
		}

		/// <summary>
		/// Check Constant/Variant status (valid when disconnect parts)
		/// </summary>
		public override bool allowStatus()
		{
			return true;
		}

		/// <summary>
		/// Check part file autoupdate
		/// </summary>
		public override void AfterOccPlace(int occIdx, bool allOccs = false)
		{
			;
		}

		/// <summary>
		/// Check part file autoupdate
		/// </summary>
		public override void AfterPlace()
		{
			;
		}

		/// <summary>
		/// Check part file autoupdate
		/// </summary>
		public override void BeforePlace()
		{
			;
		}

		/// <summary>
		/// Allow to manage doccumet saveset/space using CDM
		/// </summary>
		public override bool allowSS()
		{
			return true;
		}

		/// <summary>
		/// Alow to manage projects
		/// </summary>
		public override bool allowProjs()
		{
			return true;
		}
	}

	/// <summary>
	/// PFSmode (Pds = PDM-Small/Passive, i.e. PDM-Lite). PF operational mode.
	/// </summary>
	public class PFSmode : PFAmode
	{
		/// <summary>
		/// Enable selecting single file by path unless the platform is managed
		/// </summary>
		public override bool allowASMpath()
		{
			// On a managed platform files cannot be picked by path.
			return !Settings.ManagedPlatform;
		}

		/// <summary>
		/// Enable editing from DesignManager (PDM-lite only)
		/// </summary>
		public override AlleVia.SMAP.PartEditor.EDIT_MODE partEditMode(AlleVia.SMAP.Document.DBDocument doc)
		{
			// Constant documents cannot be edited. All other statuses allow both create and
			// overwrite.
			return doc.StatusID == STATUS.STATUS_CONSTANT
				? AlleVia.SMAP.PartEditor.EDIT_MODE.EDIT_NONE
				: AlleVia.SMAP.PartEditor.EDIT_MODE.EDIT_ALL;
		}

		/// <summary>
		/// Copies document file to the given path
		/// </summary>
		/// <param name="doc">Document to copy</param>
		/// <returns>New document</returns>
		public override AlleVia.SMAP.Document.DBDocument CopyToWF(AlleVia.SMAP.Document.DBDocument doc, string whereFilePath, bool useIndex)
		{
			
			// On a managed platform the index flag is always set. Otherwise it follows the same
			// part-file and overwrite-mode rule as getCopyPath. This method does not read the
			// computed value afterwards.
			if (Settings.ManagedPlatform)
				useIndex = true;
			else
				useIndex = AlleVia.SMAP.Base.PDMCad.CADMaster.GetDocumentType(whereFilePath) != AlleVia.SMAP.Base.Unicad.UNICAD_OBJECT_TYPE.uPART
					&& useIndex | Settings.OverwritePartsMode == Settings.EOverwritePartsMode.RU_OW_Create;

            string newNamePath = whereFilePath;

            // The copy starts as a fresh record read by the source's ID. It is then written to
            // whereFilePath as given, with no unique-name search.
            AlleVia.SMAP.Document.DBDocument newUD = new AlleVia.SMAP.Document.DBDocument();
            newUD.DB_Read(doc.ID);
            
            newUD.Copy(newNamePath, true);
            newUD.File_ReadProps(true, true);
            // The flag is reset to "0" only when the copied file already carries it. Its
            // properties are written back only in that case.
            if (newUD.Properties.HasCustom("SAP_NO_CHECKIN_FLAG"))
            {
                newUD.Properties.SetCustom("SAP_NO_CHECKIN_FLAG", "0");
                newUD.File_WriteProps(true);
            }
            return newUD;
        }
        
		/// <summary>
		/// Disable Managing panel
		/// </summary>
		public override bool allowManagPanel()
		{
			return false;
		}

		/// <summary>
		/// Proposes WorkingFolder path 
		/// </summary>
		public override string getCopyPath(string whereFilePath,
																				bool useIndex)
		{
			if (Settings.ManagedPlatform)
			{
				try
				{
					int nameIndex = 0;
					string prefix, suffix, extension,
						oldPath = FileServer.BuildPath(
							FileServer.GetParentFolderName(whereFilePath),
							FileServer.GetFileNameWithoutExtension(whereFilePath)),
						digits = "";
					prefix = Settings.SeparatorPrefix;
					suffix = Settings.SeparatorSuffix;

					// The extension keeps the file manager's dot string so that oldPath + digits +
					// extension forms a full file name.
					extension = ((BaseFileMan)FileServer.lfm).strDot + FileServer.GetExtensionName(whereFilePath);

					foreach (string file in FileServer.GetFiles(FileServer.GetParentFolderName(whereFilePath),
						FileServer.GetFileNameWithoutExtension(whereFilePath) + "*"))
					{
						try
						{
							// Only a name whose last underscore is followed by a dot yields an
							// index. For example, "name_4.prt" gives 4, so nameIndex becomes 5.
							// Names that do not parse are skipped by the empty catch.
							int oldSepIndex = file.LastIndexOf('_');
							if (oldSepIndex > 0)
							{
								int newSepIndex = file.IndexOf('.', oldSepIndex);
								if (newSepIndex > 0)
								{ //name_1.prt
									int curCrit = Convert.ToInt32(file.Substring(oldSepIndex + 1, newSepIndex - oldSepIndex - 1));

									// nameIndex ends one above the highest parsed index. If no
									// file matches, it stays 0 and the first candidate uses index
									// 0.
									if (nameIndex <= curCrit)
										nameIndex = curCrit + 1;
								}
							}
						}
						catch (Exception)
						{
						}
					}
					digits = prefix + Convert.ToString(nameIndex) + suffix;

					// The scan only proposes a start index. This loop still steps past any name
					// that exists on disk, so the path returned here never names an existing file.
					while (FileServer.FileExists(oldPath + digits + extension))
					{
						nameIndex++;
						digits = prefix + Convert.ToString(nameIndex) + suffix;
					}
					return oldPath + digits + extension;
				}
				catch (Exception)
				{
				}
			}

			// Part files never get an index from this flag. For other types, the caller's flag
			// is ORed with the Create overwrite mode. Because & binds tighter than &&, the
			// right-hand side is (useIndex | mode == Create).
			useIndex = AlleVia.SMAP.Base.PDMCad.CADMaster.GetDocumentType(whereFilePath) != AlleVia.SMAP.Base.Unicad.UNICAD_OBJECT_TYPE.uPART
				&& useIndex | Settings.OverwritePartsMode == Settings.EOverwritePartsMode.RU_OW_Create;
            return FileServer.GetUniqueFileName(whereFilePath
							, Settings.SeparatorPrefix
							, Settings.SeparatorSuffix
							, useIndex || Settings.OverwritePartsMode == Settings.EOverwritePartsMode.RU_OW_Create
							, Settings.ManagedPlatform);
		}

		/// <summary>
		/// Reserve name explicitely
		/// </summary>
		/// <param name="templatePath">Template file path</param>
		public override void ReserveFileName(string templatePath)
		{
		}

		/// <summary>
		/// Release reserved name
		/// </summary>
		public override void UnreserveFileName()
		{
		}

		/// <summary>
		/// Enable Explorer for choosing folders for copying
		/// </summary>
		public override bool allowEditCopyPath()
		{
			return true;
		}

		public override CheckState cwfUserBehavior()
		{
			return CheckState.Indeterminate;
		}

		/// <summary>
		/// Disable Rev/Var flag
		/// </summary>
		public override bool allowRevVer()
		{
			return false;
		}

		/// <summary>
		/// Not copy part properties to doc.
		/// </summary>
		public override void updateVariant(AlleVia.SMAP.Document.DBDocument doc)
		{
			;
		}

		/// <summary>
		/// No checks/updates required, only save links on the item
		/// </summary>
		public override bool allowCheckOldLinks()
		{
			return false;
		}

		/// <summary>
		/// Disable  Constant/Variant status (valid when disconnect parts)
		/// </summary>
		public override bool allowStatus()
		{
			return false;
		}

		/// <summary>
		/// Check part file autoupdate
		/// </summary>
		public override void AfterOccPlace(int occIdx, bool allOccs = false)
		{
			;
		}

		/// <summary>
		/// Check part file autoupdate
		/// </summary>
		public override void AfterPlace()
		{
			;
		}

		/// <summary>
		/// Check part file autoupdate
		/// </summary>
		public override void BeforePlace()
		{
			;
		}

		/// <summary>
		/// Do NOT allow to manage doccumet saveset/space using CDM
		/// </summary>
		public override bool allowSS()
		{
			return false;
		}

		/// <summary>
		/// Do not allow to manage projects
		/// </summary>
		public override bool allowProjs()
		{
			return false;
		}

	}

	/// <summary>
	/// PFRTmode (PCS = PF in RT mode (with full mode features), Pdw = PDM-White). RT mode features.
	/// </summary>
	public class PFRTmode : PFSmode
	{
		/// <summary>
		/// Disable DocMan button
		/// </summary>
		public override bool allowDocMan()
		{
			return false;
		}
		/// <summary>
		/// Disable export filte
		/// </summary>
		public override bool allowExport()
		{
			return false;
		}
		/// <summary>
		/// Disable editing from DesignManager
		/// </summary>
		public override AlleVia.SMAP.PartEditor.EDIT_MODE partEditMode(AlleVia.SMAP.Document.DBDocument doc)
		{
			// All bits are set: -1 cast to the flags enum, with unchecked keeping the conversion
			// legal. This differs from EDIT_NONE in the parent classes.
			return unchecked((AlleVia.SMAP.PartEditor.EDIT_MODE)(-1));
		}
		/// <summary>
		/// But PF-Admin is enabled. Build and PF settings allow World Search/local queries
		/// </summary>
		public override bool allowQuery()
		{
			return true;
		}
		/// <summary>
		/// Enable menu with WF/Sav/Dwx/Dur bookmarks
		/// </summary>
		public override bool allowBookmarks()
		{
			return true;
		}
	}

	/// <summary>
	/// PFRTviewMode (PCV = PF in RT mode with read-only features). RT View only mode features.
	/// </summary>
	public class PFRTviewMode : PFRTmode
	{
		/// <summary>
		/// Disable managing actions
		/// </summary>
		public override bool allowActions()
		{
			return false;
		}
		/// <summary>
		/// Disable selecting single file by path
		/// </summary>
		public override bool allowASMpath()
		{
			return false;
		}
	}
}
