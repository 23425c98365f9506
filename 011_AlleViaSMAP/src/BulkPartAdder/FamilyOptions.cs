/*
 * Lets the user pick a family-of-parts master file, reads its members through CADMan and lists
 * them in a grid whose first column holds a check box. Then, on UpdateReport, it loads the checked
 * members' paths into the report's data source and rebuilds the InputMap from their variables.
 * ReadFamilyInfo fills the fi field, which UpdateReport and CheckStatus then read. Grid row m+1
 * matches fi.Members[m]. Report must be set before RebindReport or UpdateReport runs.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Data;
using Microsoft.VisualBasic;
using System.IO;


using AlleVia.SMAP.Utilities;
using AlleVia.SMAP.BulkPartAdder;
using DevComponents.DotNetBar.Controls;
using DevComponents.DotNetBar;
using AlleVia.SMAP.Base;
using C1.Win.C1FlexGrid;
using static AlleVia.SMAP.Base.Cad.CADClient;
using static AlleVia.SMAP.Base.Cad.CadServer;
using static AlleVia.SMAP.Base.FileServer;
using System.Runtime.CompilerServices;

namespace AlleVia.SMAP.BulkPartAdder
{
	public class FamilyOptions : Common.UserInterfaces.Controls.ControlC, I_SingleLangConsumer
	{
			/// <summary>
			/// CheckStatus returns UNTESTED without family info, NO_CHECKED when no member is
			/// checked, NOT_UPTODATE when a checked member is not up to date, and OK otherwise.
			/// </summary>
			public enum FAM_STATUS
			{
				UNTESTED = -2,
				NO_CHECKED = -1,
				NOT_UPTODATE = 0,
				OK = 1
			}

			private IContainer components;

			internal Common.UserInterfaces.Controls.TextBoxC txtMaster;

			internal Common.UserInterfaces.Controls.ButtonC btnMaster;

			internal C1.Win.C1FlexGrid.C1FlexGrid fxgMembers;

			internal Common.UserInterfaces.Controls.LabelC lblMaster;

			protected SingleLangEditReport er;

			/// <summary>
			/// Null until ReadFamilyInfo succeeds, and reset to null when reading fails or the
			/// family has no members, so a non-null value has at least one member.
			/// </summary>
			private FamilyInfo fi;

			public FamilyOptions()
			{
				base.Load += this.FamilyOptions_Load;
				this.InitializeComponent();
				// Must follow InitializeComponent, because btnMaster does not exist before it and
				// subscribing earlier would throw.
				btnMaster.Click += this.btnMaster_Click;
			}

			protected override void Dispose(bool disposing)
			{
				if (disposing && components != null)
				{
					components.Dispose();
				}
				base.Dispose(disposing);
			}

			[DebuggerStepThrough()]
			private void InitializeComponent()
			{
				System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FamilyOptions));
				this.components = new System.ComponentModel.Container();
				this.txtMaster = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
				this.btnMaster = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
				this.lblMaster = new AlleVia.Common.UserInterfaces.Controls.LabelC();
				this.fxgMembers = new C1.Win.C1FlexGrid.C1FlexGrid();
				((System.ComponentModel.ISupportInitialize)this.langRes1).BeginInit();
				((System.ComponentModel.ISupportInitialize)this.fxgMembers).BeginInit();
				this.SuspendLayout();
				//
				//langRes1
				//
				this.langRes1.CallInEndInit = true;
				this.langRes1.ControlClass = "FamilyOptions";
				//
				//txtMaster
				//
				this.txtMaster.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
				this.txtMaster.BackColor = System.Drawing.Color.White;
				this.txtMaster.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
				this.txtMaster.DisabledBackColor = System.Drawing.Color.White;
				this.txtMaster.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)238);
				this.txtMaster.ForeColor = System.Drawing.Color.Black;
				this.txtMaster.Location = new System.Drawing.Point(4, 28);
				this.langRes1.SetLRSable(this.txtMaster, AlleVia.Common.LRSOption.On);
				this.txtMaster.Name = "txtMaster";
				this.txtMaster.ReadOnly = true;
				this.txtMaster.Size = new System.Drawing.Size(400, 21);
				this.txtMaster.TabIndex = 1;
				//
				//btnMaster
				//
				this.btnMaster.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
				this.btnMaster.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right);
				this.btnMaster.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat;
				this.btnMaster.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)238);
				this.btnMaster.Location = new System.Drawing.Point(404, 28);
				this.langRes1.SetLRSable(this.btnMaster, AlleVia.Common.LRSOption.On);
				this.btnMaster.Name = "btnMaster";
				this.btnMaster.Size = new System.Drawing.Size(25, 21);
				this.btnMaster.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
				this.btnMaster.TabIndex = 2;
				this.btnMaster.Text = "...";
				//
				//lblMaster
				//
				this.lblMaster.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
				this.lblMaster.BackColor = System.Drawing.Color.Transparent;
				this.lblMaster.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
				this.lblMaster.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)238);
				this.lblMaster.Location = new System.Drawing.Point(8, 8);
				this.langRes1.SetLRSable(this.lblMaster, AlleVia.Common.LRSOption.Off);
				this.lblMaster.Name = "lblMaster";
				this.lblMaster.Size = new System.Drawing.Size(134, 16);
				this.lblMaster.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
				this.lblMaster.TabIndex = 0;
				this.lblMaster.Text = "Family Of Parts Master file:";
				//
				//fxgMembers
				//
				this.fxgMembers.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
				this.fxgMembers.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
				this.fxgMembers.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
				this.fxgMembers.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
				this.fxgMembers.ColumnInfo = "3,0,0,0,0,100,Columns:";
				this.fxgMembers.ExtendLastCol = true;
				this.fxgMembers.Location = new System.Drawing.Point(4, 60);
				this.langRes1.SetLRSable(this.fxgMembers, AlleVia.Common.LRSOption.On);
				this.fxgMembers.Name = "fxgMembers";
                this.fxgMembers.Rows.Count = 1;
				this.fxgMembers.Rows.DefaultSize = 20;
				this.fxgMembers.Size = new System.Drawing.Size(425, 272);
				this.fxgMembers.StyleInfo = resources.GetString("fxgMembers.StyleInfo");
				this.fxgMembers.TabIndex = 3;
				//
				//FamilyOptions
				//
				this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
				this.Controls.Add(this.fxgMembers);
				this.Controls.Add(this.lblMaster);
				this.Controls.Add(this.btnMaster);
				this.Controls.Add(this.txtMaster);
				this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Off);
				this.Name = "FamilyOptions";
				this.Size = new System.Drawing.Size(433, 340);
				((System.ComponentModel.ISupportInitialize)this.langRes1).EndInit();
				((System.ComponentModel.ISupportInitialize)this.fxgMembers).EndInit();
				this.ResumeLayout(false);
				this.PerformLayout();

			}

			[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
			public virtual SingleLangEditReport Report
			{
				get
				{
					return er;
				}
				set
				{
					// Rebinding right away copies the report's ParentFOP into the text box, so the
					// value must not be null.
					er = value;
					this.RebindReport();
				}
			}

			public void RebindReport()
			{
				txtMaster.Text = this.Report.ParentFOP;
			}
			private bool IsChecked(int m)
			{
				try
				{
					// The grid has one fixed header row, hence m + 1. A failed conversion (an
					// empty cell or a row out of range) counts as unchecked.
					return Convert.ToBoolean(fxgMembers.Rows[m + 1][0]);
				}
				catch (Exception)
				{
					return false;
				}
			}

			/// <summary>
			/// ClearVars runs first, so with no master path or no family info the report ends up
			/// with no variables and the method still returns true. Example: members A, B, C with B
			/// and C checked gives Paths [B.Path, C.Path] and Indexes [1, 2].
			/// </summary>
			public bool UpdateReport(bool onPrev)
			{
				// first clears the vars in the InputMap table,resulting in deletion of relative rows of the Input Map
				this.Report.DataSource.ClearVars();
				if (txtMaster.Text.Length == 0)
				{
					return true;
				}
				if (fi == null)
				{
					return true;
				}
				Report.ParentFOP = txtMaster.Text;
				List<string> Paths = new List<string>(fi.Members.Length);
				List<int> Indexes = new List<int>(fi.Members.Length);
				for (int m = 0; m <= fi.Members.Length - 1; m++)
				{
					if (IsChecked(m))
					{
						Paths.Add(fi.Members[m].Path);
						Indexes.Add(m);
					}
				}

				// load variales of the selected members of family of part,one row for each member
				this.Report.DataSource.LoadVars(Paths.ToArray());
				// now clear all variabless in the input map. this is required,because
				//for a new set of variables,we will have a new input map
				this.Report.DataSource.InputMap.Clear();
				// now remove all columns of Input Map,except idVar
				for (int m = this.Report.DataSource.InputMap.Columns.Count - 1; m >= 0; m += -1)
				{
					// The loop walks backward, so removing a column does not shift the indexes
					// still to be visited.
					if (this.Report.DataSource.InputMap.Columns[m].ColumnName != this.Report.DataSource.InputMap.idVarColumn.ColumnName)
						this.Report.DataSource.InputMap.Columns.Remove(Report.DataSource.InputMap.Columns[m]);
				}
				//now we add new columns to the InputMap based on variables of the family (taken from the first member)
				foreach (string v in this.fi.Members[0].Variables.Keys)
				{
					// Columns come from member 0 even when it is unchecked. Contains skips a name
					// that is already a column, such as idVar.
					if (!this.Report.DataSource.InputMap.Columns.Contains(v))
						this.Report.DataSource.InputMap.Columns.Add(v, typeof(string));
				}
                // now add a row to the Input Map for each member
                for (int m = 0; m < Indexes.Count; m++)
                {
                    MultiInfoSet.InputMapRow idRow = this.Report.DataSource.InputMap.NewInputMapRow();
                    // idVar is the row's position among the checked members (0, 1, ...), not the
                    // member index, so it follows the order of Paths given to LoadVars.
                    idRow.idVar = m;
                    int ind = Indexes[m];
                    foreach (string v in this.fi.Members[ind].Variables.Keys)
                    {
                        // Each member is expected to use only variable names that member 0 has,
                        // because the DataRow indexer throws on an unknown column.
                        idRow[v] = this.fi.Members[ind].Variables[v];
                    }
                    this.Report.DataSource.InputMap.Rows.Add(idRow);
                }
                return true;
			}
            /// <summary>
            ///  Retrives information about the family of part (Path, Members, variables, etc)from CAD
            ///  files which are on CAD server.
            ///  everytime a user changes the family address manually, or selects it via dialog box, this sub should update itself
            /// </summary>
			internal void ReadFamilyInfo()
			{
				Form f = this.FindForm();
				Application.UseWaitCursor = true;
				try
				{
					// A form without a pnlMain control makes this throw, and the error is ignored,
					// so the read goes ahead without disabling anything.
					f.Controls["pnlMain"].Enabled = false;
				}
				catch
				{
				}
				try
				{
					// Connnect to CAD server...
					bool bCADStarted = false;
					// bCADStarted records whether this method started CAD, so that only such a
					// session is quit afterwards and an existing one keeps running.
					if (!CADMan.CAD_Get_Object())
					{
						CADMan.Connect(false, false);
						bCADStarted = true;
					}
					CADMan.DisplayAlerts = false;
					// now open the family of parts file,get its family info and close it...
					try
					{
						// The nested finally blocks close the document even if DocFamilyInfo
						// throws, and they restore alerts and quit CAD even if opening fails.
						CADMan.g_DocOpen(txtMaster.Text, false);
						try
						{
							fi = CADMan.DocFamilyInfo(txtMaster.Text);
						}
						finally
						{
							CADMan.DocumentClose(txtMaster.Text, false);
						}
					}
					finally
					{
						CADMan.DisplayAlerts = true;
						if (bCADStarted)
						{
							CADMan.Quit();
						}
					}

					// now we have all the families of parts info...
					//we should store the checks...
					Hashtable hCheckStatus = new Hashtable();
					// Check Status represents wether part is checked or not...
					if (this.fxgMembers.DataSource != null)
					{
						foreach (DataRow dr in ((DataTable)this.fxgMembers.DataSource).Rows)
						{
							// Check states are keyed by the text in column 1 so that they survive
							// the reload. A repeated key makes Hashtable.Add throw, which the
							// outer catch reports as an invalid family.
							hCheckStatus.Add(Convert.ToString(dr[1]), Convert.ToBoolean(dr[0]));
						}
					}
					//Now populate the fxgmembers
					fxgMembers.DataSource = fi.ToDataTable();
					// user should be able to edit the fist column only which is Checked column
					for (int c = 1; c <= fxgMembers.Cols.Count - 1; c++)
					{
						fxgMembers.Cols[c].AllowEditing = false;
					}

                    // now retrive all check state if available...
                    if (this.fxgMembers.DataSource != null)
					{
						foreach (DataRow dr in ((DataTable)this.fxgMembers.DataSource).Rows)
						{
							// Only rows whose column 1 text existed before get their old state
							// back, and new rows keep what ToDataTable gave them.
							if (hCheckStatus.Contains(Convert.ToString(dr[1])))
							{
								dr[0] = Convert.ToBoolean(hCheckStatus[Convert.ToString(dr[1])]);
							}

						}
					}

                    // show message if the part is not valid family of parts 
					if (fi.Members.Length == 0)
					{
						// With an empty family, clearing fi and the path makes UpdateReport stop
						// after clearing the variables.
						BulkPartApp.lm.Log(Common.Singleton<Common.LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaInvalidFOP", "#<bpaInvalidFOP>"], MsgBoxStyle.Exclamation, LogMan.LOG_MODE.MSG, null);
						fi = null;
						txtMaster.Text = "";
					}
				}
				catch (Exception ex)
				{
					// Any failure gets the same message, with the exception text appended, and the
					// same reset.
					BulkPartApp.lm.Log(Common.Singleton<Common.LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaInvalidFOP", "#<bpaInvalidFOP>"] + Constants.vbCrLf + Constants.vbCrLf + "[" + ex.Message + "]", MsgBoxStyle.Exclamation, LogMan.LOG_MODE.MSG, null);
					fi = null;
					txtMaster.Text = "";
				}
				finally
				{
					Application.UseWaitCursor = false;
					try
					{
						f.Controls["pnlMain"].Enabled = true;
					}
					catch
					{
					}
					f.Activate();
				}
			}


			public FAM_STATUS CheckStatus
			{
				get
				{
					if (fi == null) return FAM_STATUS.UNTESTED;
					bool bSuccess = false;
					// Unchecked members are ignored whatever their status, and the first checked
					// member that is not up to date ends the scan.
					for (int m = 0; m <= (fi.Members.Length) - 1; m++)
					{
						ListViewItem l = new ListViewItem();
						bool bChecked = IsChecked(m);
						if (bChecked)
						{
							bSuccess = true;
							if (fi.Members[m].Status != FamilyInfo.FamilyMemberStatusConstants.seStatusUpToDate)
							{
								return FAM_STATUS.NOT_UPTODATE;
							}
						}
					}
					if (bSuccess)
					{
						return FAM_STATUS.OK;
					}
					else
					{
						return FAM_STATUS.NO_CHECKED;
					}
				}
			}

			private void btnMaster_Click(object sender, EventArgs e)
			{
				BrowseDialog b = new BrowseDialog();
				b.Title = lblMaster.Text;
				b.CheckFileExists = true;
				b.FileName = txtMaster.Text;
				b.Filter = LocalLRS.GetStr("strSEPart");
				// If the dialog is cancelled, the path and family info stay as they were.
				if (b.ShowDialog(BROWSE_STYLE.OPEN, FindForm()) != DialogResult.OK) return;
				txtMaster.Text = b.FileName;
				ReadFamilyInfo();
			}

			private void FamilyOptions_Load(object sender, EventArgs e)
			{
				// The button's height is set to the text box's height at load, since the designer
				// sizes may not match once the controls are laid out.
				this.btnMaster.Height = this.txtMaster.Height;
			}
	}
}
