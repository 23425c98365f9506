/*
 * A user control lets the user pick one of four logging destinations with radio buttons, keeps the
 * chosen log mode and raises LogModeChanged whenever that mode changes. The radio and silent-mode
 * handlers enable or disable the dependent inputs (folder box, browse button, append,
 * include-time) and can move the selection to the table-folder option. StartLogging applies the
 * current choices to a file log manager. GetSet restores saved control states and then replays the
 * radio handlers so that the enabled states and the mode match, while SaveSet stores the same
 * controls. A toolbar subclass applies ScaleControl at most once until IsScaled is reset.
 */
using System;

using System.Diagnostics;
using System.Drawing;
using System.Drawing.Text;
using System.Drawing.Imaging;
using System.IO;
using System.Security.Cryptography;
using System.Security;
using System.Windows.Forms;

namespace AlleVia.SMAP.Controls{
	[System.ComponentModel.ToolboxItem(true)]
	public class LoggingOptions : AlleVia.Common.UserInterfaces.Controls.ControlC{		

		#region Designer
		private System.ComponentModel.IContainer components;
		internal AlleVia.Common.UserInterfaces.Controls.GroupBoxC grbLogOptions;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkIncludeTime;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkAppend;
		private AlleVia.Common.UserInterfaces.Controls.ButtonC btnLogFolder;
		internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtLogFolder;
		private AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbLogToTable;
		private AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbLogToFolder;
		private AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbLogToWindow;
		private AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbNoLog;
        private AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkSilentMode;

        public LoggingOptions()
        {
				this.Load += new System.EventHandler(LoggingOptions_Load);

            //This call is required by the Windows Form Designer.
            InitializeComponent();

            //Add any initialization after the InitializeComponent() call
            btnLogFolder.Click += new System.EventHandler(this.btnLogFolder_Click);
            // These handlers are attached after InitializeComponent, so the designer's default of
            // checking window-only fires none of them; _LogMode keeps its default value until a
            // handler runs or GetSet replays the handlers.
            rdbLogToTable.CheckedChanged += new System.EventHandler(this.rdbLogToTable_CheckedChanged);
            rdbLogToFolder.CheckedChanged += new System.EventHandler(this.rdbLogToFolder_CheckedChanged);
            rdbLogToWindow.CheckedChanged += new System.EventHandler(this.rdbLogToWindow_CheckedChanged);
            rdbNoLog.CheckedChanged += new System.EventHandler(this.rdbNoLog_CheckedChanged);
            chkSilentMode.CheckedChanged += new System.EventHandler(this.chkSilentMode_CheckedChanged);
        }

        //UserControl overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

