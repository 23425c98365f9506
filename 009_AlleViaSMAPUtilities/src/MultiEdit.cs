/*
 * Lets a user edit properties of many documents in one dialog, then writes the changed values to
 * the documents' files and re-synchronizes them with the database. A caller first runs one of the
 * public RunEditor overloads, which build a DocGroupReport through GetFormSource, show the dialog
 * and turn each edited row into a freshly read document. The caller then passes that array to
 * Update, which writes files (FileWriteProps) and then synchronizes (Synchronize). All steps share
 * the progress list: slot 0 holds the overall step out of ProgressActionCount and slot 1 a
 * per-item counter, and ProgressChanged is raised with the same pea each time.
 */
using AlleVia.Common.Collections;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.SMAP.Utilities
{
	public class MultiEdit : IProgressMarker
	{
		/// <summary>
		/// Total of overall steps: RunEditor reports step 1, FileWriteProps starts at 2 and
		/// increments to 3 and 4, and Synchronize reports 5.
		/// </summary>
		public const int ProgressActionCount = 5;

		/// <summary>
		/// Handed once to pea in the constructor and afterwards only cleared, refilled or indexed,
		/// never reassigned.
		/// </summary>
		protected List<ProgressStatus> progress = new List<ProgressStatus>();
		protected ProgressEventArgs pea;

		protected Form mOwnerForm = null;

		/// <summary>
		/// One dialog reused for every run; its AllowDocumentEdit event is routed to
		/// IsDocumentEditable in the constructor.
		/// </summary>
		private DocumentPropertyEditor fEdit = new DocumentPropertyEditor();
		/// <summary>
		/// Column settings read from "MultiEdit.str" in GetFormSource and stored back only after
		/// the dialog closes with OK.
		/// </summary>
		protected PropertyStorage ps = new PropertyStorage();
		/// <summary>
		/// Resolved once; CheckMaterialUpdate compares edited property IDs against it and does
		/// nothing if it is null.
		/// </summary>
		protected I_Property propMat = PropMan.CadIDToProp(CAD_ID.MATERIAL);

		/// <summary>
		/// 构造函数
		/// </summary>
		public MultiEdit()
		{
			this.ps.SourceFileName = "MultiEdit.str";
			this.ps.UseSetting = PropertyStorage.UseSettingEnum.None;
			this.pea = new ProgressEventArgs(this.progress);

			this.fEdit.AllowDocumentEdit += new DBDocument.DocumentCancelEventHandler(this.fEdit_AllowDocumentEdit);
		}
		/// <summary>
		/// 运行Form的名字
		/// </summary>
		public string ProcessName
		{
			get { return this.fEdit.Text; }
		}
		/// <summary>
		/// 获取或设置Form编辑器的Icon
		/// </summary>
		public Icon Icon
		{
			get { return this.fEdit.Icon; }
			set { this.fEdit.Icon = value; }
		}
		public Form OwnerForm
		{
			set { this.mOwnerForm = value; }
			get { return this.mOwnerForm; }
		}
		/// <summary>
		/// 设置/ 返回MultiEdit的对话框所有者进程的IWin32Window句柄
		/// </summary>
		public IWin32Window DialogParent
		{
			set { this.fEdit.DialogParent = value; }
			get { return this.fEdit.DialogParent; }
		}

		/// <summary>
		/// 运行Editor，修改文档的属性。必须保证sourceIDs与docs参数是一致的，否则会出现错误。
		/// </summary>
		/// <param name="forceMaterialUpdate">强行激活材质库，是因为Dyna和LUSAS之间的树结构</param>
		public MultiDocArray RunEditor(IEnumerable<int> sourceIDs, DBDocArray docs, Boolean bAllowSMAPManagEditVisible, CheckState forceMaterialUpdate)
		{
			// sourceIDs is copied into a list so its order can later be handed to SortDocsByList;
			// ids and docs must describe the same documents.
			return this.RunEditor(this.GetFormSource(new List<int>(sourceIDs), docs), bAllowSMAPManagEditVisible, forceMaterialUpdate);
		}

		/// <summary>
		/// 运行Editor，修改视图中可见文档的属性。
		/// </summary>
		public MultiDocArray RunEditor(I_DocumentListViewer viewer, Boolean selectedOnly, Boolean bAllowSMAPManagEditVisible, CheckState forceMaterialUpdate)
		{
			return this.RunEditor(this.GetFormSource(viewer, selectedOnly), bAllowSMAPManagEditVisible, forceMaterialUpdate);
		}

		/// <summary>
		/// 运行Editor，修改文档的属性。
		/// </summary>
		public MultiDocArray RunEditor(IEnumerable<DBDocument> docs, Boolean bAllowSMAPManagEditVisible, CheckState forceMaterialUpdate)
		{
			return this.RunEditor(this.GetFormSource(docs), bAllowSMAPManagEditVisible, forceMaterialUpdate);
		}

		/// <summary>
		/// run the property editor on the prepared report and collect the changed documents
		/// </summary>
		protected MultiDocArray RunEditor(DocGroupReport formSource, Boolean bAllowSMAPManagEditVisible, CheckState forceMaterialUpdate)
		{
			// A null report means every document was unusable, or none were given; the user gets a
			// message and an empty array, while a cancelled dialog returns null instead.
			if (formSource == null)
			{
				MsgBox.Create().Show(
					LocalLRS.GetStr("strNoDoc4MultiEdit"),
					FormSet.AppProductName,
					MessageBoxButtons.OK,
					MessageBoxIcon.Information);
				return new MultiDocArray();
			}

			this.fEdit.ForceMaterialUpdate = forceMaterialUpdate;
			this.fEdit.DataSource = formSource;

			//show
			DialogResult result = this.fEdit.ShowDialog((IWin32Window)this.mOwnerForm);

			// The storage is detached from the report whether or not the user confirmed.
			formSource.PropertyStorage = null;

			if (DialogResult.OK != result)
			{
				// Null distinguishes a cancel from "nothing changed", which returns an empty
				// array; Update ignores both.
				return null;
			}

			//run when completed
			this.ps.Store(null);

			MultiDocArray mda = new MultiDocArray();

			//build reference between documents and rows
			DataRow[] rows = formSource.Table.Select(null, null, DataViewRowState.ModifiedCurrent);
			if (rows.Length == 0)
			{
				//found no DBDocument which need to be modified.
				return mda;
			}

			// This is the filtered document array assigned in GetFormSource, indexed by the id_doc
			// value of each row.
			I_DocEnumerable iDM = (I_DocEnumerable)formSource.DataSource;

			this.progress.Clear();
			this.progress.AddRange(new ProgressStatus[]{
				new ProgressStatus(1, ProgressActionCount, LocalLRS.GetStr("dbaMSWrite2Docs")), 
				new ProgressStatus(rows.Length)});

			foreach (DataRow row in rows)
			{
				progress[1] = progress[1].Increment();
				this.ProgressChanged?.Invoke(this, this.pea);

				int id_doc = System.Convert.ToInt32(row["id_doc"]);
				// Each changed row becomes a newly read document carrying the edits, not the
				// document shown in the dialog.
				mda.Add(this.WriteChanges2Doc(iDM[id_doc], row));
			}

			return mda;
		}

		/// <summary>
		/// Files are written before synchronizing because FileWriteProps removes uneditable or
		/// declined documents from mda, so only written documents are synchronized.
		/// </summary>
		public void Update(MultiDocArray mda, Dictionary<string, string> originalMaterials = null)
		{
			if (mda == null
				|| mda.Count == 0)
			{
				return;
			}

			//write document properties to disk.
			this.FileWriteProps(mda, originalMaterials);
			//synchronize database.
			this.Synchronize(mda);
		}

		/// <summary>
		/// build the DocGroupReport for data editing
		/// </summary>
		protected DocGroupReport GetFormSource(IEnumerable<DBDocument> docs)
		{
			// Duplicate IDs are dropped, keeping the first occurrence; ids keeps that order for
			// sorting the dialog rows.
			List<int> ids = new List<int>();
			MultiDocArray mda = new MultiDocArray();
			foreach (DBDocument doc in docs)
			{
				if (!mda.Contains(doc.ID))
				{
					mda.Add(doc);
					ids.Add(doc.ID);
				}
			}
			return this.GetFormSource(ids, mda);
		}

		/// <summary>
		/// build the DocGroupReport for data editing
		/// </summary>
		protected DocGroupReport GetFormSource(I_DocumentListViewer viewer, bool selectedOnly)
		{
			MultiDocArray mda = new MultiDocArray();

			IEnumerable<int> selectedIDs = null;
			if (selectedOnly)
			{
				selectedIDs = viewer.SelectedIDs;
			}
			else
			{
				selectedIDs = viewer.GetVisibleIDs();
			}

			List<int> ids = new List<int>();
			foreach (int id in selectedIDs)
			{
				if (!mda.Contains(id))
				{
					// Requires the viewer to also be an I_ReportViewer whose data source
					// enumerates documents by ID.
					mda.Add(((I_DocEnumerable)((I_ReportViewer)viewer).DataSource.DataSource)[id]);
					ids.Add(id);
				}
			}

			return this.GetFormSource(ids, mda);
		}

		/// <summary>
		/// build DocGroupReport for data editing
		/// </summary>
		/// <param name="lIDs">ids of DBDocument to be edit.</param>
		protected DocGroupReport GetFormSource(IList<int> lIDs, DBDocArray docs)
		{
			//delete unusable documents
			List<int> emptyIDs = new List<int>();
			// Unusable IDs are collected first and deleted after the loop, so docs is not changed
			// while being enumerated.
			foreach (DictionaryEntry de in docs)
			{
				DBDocument doc = (DBDocument)de.Value;
				if (!this.IsDocumentUsable(doc))
				{
					emptyIDs.Add(doc.ID);
				}
			}

			// Also true for an empty docs (0 == 0), so empty input yields null and RunEditor shows
			// its message.
			if (emptyIDs.Count == docs.Count)
			{
				return null;
			}

			foreach (int emptyID in emptyIDs)
			{
				docs.Delete(emptyID);
			}

			//prepare report form data.
			DocGroupReport dataSource = new DocGroupReport();
			dataSource.DAfilter.Add(DOCATTRIB.CATEGORY);
			dataSource.DAfilter.Add(DOCATTRIB.USERCATEGORY);

			// Settings are reloaded on every run, then pruned so the dialog shows only custom
			// properties.
			this.ps.Load(null);
			PropertyIDList pidVisible = new PropertyIDList();
			foreach (DictionaryEntry dePd in DBCache.Properties)
			{
				PropDef pd = (PropDef)dePd.Value;
				PropertyStorageSet.PropRow row = this.ps.GetPropRow(pd.ID);
				// Non-custom rows leave the storage; hidden custom rows are removed and then
				// re-added below.
				if (pd.SmapType == PROP_CLASS.CUSTOM)
				{
					if (row != null
						&& !row.Visible)
					{
						this.ps.Prop.RemovePropRow(row);
						pidVisible.Add(pd.ID);
					}
				}
				else
				{
					this.ps.Prop.RemovePropRow(row);
				}
			}

			// Hidden custom rows are re-added in ascending ID order, e.g. hidden IDs 12 and 7 come
			// back as 7 then 12.
			pidVisible.Sort();
			//add privilege modifyed unvisible properties into ps
			foreach (int pid in pidVisible)
			{
				this.ps.AddPropRow((PropDef)DBCache.Properties[pid], true);
			}

			dataSource.UseViewIndex = true;
			dataSource.PropertyStorage = this.ps;
			this.fEdit.DataSource = dataSource;
			//document reference
			dataSource.DataSource = docs;
			//init document
			this.fEdit.SortDocsByList(lIDs);

			// Marks every loaded row unchanged, which makes the later ModifiedCurrent selection
			// return user edits only.
			dataSource.Table.AcceptChanges();
			return dataSource;
		}

		protected void FileWriteProps(MultiDocArray mda, Dictionary<string, string> originalMaterials)
		{
			this.progress.Clear();
			// Step 2; slot 1 counts documents.
			this.progress.AddRange(new ProgressStatus[]{
				new ProgressStatus(2, ProgressActionCount, LocalLRS.GetStr("dbaMSClearReadOnly")),
				new ProgressStatus(mda.Count)});

			//delete from mda which are uneditable
			KeyedBySelfCollection<string> readOnlyFilesKSC = new KeyedBySelfCollection<string>();
			List<DBDocument> mssdelete = new List<DBDocument>();
			// Stays null until the first read-only file is met; the user is then asked once and
			// the answer applies to all later files.
			bool? autoClearReadOnly;
			autoClearReadOnly = null;

			foreach (DictionaryEntry de in mda)
			{
				DBDocument doc = (DBDocument)de.Value;
				if (this.IsDocumentEditable(doc))
				{
					string docPath = null;

					//do not modify the original smap file in converting STR 2 SMAP
					if (doc.StatusID == STATUS.USER)
					{
						docPath = doc.SourceFP;
					}
					else
					{
						docPath = doc.FilePath;
					}

					this.progress[1] = this.progress[1].Increment(docPath);
					this.ProgressChanged?.Invoke(this, this.pea);

					//FileServer read-only attribute
					//SMAP only prompt with a warning message.
					if (!autoClearReadOnly.HasValue
						&& FileServer.IsReadOnly(docPath))
					{
						//愿意首先清除文件服务器上的只读属性，以便成功写入
						autoClearReadOnly = MsgBox.Create().Show(LocalLRS.GetStr("dbaEditReadOnly"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning, Branding.AppName) == DialogResult.Yes;
					}

					//auto clear read-only attribute of file
					if (FileServer.IsReadOnly(docPath)
						&& !readOnlyFilesKSC.Contains(docPath))
					{
						if (autoClearReadOnly.GetValueOrDefault())
						{
							FileServer.ClearReadOnly(docPath);
							readOnlyFilesKSC.Add(docPath);
						}
						else
						{
							//记录文档的属性没有被编辑
							this.progress[1] = new ProgressStatus(this.progress[1].Current, this.progress[1].Maximum - 1, this.progress[1].Text);
							this.ProgressChanged?.Invoke(this, this.pea);
							mssdelete.Add(doc);
						}
					}
					
				}
				else
				{
					//记录文档的属性没有被编辑
					this.progress[1] = new ProgressStatus(this.progress[1].Current, this.progress[1].Maximum - 1, this.progress[1].Text);
					this.ProgressChanged?.Invoke(this, this.pea);
					mssdelete.Add(doc);
				}
			}

			// Removal happens after enumeration so mda is not changed while it is walked.
			foreach (DBDocument docDelete in mssdelete)
			{
				mda.Delete(docDelete.ID);
			}

			// Step 3; the per-item counter is removed, so writing is reported as one step.
			this.progress[0] = this.progress[0].Increment(LocalLRS.GetStr("dbaMSWriteChanges"));
			this.progress.RemoveAt(1);
			this.ProgressChanged?.Invoke(this, this.pea);
			//write data to files
			mda.File_WriteProps(false);

			List<(string guid, string matlib, string matname)> fitsApply = new List<(string guid, string matlib, string matname)>();

			// For file documents with a material property, the name comes from the CAD material
			// or, if blank, the custom "Material"; it is compared case-insensitively, so "Steel"
			// against "steel" counts as unchanged.
			foreach (DictionaryEntry de in mda)
			{
				DBDocument stdDoc = (DBDocument)de.Value;
				if (stdDoc.StatusID == STATUS.FILE
					&& stdDoc.Properties.Has((int)CAD_ID.MATERIAL))
				{
					string matname = stdDoc.Properties.GetCad(CAD_ID.MATERIAL);
					if (string.IsNullOrWhiteSpace(matname))
					{
						matname = stdDoc.Properties.HasCustom("Material") ? stdDoc.Properties.GetCustom("Material") : "";
					}
					// originalMaterials is indexed directly, so it must hold an entry for every
					// such document's FilePath.
					if (!matname.Equals(Convert.ToString(originalMaterials[stdDoc.FilePath]), StringComparison.InvariantCultureIgnoreCase))
					{
						string matlib = stdDoc.Properties.HasCustom("MaterialLib") ? stdDoc.Properties.GetCustom("MaterialLib") : "";
						// The tuple's first item receives FilePath.
						fitsApply.Add((stdDoc.FilePath, matlib, matname));
					}
				}
			}
			//write data to fits
			if (fitsApply.Count > 0 & Settings.ApplyMaterial)
			{
				CadServer.CADMan.g_ApplyMaterials(fitsApply);
			}

			// Step 4: restore the read-only flag on every file cleared above.
			this.progress[0] = this.progress[0].Increment(LocalLRS.GetStr("dbaMSSerReadOnly"));
			this.progress.Add(new ProgressStatus(mda.Count));
			//set read-only attribute of files back.
			foreach (string file in readOnlyFilesKSC)
			{
				this.progress[1] = this.progress[1].Increment(file);
				this.ProgressChanged?.Invoke(this, this.pea);

				// A failure on one file is ignored so the remaining files are still restored.
				try
				{
					FileServer.SetReadOnly(file);
				}
				catch (Exception)
				{
				}
			}
		}

		protected void Synchronize(MultiDocArray docs)
		{
			// Step 5; each document is synchronized and then its priority is written to the
			// database.
			this.progress.Clear();
			this.progress.AddRange(new ProgressStatus[]{
				new ProgressStatus(5, ProgressActionCount, LocalLRS.GetStr("dbaMSSynchronize")), 
				new ProgressStatus(docs.Count)});

			foreach (DictionaryEntry de in docs)
			{
				DBDocument doc = (DBDocument)de.Value;
				this.progress[1] = this.progress[1].Increment(doc.FriendlyPath());
				this.ProgressChanged?.Invoke(this, this.pea);

				DocSynchronize(doc);
				DBDoc.UpdateDocPriority(doc.ID, doc.PriorityID);
			}
		}

		protected DBDocument WriteChanges2Doc(I_Document srcDoc, DataRow row)
		{
			DBDocument fileDoc = null;
			// A negative category ID selects a user document, otherwise a standard one; both are
			// re-read from the database with property values before edits are applied.
			if (srcDoc.ID_Cat < 0)
			{
				fileDoc = new UserDocument();
			}
			else
			{
				fileDoc = new StdDocument();
			}
			fileDoc.DB_Read(srcDoc.ID);
			fileDoc.DB_ReadPropVals(true);

			// Data columns start at index 3; a column named "15" maps to property 15, while a
			// non-numeric name gives -1 and is skipped by the ID_Prop > 0 test.
			for (int i = 3; i <= row.Table.Columns.Count - 1; i++)
			{
				int ID_Prop = 0;
				try
				{
					ID_Prop = System.Convert.ToInt32(row.Table.Columns[i].ColumnName);
				}
				catch (Exception)
				{
					ID_Prop = -1;
				}
				I_Value fileValue = fileDoc.Properties.GetValue(ID_Prop);
				Object objNew = row[i];

				if (ID_Prop > 0)
				{
					if (fileValue != null)
					{
						// Values are compared as strings; a changed value is removed and re-added,
						// and an existing value edited to empty becomes "".
						if (objNew.ToString() != fileValue.StrVal)
						{
							fileValue.StrVal = objNew.ToString();
							fileDoc.Properties.RemoveVal(fileValue.ID_Prop);
							fileDoc.Properties.Add(fileValue);
							this.CheckMaterialUpdate(fileDoc, fileValue.ID_Prop);
						}
					}
					else
					{
						// A property the document lacks is only added when the new cell is
						// non-empty, and always as a string value.
						if (objNew.ToString().Length > 0)
						{
							I_Value ivNew = new ValueDef();
							ivNew.StrVal = objNew.ToString();
							ivNew.ID_Prop = ID_Prop;
							ivNew.ValFormat = VAL_FORMAT.STRING;
							ivNew.ID_Doc = fileDoc.ID;
							fileDoc.Properties.Add(ivNew);
							this.CheckMaterialUpdate(fileDoc, ivNew.ID_Prop);
						}
					}
				}
			}
			return fileDoc;
		}

		protected void CheckMaterialUpdate(DBDocument doc, int iProp)
		{
			// Only when the PFA setting is on and the edited property is the material; the
			// document is flagged to update its material on open if the editor agrees.
			if (Settings.PFA)
			{
				if (this.propMat != null
					&& iProp == this.propMat.ID)
				{
					if (this.fEdit.UpdateMaterialOnOpen(doc.DisplayPath()))
					{
						doc.Properties.SetCustom("MaterialUpdate", "UpdateOnOpen");
					}
				}
			}
		}

		protected static void DocSynchronize(DBDocument Doc)
		{
			Boolean isFile = Doc.StatusID != STATUS.USER;

			// User-category documents and file documents whose file is missing synchronize
			// themselves; the rest re-read their category from FilePath, or SourceFP for USER
			// status.
			if (Doc.ID_Cat < 0
				|| (isFile && !Doc.FileExists()))
			{
				Doc.Synchronize();
				return;
			}

			string filePath = null;
			if (isFile)
			{
				filePath = Doc.FilePath;
			}
			else
			{
				filePath = Doc.SourceFP;
			}

			Category cat = new Category();
			Boolean fileServerEnable = false;
			// Read errors are swallowed and synchronization proceeds with whatever the category
			// holds.
			try
			{
				cat.CheckVersion = true;
				cat.ReadSmapInfo(filePath, ref fileServerEnable, false, false);
			}
			catch (Exception)
			{
			}
			if (Doc.SourceFP != "#")
			{
				if (cat.GetISmapDoc(-2) != null)
				{
					((DBDocument)cat.GetISmapDoc(-2)).SourceFP = Doc.SourceFP;
				}
			}
			// The document's own GUIDDoc, mapped to itself, is the only entry passed to the
			// category synchronization.
			Dictionary<string, string> preTreeLocal = new Dictionary<string, string>();
			preTreeLocal.Add(Doc.GUIDDoc, Doc.GUIDDoc);
			cat.Synchronize(ref fileServerEnable, preTreeLocal);
		}

		/// <summary>
		/// Returns true for every document here; derived classes override it to drop documents
		/// before the dialog opens.
		/// </summary>
		protected virtual Boolean IsDocumentUsable(DBDocument doc)
		{
			return true;
		}

		/// <summary>
		/// Returns true for every document here; derived classes override it to block edits in the
		/// dialog and skip file writes in FileWriteProps.
		/// </summary>
		protected virtual Boolean IsDocumentEditable(DBDocument doc)
		{
			return true;
		}

		private void fEdit_AllowDocumentEdit(object sender, DBDocument.DocumentCancelEventArgs e)
		{
			e.Cancel = !this.IsDocumentEditable(e.Document);
		}

		/// <summary>
		/// Raised with the same pea on each change, carrying the current progress list.
		/// </summary>
		public event ProgressEventHandler ProgressChanged;
	}
}
