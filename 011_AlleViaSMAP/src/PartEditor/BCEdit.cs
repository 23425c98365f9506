/*
 * A WinForms user control that edits the BC stream of an EditReport and the report's PartType
 * code. A checkbox turns the stream on or off, a combo picks its class, and either one part-type
 * combo or two or three linked level combos build the dotted PartType string. LoadData fills the
 * controls once per Report assignment, with bCodeChange set so the change handlers skip
 * programmatic updates. UpdateView then sets enabled states and re-selects combos from PartType.
 * Changing or removing the class asks the user first, then calls LoadBC, refills the combos in
 * UpdatePTView and reloads the grid and help panel.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.Collections.Specialized;
using Microsoft.VisualBasic;

using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.Common.Streams;
using AlleVia.Common.UserInterfaces.Controls;

using ComboBoxEx = DevComponents.DotNetBar.Controls.ComboBoxEx;

namespace AlleVia.SMAP.PartEditor
{
	/// <summary>
	/// Summary description for BCEdit.
	/// </summary>
	public class BCEdit : ControlC, I_EditControl
	{
		#region Local definitions and members
		/// <summary>
		/// LoadInfo indexes this array by cmbBCType.SelectedIndex, so its order must follow
		/// BCStream.AllClasses. A class added there without an entry here makes LoadInfo index past
		/// the end.
		/// </summary>
		private static readonly string[] strPicNames = new string[] {"bc_screws","bc_screws","bc_washers","bc_nuts"};
		protected EditReport er;
		private System.ComponentModel.IContainer components;
		private CheckBoxC chkBC;
		private LabelC lblBCType;
		private ComboC cmbBCType;
		private LabelC lblPartType;
		private ComboC cmbPartType;
		internal System.Windows.Forms.TableLayoutPanel tlpPartType;
		private ComboC cmbPT2;
		private ComboC cmbPT1;
		private LabelC lblDot1;
		private ComboC cmbPT3;
		private LabelC lblDot2;
		private AbsolutePanelC pnlMain;
		private EditBCGrid fxgBC;
		#endregion
		#region Local methods
		public BCEdit()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// Handlers are attached after InitializeComponent, so designer property setup does not
			// raise them.
			this.cmbPT3.SelectedIndexChanged += cmbPT3_SelectedIndexChanged;
			this.cmbPT1.SelectedIndexChanged += cmbPT1_SelectedIndexChanged;
			this.cmbPT2.SelectedIndexChanged += cmbPT2_SelectedIndexChanged;
			this.cmbPartType.SelectedIndexChanged += cmbPartType_SelectedIndexChanged;
			this.cmbBCType.SelectedIndexChanged += cmbBCType_SelectedIndexChanged;
			this.chkBC.CheckedChanged += chkBC_CheckedChanged;
			try
			{
				this.lblPartType.Text = LocalLRS.GetStr("strPartType") + ":";
				// Items are added in AllClasses order, so a combo index maps straight to an
				// AllClasses index everywhere in this class. Selecting index 0 raises the class
				// handler, which returns at once because no report is set yet.
				for(int i=0; i<BCStream.AllClasses.Length; i++)
					this.cmbBCType.Items.Add(BCStream.ClassToString(BCStream.AllClasses[i]));
				this.cmbBCType.SelectedIndex = 0;
			}
			catch(Exception) {}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BCEdit));
			this.langRes1.CallInEndInit = true;
			this.langRes1.ControlClass = "BCEdit";
			this.chkBC = new CheckBoxC();
			this.lblBCType = new LabelC();
			this.cmbBCType = new ComboC();
			this.lblPartType = new LabelC();
			this.cmbPartType = new ComboC();
			this.tlpPartType = new System.Windows.Forms.TableLayoutPanel();
			this.lblDot2 = new LabelC();
			this.cmbPT3 = new ComboC();
			this.lblDot1 = new LabelC();
			this.cmbPT1 = new ComboC();
			this.cmbPT2 = new ComboC();
			this.fxgBC = new EditBCGrid();
			this.pnlMain = new AbsolutePanelC();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			this.pnlMain.SuspendLayout();
			this.tlpPartType.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.fxgBC)).BeginInit();
			this.SuspendLayout();
			// 
			// pnlMain
			// 
			this.langRes1.SetLRSable(this.lblPartType, AlleVia.Common.LRSOption.True);
			this.langRes1.SetLRSable(this.lblBCType, AlleVia.Common.LRSOption.True);
			this.langRes1.SetLRSable(this.chkBC, AlleVia.Common.LRSOption.True);
			this.pnlMain.CanvasColor = System.Drawing.SystemColors.Control;
			this.pnlMain.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.pnlMain.Controls.Add(this.cmbPartType);
			this.pnlMain.Controls.Add(this.lblPartType);
			this.pnlMain.Controls.Add(this.tlpPartType);
			this.pnlMain.Controls.Add(this.fxgBC);
			this.pnlMain.Controls.Add(this.cmbBCType);
			this.pnlMain.Controls.Add(this.chkBC);
			this.pnlMain.Controls.Add(this.lblBCType);
			this.pnlMain.DisabledBackColor = System.Drawing.Color.Empty;
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMain.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.pnlMain.Location = new System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.pnlMain, AlleVia.Common.LRSOption.Parent);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(530, 338);
			this.pnlMain.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.pnlMain.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.pnlMain.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.pnlMain.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.pnlMain.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.pnlMain.Style.GradientAngle = 90;
			this.pnlMain.TabIndex = 0;
			this.pnlMain.Text = "AbsolutePanelC1";
			// 
			// chkBC
			// 
			this.chkBC.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.chkBC.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.chkBC.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.chkBC.Location = new System.Drawing.Point(8, 7);
			this.chkBC.Name = "chkBC";
			this.chkBC.Size = new System.Drawing.Size(77, 16);
			this.chkBC.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.chkBC.TabIndex = 0;
			this.chkBC.Text = "BC enabled";
			// 
			// lblBCType
			// 
			this.lblBCType.AutoSize = false;
			this.lblBCType.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.lblBCType.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblBCType.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.lblBCType.Location = new System.Drawing.Point(8, 31);
			this.lblBCType.Name = "lblBCType";
			this.lblBCType.Size = new System.Drawing.Size(130, 21);
			this.lblBCType.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblBCType.TabIndex = 2;
			this.lblBCType.Text = "BC Type:";
			// 
			// cmbBCType
			// 
			this.cmbBCType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbBCType.Enabled = false;
			this.cmbBCType.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.cmbBCType.ForeColor = System.Drawing.Color.Black;
			this.cmbBCType.ItemHeight = 13;
			this.cmbBCType.Location = new System.Drawing.Point(144, 31);
			this.langRes1.SetLRSable(this.cmbBCType, AlleVia.Common.LRSOption.Parent);
			this.cmbBCType.Name = "cmbBCType";
			this.cmbBCType.Size = new System.Drawing.Size(164, 21);
			this.cmbBCType.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbBCType.TabIndex = 3;
			// 
			// lblPartType
			// 
			this.lblPartType.AutoSize = false;
			this.lblPartType.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.lblPartType.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblPartType.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.lblPartType.Location = new System.Drawing.Point(8, 58);
			this.lblPartType.Name = "lblPartType";
			this.lblPartType.Size = new System.Drawing.Size(128, 21);
			this.lblPartType.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblPartType.TabIndex = 4;
			this.lblPartType.Text = "Part Type:";
			// 
			// cmbPartType
			// 
			this.cmbPartType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbPartType.Enabled = false;
			this.cmbPartType.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.cmbPartType.ForeColor = System.Drawing.Color.Black;
			this.cmbPartType.ItemHeight = 13;
			this.cmbPartType.Location = new System.Drawing.Point(144, 58);
			this.langRes1.SetLRSable(this.cmbPartType, AlleVia.Common.LRSOption.Parent);
			this.cmbPartType.Name = "cmbPartType";
			this.cmbPartType.Size = new System.Drawing.Size(164, 21);
			this.cmbPartType.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbPartType.TabIndex = 6;
			// 
			// tlpPartType
			// 
			this.tlpPartType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right));
			this.tlpPartType.ColumnCount = 5;
			this.tlpPartType.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
			this.tlpPartType.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.tlpPartType.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334F));
			this.tlpPartType.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.tlpPartType.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334F));
			this.tlpPartType.Controls.Add(this.cmbPT2, 2, 0);
			this.tlpPartType.Controls.Add(this.cmbPT1, 0, 0);
			this.tlpPartType.Controls.Add(this.lblDot1, 1, 0);
			this.tlpPartType.Controls.Add(this.cmbPT3, 4, 0);
			this.tlpPartType.Controls.Add(this.lblDot2, 3, 0);
			this.tlpPartType.Enabled = false;
			this.tlpPartType.Location = new System.Drawing.Point(144, 55);
			this.langRes1.SetLRSable(this.tlpPartType, AlleVia.Common.LRSOption.True);
			this.tlpPartType.Name = "tlpPartType";
			this.tlpPartType.RowCount = 1;
			this.tlpPartType.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tlpPartType.Size = new System.Drawing.Size(385, 27);
			this.tlpPartType.TabIndex = 5;
			this.tlpPartType.Visible = false;
			// 
			// lblDot2
			// 
			this.lblDot2.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.lblDot2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblDot2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblDot2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblDot2.Location = new System.Drawing.Point(254, 3);
			this.lblDot2.LRSable = AlleVia.Common.LRSOption.Parent;
			this.langRes1.SetLRSable(this.lblDot2, AlleVia.Common.LRSOption.Parent);
			this.lblDot2.Name = "lblDot2";
			this.lblDot2.Size = new System.Drawing.Size(6, 16);
			this.lblDot2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblDot2.TabIndex = 3;
			this.lblDot2.Text = ".";
			this.lblDot2.TextAlignment = System.Drawing.StringAlignment.Center;
			// 
			// cmbPT3
			// 
			this.cmbPT3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbPT3.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cmbPT3.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.cmbPT3.ForeColor = System.Drawing.Color.Black;
			this.cmbPT3.ItemHeight = 13;
			this.cmbPT3.Location = new System.Drawing.Point(269, 3);
			this.langRes1.SetLRSable(this.cmbPT3, AlleVia.Common.LRSOption.Parent);
			this.cmbPT3.Name = "cmbPT3";
			this.cmbPT3.Size = new System.Drawing.Size(113, 21);
			this.cmbPT3.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbPT3.TabIndex = 4;
			// 
			// lblDot1
			// 
			this.lblDot1.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.lblDot1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblDot1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblDot1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblDot1.Location = new System.Drawing.Point(121, 3);
			this.langRes1.SetLRSable(this.lblDot1, AlleVia.Common.LRSOption.Parent);
			this.lblDot1.Name = "lblDot1";
			this.lblDot1.Size = new System.Drawing.Size(6, 16);
			this.lblDot1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblDot1.TabIndex = 1;
			this.lblDot1.Text = ".";
			this.lblDot1.TextAlignment = System.Drawing.StringAlignment.Center;
			// 
			// cmbPT1
			// 
			this.cmbPT1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbPT1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cmbPT1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.cmbPT1.ForeColor = System.Drawing.Color.Black;
			this.cmbPT1.ItemHeight = 13;
			this.cmbPT1.Location = new System.Drawing.Point(0, 3);
			this.langRes1.SetLRSable(this.cmbPT1, AlleVia.Common.LRSOption.False);
			this.cmbPT1.Name = "cmbPT1";
			this.cmbPT1.Size = new System.Drawing.Size(112, 21);
			this.cmbPT1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbPT1.TabIndex = 0;
			// 
			// cmbPT2
			// 
			this.cmbPT2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbPT2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cmbPT2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.cmbPT2.ForeColor = System.Drawing.Color.Black;
			this.cmbPT2.ItemHeight = 13;
			this.cmbPT2.Location = new System.Drawing.Point(136, 3);
			this.langRes1.SetLRSable(this.cmbPT2, AlleVia.Common.LRSOption.Parent);
			this.cmbPT2.Name = "cmbPT2";
			this.cmbPT2.Size = new System.Drawing.Size(112, 21);
			this.cmbPT2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbPT2.TabIndex = 2;
			// 
			// fxgBC
			// 
			this.fxgBC.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
			this.fxgBC.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
						| System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right));
			this.fxgBC.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
			this.fxgBC.ColumnInfo = "2,0,0,0,0,100,Columns:0{Width:122;}\t1{Width:124;}\t";
			this.langRes1.SetLRSable(this.fxgBC, AlleVia.Common.LRSOption.Parent);
			this.fxgBC.ExtendLastCol = true;
			this.fxgBC.Location = new System.Drawing.Point(0, 94);
			this.fxgBC.Name = "fxgBC";
			this.fxgBC.Rows.Count = 1;
			this.fxgBC.Rows.DefaultSize = 20;
			this.fxgBC.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell;
			this.fxgBC.Size = new System.Drawing.Size(530, 244);
			this.fxgBC.StyleInfo = resources.GetString("fxgBC.StyleInfo");
			this.fxgBC.TabIndex = 7;
			// 
			// BCEdit
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.Controls.Add(this.pnlMain);
			this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Parent);
			this.Name = "BCEdit";
			this.Size = new System.Drawing.Size(530, 338);
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			this.pnlMain.ResumeLayout(false);
			this.pnlMain.PerformLayout();
			this.tlpPartType.ResumeLayout(false);
			this.tlpPartType.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.fxgBC)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		#region Properties
		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual EditReport Report
		{
			get 
			{
				return er; 
			}
			set 
			{ 
				// Clearing bLoaded makes the next LoadData read the new report instead of
				// returning early.
				er = value; 
				fxgBC.Report = value; 
				bLoaded = false; 
			}
		}
		#endregion
		#endregion

		#region I_EditControl Members
		public virtual void SetMode(EDIT_MODE em, PART_TYPE pt)
		{
			// The mode is stored before UpdateView because UpdateView reads em to decide enabled
			// states.
			this.em = em;
			UpdateView();
			fxgBC.SetMode(em, pt);
		}

		public void UpdateView()
		{
			// Requires Report to be set. Fastener systems cannot toggle BC here because LoadData
			// forces it on for them.
			chkBC.Enabled = em>=EDIT_MODE.EM_UPDATING && (er.pt&PART_TYPE.VAL_FASTENER_SYSTEM) != PART_TYPE.VAL_FASTENER_SYSTEM;
			cmbBCType.Enabled = chkBC.Checked && em>=EDIT_MODE.EM_UPDATING;
			cmbPartType.Enabled = chkBC.Checked && em>=EDIT_MODE.EM_UPDATING;
			tlpPartType.Enabled = chkBC.Checked && em>=EDIT_MODE.EM_UPDATING;
			fxgBC.Enabled = chkBC.Checked && em>=EDIT_MODE.EM_UPDATING;
			fxgBC.UpdateView();
			if(er != null && er.bc != null)
			{
				switch(BCStream.AllClasses[cmbBCType.SelectedIndex]) 
				{
					case BCStream.BC_CLASS.CLASS_GROUP_A:
						string[] ptA = er.PartType.Split('.');
						if(ptA.Length == 4 && ptA[0] == "11")
						{
							try 
							{
								cmbPT1.SelectedItem = StdCodeHelper.GetNodeText("A." + ptA[1]);
								cmbPT2.SelectedItem = StdCodeHelper.GetNodeText("B." + ptA[2]);
								cmbPT3.SelectedItem = StdCodeHelper.GetNodeText("C." + ptA[3]);
							}
							catch(Exception) 
							{
								cmbPT1.SelectedIndex = -1;
								cmbPT2.SelectedIndex = -1;
								cmbPT3.SelectedIndex = -1;
							}
						}
						else
						{
							cmbPT1.SelectedIndex = -1;
							cmbPT2.SelectedIndex = -1;
							cmbPT3.SelectedIndex = -1;
						}
						break;
					case BCStream.BC_CLASS.CLASS_GROUP_B:
						string[] ptB = er.PartType.Split('.');
						if(ptB.Length == 4 && ptB[0] == "12")
						{
							try 
							{
								cmbPT1.SelectedItem = StdCodeHelper.GetNodeText("A." + ptB[1]);
								cmbPT2.SelectedItem = StdCodeHelper.GetNodeText("B." + ptB[2]);
								cmbPT3.SelectedItem = StdCodeHelper.GetNodeText("C." + ptB[3]);
							}
							catch(Exception) 
							{
								cmbPT1.SelectedIndex = -1;
								cmbPT2.SelectedIndex = -1;
								cmbPT3.SelectedIndex = -1;
							}
						}
						else
						{
							cmbPT1.SelectedIndex = -1;
							cmbPT2.SelectedIndex = -1;
							cmbPT3.SelectedIndex = -1;
						}
						break;
					// Group D codes have three parts ("13.x.y") and use the M and N trees. The
					// third combo is cleared first.
					case BCStream.BC_CLASS.CLASS_GROUP_D:
						cmbPT3.SelectedIndex = -1;
						string[] ptD = er.PartType.Split('.');
						if(ptD.Length == 3 && ptD[0] == "13")
						{
							try 
							{
								cmbPT1.SelectedItem = StdCodeHelper.GetNodeText("M." + ptD[1]);
								cmbPT2.SelectedItem = StdCodeHelper.GetNodeText("N." + ptD[2]);
							}
							catch(Exception) 
							{
								cmbPT1.SelectedIndex = -1;
								cmbPT2.SelectedIndex = -1;
							}
						}
						else
						{
							cmbPT1.SelectedIndex = -1;
							cmbPT2.SelectedIndex = -1;
						}
						break;
					case BCStream.BC_CLASS.CLASS_GROUP_E:
						// A text is selected only if it is already in the list; otherwise the
						// selection is cleared.
						string pt = StdCodeHelper.GetNodeText(er.PartType);
						if(pt != null && cmbPartType.Items.Contains(pt))
							cmbPartType.SelectedItem = pt;
						else
							cmbPartType.SelectedIndex = -1;
						break;
				}
			}
		}
		public event WantFocusEventHandler WantFocus;
		public delegate void WantFocusEventHandler();

		public bool Validate(PART_TYPE pt, LogMan lm)
		{
			// Fails only when BC is on but no class is chosen. It logs the message and raises
			// WantFocus so the host can bring this control forward.
			if(chkBC.Checked && cmbBCType.SelectedIndex<0) 
			{
				lm.Log(LRS.Instance["AlleVia.SMAP.PartEditor","peSelectBCType"],MsgBoxStyle.Exclamation, LogMan.LOG_MODE.ALL);
				if(WantFocus != null)
					WantFocus();
				return false;
			}
			return true;
		}

		public void LoadData()
		{
			if(bLoaded) return;
			// While bCodeChange is set, the checkbox and class combo handlers return without
			// acting.
			bCodeChange = true;
			if(er.bc == null)
			{
				if((er.pt & PART_TYPE.VAL_FASTENER_SYSTEM) == PART_TYPE.VAL_FASTENER_SYSTEM)
				{
					// bCodeChange is cleared before checking the box, so chkBC_CheckedChanged runs
					// and creates a group A stream. No event fires if the box was already checked.
					bCodeChange = false;
					chkBC.Checked = true;
				}
				else
				{
					chkBC.Checked = false;
					cmbBCType.SelectedIndex = -1;
					nBCPrevSel = -1;
				}
			}
			else
			{
				chkBC.Checked = true;
				// Selecting by class name under bCodeChange does not update nBCPrevSel inside the
				// handler, so it is recorded explicitly below.
				cmbBCType.SelectedItem = er.bc.bcClassName;
				UpdatePTView(er.bc.bcClass);
				nBCPrevSel = cmbBCType.SelectedIndex;
			}
			fxgBC.LoadData();
			UpdateView();
			bCodeChange = false;
			bLoaded = true;
		}

		private bool bLoaded, bCodeChange;
		private bool bBCSelecting;
		private EDIT_MODE em;
		public bool ReloadOnSwitch { get { return true; } }

		public void SaveData()
		{
			// Unchecks silently under bCodeChange, so the handler neither prompts nor clears
			// er.bc.
			if(chkBC.Checked && cmbBCType.SelectedIndex<0)
			{
				bCodeChange = true;
				chkBC.Checked = false;
				bCodeChange = false;
			}
		}
		#endregion

		#region Control callback
		private void chkBC_CheckedChanged(object sender, EventArgs e)
		{
			// Checking creates a group A stream only when none exists. Unchecking removes the
			// stream without asking if no class is selected, and asks for confirmation otherwise.
			if(bCodeChange || er == null) return; // No change here, let UpdateView happen once

			if(chkBC.Checked)
			{
				if(er.bc == null)
				{
					er.bc = new BCStream();
					er.LoadBC(BCStream.BC_CLASS.CLASS_GROUP_A);
					// bBCSelecting makes the class handler only record index 0 as the previous
					// selection, with no prompt and no reload.
					bBCSelecting = true;
					cmbBCType.SelectedIndex = 0;
					bBCSelecting = false;
					UpdatePTView(BCStream.BC_CLASS.CLASS_GROUP_A);
					LoadInfo(true);
				}
			}
			else
			{
				if(er.bc != null) 
				{
					if(cmbBCType.SelectedIndex < 0 || 
						AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(LRS.Instance["AlleVia.SMAP.PartEditor","peConfirmRemoveBCStream"],MessageBoxButtons.YesNo,MessageBoxIcon.Exclamation,LogMan.strApp) == DialogResult.Yes)
					{
						er.bc = null;
						er.LoadBC(BCStream.BC_CLASS.CLASS_NONE);
						bBCSelecting = true;
						// Clearing the level combos raises UpdatePTs, which returns because the
						// class index is now -1.
						cmbBCType.SelectedIndex = -1;
						bBCSelecting = false;
						cmbPartType.SelectedIndex = -1;
						cmbPT1.SelectedIndex = -1;
						cmbPT2.SelectedIndex = -1;
						cmbPT3.SelectedIndex = -1;
					}
					else
					{
						// Re-checking raises this handler again. Because er.bc still exists, that
						// call only refreshes the view, and the return here skips a second
						// refresh.
						chkBC.Checked = true;
						return;
					}
				}
			}
			UpdateView();
		}

		private int nBCPrevSel = -1;
		private void cmbBCType_SelectedIndexChanged(object sender, EventArgs e)
		{
			if(bCodeChange || er == null) return; // No change here, let UpdateView happen once
			// Selections made from code or while hidden are only remembered. Real user changes go
			// on to confirmation and reload.
			if(bBCSelecting || !Visible)
			{
				nBCPrevSel = cmbBCType.SelectedIndex;
				return;
			}
			if(nBCPrevSel == cmbBCType.SelectedIndex)
				return;

			try 
			{
				EditReport r = er;
				if(nBCPrevSel > -1)
				{
					// A change away from an existing class needs confirmation. Declining restores
					// the previous index under bBCSelecting so this handler does not run its
					// reload.
					if(AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(LRS.Instance["AlleVia.SMAP.PartEditor","peConfirmChangeBCStream"],MessageBoxButtons.YesNo,MessageBoxIcon.Question,LogMan.strApp) != DialogResult.Yes)
					{
						bBCSelecting = true;
						cmbBCType.SelectedIndex = nBCPrevSel;
						bBCSelecting = false;
						return;
					}
				}
				BCStream.BC_CLASS bcc = BCStream.AllClasses[cmbBCType.SelectedIndex];
				r.LoadBC(bcc);
				UpdatePTView(bcc);
				fxgBC.LoadData();
				nBCPrevSel = cmbBCType.SelectedIndex;
				UpdateView();
				LoadInfo(true);
			}
			catch(Exception ex)
			{
				PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
			}
		}

		/// <summary>
		/// Groups A, B and C show three level combos filled from trees A, B and C. Group D shows
		/// two levels from M and N. Group E shows the single combo from tree "14". Items are
		/// dictionary keys (display texts), and the values are the codes that GetSelCode reads.
		/// </summary>
		private void UpdatePTView(BCStream.BC_CLASS bcc)
		{
			switch(bcc) 
			{
				case BCStream.BC_CLASS.CLASS_GROUP_A:
				case BCStream.BC_CLASS.CLASS_GROUP_B:
				case BCStream.BC_CLASS.CLASS_GROUP_C:
					tlpPartType.Visible = true;
					cmbPartType.Visible = false;
					cmbPT3.Enabled = true;
					cmbPT3.Visible = true;
					lblDot2.Visible = true;
					// Moves the table so its first combo lines up with cmbPartType.
					tlpPartType.Left = cmbPartType.Left-cmbPT1.Left;
					htPT1 = StdCodeHelper.GetPartTypesByTopCode("A", false, LocalLRS.Lang);
					// The first entry of each level dictionary is dropped before the combo is
					// filled. The "14" list in group E keeps all its entries.
					htPT1.RemoveAt(0);
					cmbPT1.Items.Clear();
					foreach(string key in htPT1.Keys)
						cmbPT1.Items.Add(key);
					htPT2 = StdCodeHelper.GetPartTypesByTopCode("B", false, LocalLRS.Lang);
					htPT2.RemoveAt(0);
					cmbPT2.Items.Clear();
					foreach(string key in htPT2.Keys)
					{
						cmbPT2.Items.Add(key); 
					}
					htPT3 = StdCodeHelper.GetPartTypesByTopCode("C", false, LocalLRS.Lang);
					htPT3.RemoveAt(0);
					cmbPT3.Items.Clear();
					foreach(string key in htPT3.Keys)
						cmbPT3.Items.Add(key);
					// For an empty PartType, selecting index 0 in each combo raises UpdatePTs. It
					// writes a default code only once every level has a selection.
					if(string.IsNullOrEmpty(er.PartType))
					{
						cmbPT1.SelectedIndex = 0;
						cmbPT2.SelectedIndex = 0;
						cmbPT3.SelectedIndex = 0;
					}
					break;
				case BCStream.BC_CLASS.CLASS_GROUP_D:
					tlpPartType.Visible = true;
					cmbPartType.Visible = false;
					cmbPT3.Enabled = false;
					cmbPT3.Visible = false;
					lblDot2.Visible = false;
					tlpPartType.Left = cmbPartType.Left-cmbPT1.Left;
					htPT1 = StdCodeHelper.GetPartTypesByTopCode("M", false, LocalLRS.Lang);
					htPT1.RemoveAt(0);
					cmbPT1.Items.Clear();
					foreach(string key in htPT1.Keys)
						cmbPT1.Items.Add(key);
					htPT2 = StdCodeHelper.GetPartTypesByTopCode("N", false, LocalLRS.Lang);
					htPT2.RemoveAt(0);
					cmbPT2.Items.Clear();
					foreach(string key in htPT2.Keys)
						cmbPT2.Items.Add(key); 
					cmbPT3.Items.Clear();
					if(string.IsNullOrEmpty(er.PartType))
					{
						cmbPT1.SelectedIndex = 0;
						cmbPT2.SelectedIndex = 0;
					}
					break;
				case BCStream.BC_CLASS.CLASS_GROUP_E:
					tlpPartType.Visible = false;
					cmbPartType.Visible = true;
					htPartTypes = StdCodeHelper.GetPartTypesByTopCode("14", false, LocalLRS.Lang);
					cmbPartType.Items.Clear();
					foreach(string key in htPartTypes.Keys)
						cmbPartType.Items.Add(key);
					if(er.PartType != null && er.PartType.StartsWith("14"))
						cmbPartType.SelectedItem = StdCodeHelper.GetNodeText(er.PartType);
					else
						cmbPartType.SelectedIndex = 0;
					break;
			}
		}
		#endregion

		#region I_EditControl members
		public void ShowInfo()
		{
			LoadInfo(false);
		}

		public bool CanShowInfo()
		{
			return true; // Very easy to do
		}
		#endregion

		#region Private methods
		private void LoadInfo(bool bUpdateOnly)
		{
			// No class means no help. ParentForm must be an EditorForm, or the cast throws.
			if(cmbBCType.SelectedIndex < 0) return;
			((EditorForm)this.ParentForm).OnLoadHelp(er.PartType, strPicNames[cmbBCType.SelectedIndex],bUpdateOnly,
				LocalLRS.GetStr("strType","#Details"));
		}
		#endregion

		#region OnChange
		private void cmbPartType_SelectedIndexChanged(object sender, EventArgs e)
		{
			try 
			{
				// Stores the full code held under the selected text, not the text itself.
				if(cmbPartType.SelectedIndex >= 0)
					er.PartType = Convert.ToString(htPartTypes[cmbPartType.SelectedItem]);
			}
			catch(Exception ex)
			{
				PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
			}
		}

		private string GetSelCode(int ci)
		{
			// Looks up the code stored for the level's selected text and returns its last node.
			// Any index other than 1 to 3 gives "0".
			switch(ci) {
				case 1:
					return StdCodeHelper.GetNodeEnd(Convert.ToString(htPT1[cmbPT1.SelectedItem]));
				case 2:
					return StdCodeHelper.GetNodeEnd(Convert.ToString(htPT2[cmbPT2.SelectedItem]));
				case 3:
					return StdCodeHelper.GetNodeEnd(Convert.ToString(htPT3[cmbPT3.SelectedItem]));
				default:
					return "0";
			}
		}

		private void UpdatePTs()
		{
			try
			{
				if(er == null || cmbBCType.SelectedIndex < 0)
					return;
				string pt = "";
				switch(BCStream.AllClasses[cmbBCType.SelectedIndex])
				{
					case BCStream.BC_CLASS.CLASS_GROUP_A:
					case BCStream.BC_CLASS.CLASS_GROUP_C:
						if(cmbPT1.SelectedIndex < 0 || cmbPT2.SelectedIndex < 0 || cmbPT3.SelectedIndex < 0) return;
						pt = "11." + GetSelCode(1) + "." + GetSelCode(2) + "." + GetSelCode(3);
						break;
					case BCStream.BC_CLASS.CLASS_GROUP_B:
						if(cmbPT1.SelectedIndex < 0 || cmbPT2.SelectedIndex < 0 || cmbPT3.SelectedIndex < 0) return;
						pt = "12." + GetSelCode(1) + "." + GetSelCode(2) + "." + GetSelCode(3);
						break;
					case BCStream.BC_CLASS.CLASS_GROUP_D:
						if(cmbPT1.SelectedIndex < 0 || cmbPT2.SelectedIndex < 0) return;
						pt = "13." + GetSelCode(1) + "." + GetSelCode(2);
						break;
				}
				er.PartType = pt;
				LoadInfo(true);
			}
			catch(Exception ex)
			{
				PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
			}
		}
		#endregion

		/// <summary>
		/// Each dictionary maps display text to code. They are refilled by UpdatePTView for the
		/// current class and read by the change handlers and GetSelCode.
		/// </summary>
		private OrderedDictionary htPartTypes = null;

		private OrderedDictionary htPT1 = null;
		private OrderedDictionary htPT2 = null;
		private OrderedDictionary htPT3 = null;
		/// <summary>
		/// A change in any level combo rebuilds the whole PartType from all levels.
		/// </summary>
		private void cmbPT1_SelectedIndexChanged(object sender, EventArgs e)
		{
			UpdatePTs();
		}

		private void cmbPT2_SelectedIndexChanged(object sender, EventArgs e)
		{
			UpdatePTs();
		}

		private void cmbPT3_SelectedIndexChanged(object sender, EventArgs e)
		{
			UpdatePTs();
		}
	}
}