		//Required by the Designer
		//NOTE: The following procedure is required by the Designer
		//It can be modified using the Designer.
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
				this.grbLogOptions = new AlleVia.Common.UserInterfaces.Controls.GroupBoxC();
				this.chkSilentMode = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
				this.chkIncludeTime = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
				this.chkAppend = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
				this.btnLogFolder = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
				this.txtLogFolder = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
				this.rdbLogToTable = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
				this.rdbLogToFolder = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
				this.rdbLogToWindow = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
				this.rdbNoLog = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
				((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
				this.grbLogOptions.SuspendLayout();
				this.SuspendLayout();
				// 
				// langRes1
				// 
				this.langRes1.CallInEndInit = true;
				this.langRes1.ControlClass = "LoggingOptions";
				// 
				// grbLogOptions
				// 
				this.grbLogOptions.BackColor = System.Drawing.Color.Transparent;
                this.grbLogOptions.Controls.Add(this.chkSilentMode);
                this.grbLogOptions.Controls.Add(this.chkIncludeTime);
				this.grbLogOptions.Controls.Add(this.chkAppend);
				this.grbLogOptions.Controls.Add(this.btnLogFolder);
				this.grbLogOptions.Controls.Add(this.txtLogFolder);
				this.grbLogOptions.Controls.Add(this.rdbLogToTable);
				this.grbLogOptions.Controls.Add(this.rdbLogToFolder);
				this.grbLogOptions.Controls.Add(this.rdbLogToWindow);
				this.grbLogOptions.Controls.Add(this.rdbNoLog);
				this.grbLogOptions.Dock = System.Windows.Forms.DockStyle.Fill;
				this.grbLogOptions.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
				this.grbLogOptions.ForeColor = System.Drawing.Color.Black;
				this.grbLogOptions.Location = new System.Drawing.Point(0, 0);
				this.langRes1.SetLRSable(this.grbLogOptions, AlleVia.Common.LRSOption.FontName | AlleVia.Common.LRSOption.Size);
				this.grbLogOptions.Name = "grbLogOptions";
				this.grbLogOptions.Size = new System.Drawing.Size(388, 196);
				this.grbLogOptions.TabIndex = 3;
				this.grbLogOptions.TabStop = false;
				this.grbLogOptions.Text = "Logging";
				// 
				// chkSilentMode
				// 
				this.chkSilentMode.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
					| System.Windows.Forms.AnchorStyles.Right)));
				this.chkSilentMode.BackColor = System.Drawing.Color.Transparent;
				// 
				// 
				// 
				this.chkSilentMode.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
				this.chkSilentMode.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
				this.chkSilentMode.Location = new System.Drawing.Point(16, 168);
				this.langRes1.SetLRSable(this.chkSilentMode, AlleVia.Common.LRSOption.FontName | AlleVia.Common.LRSOption.Size);
				this.chkSilentMode.Name = "chkSilentMode";
				this.chkSilentMode.Size = new System.Drawing.Size(80, 16);
				this.chkSilentMode.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
				this.chkSilentMode.TabIndex = 8;
				this.chkSilentMode.Text = "Silent mode";
				// 
				// chkIncludeTime
				// 
				this.chkIncludeTime.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
					| System.Windows.Forms.AnchorStyles.Right)));
				this.chkIncludeTime.BackColor = System.Drawing.Color.Transparent;
				// 
				// 
				// 
				this.chkIncludeTime.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
				this.chkIncludeTime.Checked = true;
				this.chkIncludeTime.CheckState = System.Windows.Forms.CheckState.Checked;
				this.chkIncludeTime.CheckValue = "Y";
				this.chkIncludeTime.Enabled = false;
				this.chkIncludeTime.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
				this.chkIncludeTime.Location = new System.Drawing.Point(16, 148);
				this.langRes1.SetLRSable(this.chkIncludeTime, AlleVia.Common.LRSOption.FontName | AlleVia.Common.LRSOption.Size);
				this.chkIncludeTime.Name = "chkIncludeTime";
				this.chkIncludeTime.Size = new System.Drawing.Size(178, 16);
				this.chkIncludeTime.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
				this.chkIncludeTime.TabIndex = 7;
				this.chkIncludeTime.Text = "Include current time in filename";
				// 
				// chkAppend
				// 
				this.chkAppend.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
					| System.Windows.Forms.AnchorStyles.Right)));
				this.chkAppend.BackColor = System.Drawing.Color.Transparent;
				// 
				// 
				// 
				this.chkAppend.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
				this.chkAppend.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
				this.chkAppend.Location = new System.Drawing.Point(16, 128);
				this.langRes1.SetLRSable(this.chkAppend, AlleVia.Common.LRSOption.FontName | AlleVia.Common.LRSOption.Size);
				this.chkAppend.Name = "chkAppend";
				this.chkAppend.Size = new System.Drawing.Size(122, 16);
				this.chkAppend.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
				this.chkAppend.TabIndex = 6;
				this.chkAppend.Text = "Append new logging";
				// 
				// btnLogFolder
				// 
				this.btnLogFolder.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
				this.btnLogFolder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
				this.btnLogFolder.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
				this.btnLogFolder.Enabled = false;
				this.btnLogFolder.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
				this.btnLogFolder.Location = new System.Drawing.Point(342, 94);
				this.langRes1.SetLRSable(this.btnLogFolder, AlleVia.Common.LRSOption.None);
				this.btnLogFolder.Name = "btnLogFolder";
				this.btnLogFolder.Size = new System.Drawing.Size(23, 21);
				this.btnLogFolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
				this.btnLogFolder.TabIndex = 5;
				this.btnLogFolder.Text = "...";
				// 
				// txtLogFolder
				// 
				this.txtLogFolder.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
					| System.Windows.Forms.AnchorStyles.Right)));
				this.txtLogFolder.BackColor = System.Drawing.Color.White;
				// 
				// 
				// 
				this.txtLogFolder.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
				this.txtLogFolder.DisabledBackColor = System.Drawing.Color.White;
				this.txtLogFolder.Enabled = false;
				this.txtLogFolder.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
				this.txtLogFolder.ForeColor = System.Drawing.Color.Black;
				this.txtLogFolder.Location = new System.Drawing.Point(232, 94);
				this.langRes1.SetLRSable(this.txtLogFolder, AlleVia.Common.LRSOption.Text | AlleVia.Common.LRSOption.Size);
				this.txtLogFolder.Name = "txtLogFolder";
				this.txtLogFolder.Size = new System.Drawing.Size(110, 15);
				this.txtLogFolder.TabIndex = 4;
				// 
				// rdbLogToTable
				// 
				this.rdbLogToTable.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
					| System.Windows.Forms.AnchorStyles.Right)));
				this.rdbLogToTable.BackColor = System.Drawing.Color.Transparent;
				// 
				// 
				// 
				this.rdbLogToTable.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
				this.rdbLogToTable.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
				this.rdbLogToTable.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
				this.rdbLogToTable.Location = new System.Drawing.Point(16, 72);
				this.langRes1.SetLRSable(this.rdbLogToTable, AlleVia.Common.LRSOption.FontName | AlleVia.Common.LRSOption.Size);
				this.rdbLogToTable.Name = "rdbLogToTable";
				this.rdbLogToTable.Size = new System.Drawing.Size(203, 16);
				this.rdbLogToTable.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
				this.rdbLogToTable.TabIndex = 2;
				this.rdbLogToTable.Text = "Log to window and file in table folder";
				// 
				// rdbLogToFolder
				// 
				this.rdbLogToFolder.BackColor = System.Drawing.Color.Transparent;
				// 
				// 
				// 
				this.rdbLogToFolder.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
				this.rdbLogToFolder.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
				this.rdbLogToFolder.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
				this.rdbLogToFolder.Location = new System.Drawing.Point(16, 96);
				this.langRes1.SetLRSable(this.rdbLogToFolder, AlleVia.Common.LRSOption.FontName | AlleVia.Common.LRSOption.Size);
				this.rdbLogToFolder.Name = "rdbLogToFolder";
				this.rdbLogToFolder.Size = new System.Drawing.Size(127, 16);
				this.rdbLogToFolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
				this.rdbLogToFolder.TabIndex = 3;
				this.rdbLogToFolder.Text = "Log to specific folder:";
				// 
				// rdbLogToWindow
				// 
				this.rdbLogToWindow.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
					| System.Windows.Forms.AnchorStyles.Right)));
				this.rdbLogToWindow.BackColor = System.Drawing.Color.Transparent;
				// 
				// 
				// 
				this.rdbLogToWindow.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
				this.rdbLogToWindow.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
				this.rdbLogToWindow.Checked = true;
				this.rdbLogToWindow.CheckState = System.Windows.Forms.CheckState.Checked;
				this.rdbLogToWindow.CheckValue = "Y";
				this.rdbLogToWindow.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
				this.rdbLogToWindow.Location = new System.Drawing.Point(16, 48);
				this.langRes1.SetLRSable(this.rdbLogToWindow, AlleVia.Common.LRSOption.FontName | AlleVia.Common.LRSOption.Size);
				this.rdbLogToWindow.Name = "rdbLogToWindow";
				this.rdbLogToWindow.Size = new System.Drawing.Size(117, 16);
				this.rdbLogToWindow.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
				this.rdbLogToWindow.TabIndex = 1;
				this.rdbLogToWindow.Text = "Log to window only";
				// 
				// rdbNoLog
				// 
				this.rdbNoLog.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
					| System.Windows.Forms.AnchorStyles.Right)));
				this.rdbNoLog.BackColor = System.Drawing.Color.Transparent;
				// 
				// 
				// 
				this.rdbNoLog.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
				this.rdbNoLog.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
				this.rdbNoLog.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
				this.rdbNoLog.Location = new System.Drawing.Point(16, 24);
				this.langRes1.SetLRSable(this.rdbNoLog, AlleVia.Common.LRSOption.FontName | AlleVia.Common.LRSOption.Size);
				this.rdbNoLog.Name = "rdbNoLog";
				this.rdbNoLog.Size = new System.Drawing.Size(75, 16);
				this.rdbNoLog.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
				this.rdbNoLog.TabIndex = 0;
				this.rdbNoLog.Text = "No logging";
				// 
				// LoggingOptions
				// 
                this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
				this.Controls.Add(this.grbLogOptions);
				this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.FontName | AlleVia.Common.LRSOption.Size);
				this.Name = "LoggingOptions";
				this.Size = new System.Drawing.Size(388, 196);
				((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
				this.grbLogOptions.ResumeLayout(false);
				this.grbLogOptions.PerformLayout();
				this.ResumeLayout(false);

		}


		#endregion
		public delegate void LogModeChangedEventHandler(SMAP.Base.LogMan.LOG_MODE lm);
		/// <summary>
		/// Raised by the m_LogMode setter with the new mode, and only when the value actually
		/// differs.
		/// </summary>
		public event LogModeChangedEventHandler LogModeChanged;
		
		#region LogMode
		private SMAP.Base.LogMan.LOG_MODE _LogMode;
		protected SMAP.Base.LogMan.LOG_MODE m_LogMode{
			get{
				return _LogMode;
				}
			set{
				// Assigning the same mode again raises nothing; for example, switching from table
				// folder to specific folder keeps FILE and fires no event.
				if(value != _LogMode){
					_LogMode = value;
					if(LogModeChanged != null){
						LogModeChanged(_LogMode);
						}
					}
				}
			}
        
		/// <summary>
		/// Read-only from outside; the mode changes only through the radio handlers.
		/// </summary>
		public SMAP.Base.LogMan.LOG_MODE LogMode{
			get{ return _LogMode;}
			}
		#endregion
        
		#region LogOptions Event Handlers
		
		/// <summary>
		/// Only the checked side sets the mode; the unchecked side just re-enables append, which is
		/// off only while no-logging is selected.
		/// </summary>
		private void rdbNoLog_CheckedChanged(object sender, System.EventArgs e){
			if (rdbNoLog.Checked){
				m_LogMode = SMAP.Base.LogMan.LOG_MODE.NO;
				chkAppend.Enabled = false;
				}
			else{
				chkAppend.Enabled = true;
				}
			}
		private void rdbLogToWindow_CheckedChanged(object sender, System.EventArgs e){
			if(rdbLogToWindow.Checked){
				m_LogMode = SMAP.Base.LogMan.LOG_MODE.BOX;
				}
			}
		/// <summary>
		/// Both file options map to FILE and both handlers set chkIncludeTime.Enabled, so whichever
		/// handler runs last decides its state.
		/// </summary>
		private void rdbLogToTable_CheckedChanged(object sender, System.EventArgs e){
			if (rdbLogToTable.Checked){
				m_LogMode = SMAP.Base.LogMan.LOG_MODE.FILE;
				chkIncludeTime.Enabled = true;
				}
			else{
				chkIncludeTime.Enabled = false;
				}
			}
		/// <summary>
		/// If the folder box is empty, the browse dialog opens; if it is still empty afterwards,
		/// the selection falls back to the table-folder option, which also uses FILE mode.
		/// </summary>
		private void rdbLogToFolder_CheckedChanged(object sender, System.EventArgs e){
			bool barry = rdbLogToFolder.Checked;
			this.txtLogFolder.Enabled = barry;
			this.btnLogFolder.Enabled = barry;
			this.chkIncludeTime.Enabled = barry;
			if(barry){
				m_LogMode = SMAP.Base.LogMan.LOG_MODE.FILE;
				if(string.IsNullOrEmpty(this.txtLogFolder.Text)){
					this.btnLogFolder_Click(null, null);
					}
				if(string.IsNullOrEmpty(this.txtLogFolder.Text)){
					this.rdbLogToFolder.Checked = false;
					this.rdbLogToTable.Checked = true;
					}
				}
			}
		
		private void btnLogFolder_Click(object sender, System.EventArgs e){
			string sOutput = this.txtLogFolder.Text;
			// The current text is passed by ref as the starting value, and whatever Browse leaves
			// in sOutput is written back to the box.
			SMAP.Base.FileServer.Browse(this.FindForm(), ref sOutput, this.rdbLogToFolder.Text, SMAP.Base.FileServer.BROWSE_STYLE.bsFolderOnly, "", "", false, "", true);
			this.txtLogFolder.Text = sOutput;
			}
		
		/// <summary>
		/// The getter always returns false, so only the setter matters; disabling this option while
		/// it is checked moves the selection to the table-folder option.
		/// </summary>
		private bool rdbNoLog_Enabled{
			get{
				return false;
				}
			set{
				rdbNoLog.Enabled = value;
				if (! rdbNoLog.Enabled & rdbNoLog.Checked){
					rdbNoLog.Checked = false;
					rdbLogToTable.Checked = true;
					}
				}
			}
		
		private bool rdbLogToWindow_Enabled{
			get{
				return false;
				}
			set{
				rdbLogToWindow.Enabled = value;
				if ( !rdbLogToWindow.Enabled & rdbLogToWindow.Checked){
					this.rdbLogToWindow.Checked = false;
					rdbLogToTable.Checked = true;
					}
				}
			}
		
		
        
		/// <summary>
		/// The file name comes from strFolder in both branches, and only the folder differs: the
		/// text box for a specific folder, otherwise the parent of strOutput. An empty folder falls
		/// back to the executable's directory. LogMode is set before the name is generated and the
		/// log is started.
		/// </summary>
		public void StartLogging(SMAP.Base.FileLogMan lm, string strFolder, string strOutput){
			string sFolder = "";
			string sFile = "";
			if (rdbLogToFolder.Checked){
				sFolder = this.txtLogFolder.Text;
				sFile = SMAP.Base.FileServer.GetFileName(strFolder);
				}
			else{
                sFolder = SMAP.Base.FileServer.GetParentFolderName(strOutput);
                sFile = SMAP.Base.FileServer.GetFileName(strFolder);
				}
			lm.LogMode = this.m_LogMode;

            if(string.IsNullOrEmpty(sFolder)){
    			sFolder = SMAP.Base.FileServer.GetParentFolderName(Application.ExecutablePath);
            	}
            lm.GenerateName(sFolder, sFile, this.chkIncludeTime.Checked);
			lm.StartLog(this.chkAppend.Checked, true);
			lm.bCriticalMessageBox = !this.chkSilentMode.Checked;

			}
        
		/// <summary>
		/// Answering anything but Yes unchecks the box, which runs this handler again in the
		/// unchecked state, re-enabling both options, before this call returns.
		/// </summary>
		private void chkSilentMode_CheckedChanged(object sender, EventArgs e) {
			if(this.chkSilentMode.Checked){
				if (SMAP.Base.Controls.MsgBox.Create().Show(SMAP.Base.LocalLRS.GetStr("strConfirmSilentMode"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, SMAP.Base.Branding.AppName) != DialogResult.Yes){
					this.chkSilentMode.Checked = false;
					return;
					}
				}
			// Silent mode disables no-logging and window-only; if either was selected, the
			// selection moves to the table-folder option.
			rdbNoLog_Enabled = !this.chkSilentMode.Checked;
			rdbLogToWindow_Enabled = !this.chkSilentMode.Checked;
			}
		#endregion
		#region Get/Set Methods
		/// <summary>
		/// After each control is loaded, the handlers are replayed with null arguments so the
		/// enabled states and m_LogMode follow the restored values. The folder handler runs first
		/// because its empty-path fallback may change the radio selection before the others run.
		/// </summary>
		public void GetSet(){
			SMAP.Base.FormSet.GetSet(this.txtLogFolder);
			SMAP.Base.FormSet.GetSet(this.chkAppend);
			SMAP.Base.FormSet.GetSet(this.chkIncludeTime);
            SMAP.Base.FormSet.GetSet(this.chkSilentMode);
			SMAP.Base.FormSet.GetSet(this.rdbLogToFolder);
			SMAP.Base.FormSet.GetSet(this.rdbLogToTable);
			SMAP.Base.FormSet.GetSet(this.rdbLogToWindow);
			SMAP.Base.FormSet.GetSet(this.rdbNoLog);
			rdbLogToFolder_CheckedChanged(null, null);
			rdbLogToTable_CheckedChanged(null, null);
			rdbLogToWindow_CheckedChanged(null, null);
			rdbNoLog_CheckedChanged(null, null);
			}
		
		/// <summary>
		/// Saves the same eight controls that GetSet restores.
		/// </summary>
		public void SaveSet(){
			SMAP.Base.FormSet.SaveSet(this.txtLogFolder);
			SMAP.Base.FormSet.SaveSet(this.chkAppend);
			SMAP.Base.FormSet.SaveSet(this.chkIncludeTime);
			SMAP.Base.FormSet.SaveSet(this.chkSilentMode);
			SMAP.Base.FormSet.SaveSet(this.rdbLogToFolder);
			SMAP.Base.FormSet.SaveSet(this.rdbLogToTable);
			SMAP.Base.FormSet.SaveSet(this.rdbLogToWindow);
			SMAP.Base.FormSet.SaveSet(this.rdbNoLog);
			}
		#endregion
		
		/// <summary>
		/// Matches the browse button's height to the text box beside it.
		/// </summary>
		private void LoggingOptions_Load(object sender, EventArgs e){
			this.btnLogFolder.Height = this.txtLogFolder.Height;
			}
		}

    #region Toolbar
   
    public class OnceScalingToolbar: C1.Win.C1Command.C1ToolBar
    {
        public OnceScalingToolbar()
            : base() 
        {
        }
        /// <summary>
        /// Set after the first scaling pass and checked on every later one; setting IsScaled to
        /// false allows one more pass.
        /// </summary>
        protected bool mIsScaled;

        protected override void ScaleControl(System.Drawing.SizeF factor, System.Windows.Forms.BoundsSpecified specified)
        {
            if (mIsScaled)
                return;
            base.ScaleControl(factor, specified);
            mIsScaled = true;
        }
        public bool IsScaled
        {
            get { return mIsScaled; }
            set { this.mIsScaled = value; }
        }
    }
    
    #endregion
    }
