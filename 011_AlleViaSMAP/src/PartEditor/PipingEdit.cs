/*
 * A WinForms control that edits the piping stream of an EditReport. Checking chkPiping creates the
 * stream through the report, and unchecking it removes the stream after the user confirms.
 * nudCSCount adds or removes input/output coordinate-system pairs, and cmbCS picks which pair the
 * report loads. The part type comes from a catalog list, and for top node "7" three more combos
 * supply sub-codes that are joined into er.PartType. Report must be set before SetMode, LoadData
 * or UpdateView, which read er without a null check. While bCodeChange is true, the handlers
 * ignore control changes made by code.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using AlleVia.Common.Streams;
using AlleVia.Common.Streams.Datasets;
using AlleVia.Common.UserInterfaces;
using AlleVia.Common.UserInterfaces.Controls;
using Mesa=AlleVia.SMAP;
using Base=AlleVia.SMAP.Base;
using BaseCtrls=AlleVia.SMAP.Base.Controls;
using System.ComponentModel;
using System.Collections.Specialized;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace AlleVia.SMAP.PartEditor 
{
	public class PipingEdit:
	AlleVia.Common.UserInterfaces.Controls.ControlC,
	I_EditControl 
	{
    #region vars
    /// <summary>
    /// Maps display text (the keys, shown in cmbPartType) to part type codes (the values), which
    /// the handlers look up by the selected item.
    /// </summary>
    OrderedDictionary htPartTypes;
    /// <summary>
    /// Sub-code lists for top codes "T", "U" and "V". Their keys fill cmbPT1 to cmbPT3, and
    /// GetSelCode reads their values.
    /// </summary>
    OrderedDictionary htPT1, htPT2, htPT3;
    #endregion // vars

    //////////////////////// Constructor ////////////////////////
    public PipingEdit()
		{
      // This call is required by the Windows.Forms Designer.
      InitializeComponent();
      cmbPartType.SelectedIndexChanged += new System.EventHandler(this.cmbPartType_SelectedIndexChanged);
      // All three sub-code combos share one handler, because any change rebuilds the whole part
      // type from all three.
      cmbPT1.SelectedIndexChanged += new System.EventHandler(this.cmbPTX_SelectedIndexChanged);
      cmbPT2.SelectedIndexChanged += new System.EventHandler(this.cmbPTX_SelectedIndexChanged);
      cmbPT3.SelectedIndexChanged += new System.EventHandler(this.cmbPTX_SelectedIndexChanged);
      cmbCS.SelectedIndexChanged += new System.EventHandler(this.cmbCS_SelectedIndexChanged);
      nudCSCount.ValueChanged += new System.EventHandler(this.nudCSCount_ValueChanged);
      chkPiping.CheckedChanged += new System.EventHandler(chkPiping_CheckedChanged);

      this.lblPartType.Text = Base.LocalLRS.GetStr("strPartType") + ":";

      // Any lookup failure is swallowed and can leave some lists empty. The cmbPartType loop below
      // is outside this block, so it still runs and needs htPartTypes to have been assigned.
      try
			{
				htPartTypes = Base.StdCodeHelper.GetPartTypesByCatalog(CATALOG_ID.PIPING , true);

				htPT1 = Base.StdCodeHelper.GetPartTypesByTopCode("T" , false , AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance.Language);
				// Drops the first entry returned for the top code, so that entry is never offered
				// in the combo.
				htPT1.RemoveAt(0);
				this.cmbPT1.Items.Clear();
				foreach(DictionaryEntry de in htPT1)
				{
					cmbPT1.Items.Add(de.Key);
				}

				htPT2 = Base.StdCodeHelper.GetPartTypesByTopCode("U" , false , AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance.Language);
				htPT2.RemoveAt(0);
				cmbPT2.Items.Clear();
				foreach(DictionaryEntry de in htPT2)
				{
					cmbPT2.Items.Add(de.Key);
				}
		
				htPT3 = Base.StdCodeHelper.GetPartTypesByTopCode("V" , false , AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance.Language);
				htPT3.RemoveAt(0);
				cmbPT3.Items.Clear();
				foreach(DictionaryEntry de in htPT3)
				{
					cmbPT3.Items.Add(de.Key);
				}
			}
			catch(Exception exc)
			{
			}

			foreach(string str in htPartTypes.Keys)
			{
				cmbPartType.Items.Add(str);
			}
    }
    //////////////////////// Component Designer generated code ////////////////////////
    protected override void Dispose( bool disposing )
    {
      if( disposing )
      {
	if(components != null)
	{
	  components.Dispose();
	}
      }
      base.Dispose( disposing );
    }

    #region Component Designer generated code
    private System.ComponentModel.IContainer components = null;
    private AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkPiping;
    private AlleVia.Common.UserInterfaces.Controls.IntegerInputC nudCSCount;
    private AlleVia.Common.UserInterfaces.Controls.LabelC lblCSCount;
    private AlleVia.Common.UserInterfaces.Controls.LabelC lblCoordSystem;
    private AlleVia.Common.UserInterfaces.Controls.ComboC cmbCS;
    private AlleVia.Common.UserInterfaces.Controls.LabelC lblPartType;
    private AlleVia.Common.UserInterfaces.Controls.ComboC cmbPartType;
    private AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC pnlMain;
    internal System.Windows.Forms.TableLayoutPanel tlpPartTypes;
    private AlleVia.Common.UserInterfaces.Controls.ComboC cmbPT1;
    private AlleVia.Common.UserInterfaces.Controls.ComboC cmbPT2;
    private AlleVia.Common.UserInterfaces.Controls.LabelC lblPT1;
    private AlleVia.Common.UserInterfaces.Controls.ComboC cmbPT3;
    private AlleVia.Common.UserInterfaces.Controls.LabelC lblPT2;
    /// <summary>
    /// Receives the same report through the Report setter and is driven by this control's LoadData,
    /// SetMode and UpdateView.
    /// </summary>
    private EditPipingGrid fxgPiping;

    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    private void InitializeComponent() 
			{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PipingEdit));
			this.chkPiping = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
			this.nudCSCount = new AlleVia.Common.UserInterfaces.Controls.IntegerInputC();
			this.lblCSCount = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.lblCoordSystem = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.cmbCS = new AlleVia.Common.UserInterfaces.Controls.ComboC();
			this.lblPartType = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.cmbPartType = new AlleVia.Common.UserInterfaces.Controls.ComboC();
			this.pnlMain = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
			this.tlpPartTypes = new System.Windows.Forms.TableLayoutPanel();
			this.cmbPT1 = new AlleVia.Common.UserInterfaces.Controls.ComboC();
			this.lblPT1 = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.cmbPT2 = new AlleVia.Common.UserInterfaces.Controls.ComboC();
			this.lblPT2 = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.cmbPT3 = new AlleVia.Common.UserInterfaces.Controls.ComboC();
			this.fxgPiping = new AlleVia.SMAP.PartEditor.EditPipingGrid();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nudCSCount)).BeginInit();
			this.pnlMain.SuspendLayout();
			this.tlpPartTypes.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.fxgPiping)).BeginInit();
			this.SuspendLayout();
			// 
			// langRes1
			// 
			this.langRes1.CallInEndInit = true;
			this.langRes1.ControlClass = "PipingEdit";
			// 
			// chkPiping
			// 
			this.chkPiping.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.chkPiping.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.chkPiping.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.chkPiping.Location = new System.Drawing.Point(8, 7);
			this.langRes1.SetLRSable(this.chkPiping, AlleVia.Common.LRSOption.NotLRSable);
			this.chkPiping.Name = "chkPiping";
			this.chkPiping.Size = new System.Drawing.Size(93, 16);
			this.chkPiping.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.chkPiping.TabIndex = 0;
			this.chkPiping.Text = "Piping enabled";			// 
			// nudCSCount
			// 
			// 
			// 
			// 
			this.nudCSCount.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.nudCSCount.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.nudCSCount.IsInputReadOnly = true;
			this.nudCSCount.Location = new System.Drawing.Point(144, 60);
			this.langRes1.SetLRSable(this.nudCSCount, AlleVia.Common.LRSOption.LRSable);
			this.nudCSCount.Name = "nudCSCount";
			this.nudCSCount.ShowUpDown = true;
			this.nudCSCount.Size = new System.Drawing.Size(164, 21);
			this.nudCSCount.TabIndex = 5;			// 
			// lblCSCount
			// 
			this.lblCSCount.AutoSize = false;
			this.lblCSCount.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.lblCSCount.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblCSCount.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.lblCSCount.Location = new System.Drawing.Point(8, 60);
			this.langRes1.SetLRSable(this.lblCSCount, AlleVia.Common.LRSOption.NotLRSable);
			this.lblCSCount.Name = "lblCSCount";
			this.lblCSCount.Size = new System.Drawing.Size(79, 21);
			this.lblCSCount.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblCSCount.TabIndex = 4;
			this.lblCSCount.Text = "CS pairs:";			// 
			// lblCoordSystem
			// 
			this.lblCoordSystem.AutoSize = false;
			this.lblCoordSystem.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.lblCoordSystem.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblCoordSystem.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.lblCoordSystem.Location = new System.Drawing.Point(8, 31);
			this.langRes1.SetLRSable(this.lblCoordSystem, AlleVia.Common.LRSOption.NotLRSable);
			this.lblCoordSystem.Name = "lblCoordSystem";
			this.lblCoordSystem.Size = new System.Drawing.Size(130, 21);
			this.lblCoordSystem.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblCoordSystem.TabIndex = 2;
			this.lblCoordSystem.Text = "Coordinate system:";			// 
			// cmbCS
			// 
			this.cmbCS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbCS.Enabled = false;
			this.cmbCS.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.cmbCS.ForeColor = System.Drawing.Color.Black;
			this.cmbCS.Location = new System.Drawing.Point(144, 31);
			this.langRes1.SetLRSable(this.cmbCS, AlleVia.Common.LRSOption.Recursive);
			this.cmbCS.Name = "cmbCS";
			this.cmbCS.Size = new System.Drawing.Size(164, 21);
			this.cmbCS.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbCS.TabIndex = 3;			// 
			// lblPartType
			// 
			this.lblPartType.AutoSize = false;
			this.lblPartType.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.lblPartType.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblPartType.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.lblPartType.Location = new System.Drawing.Point(8, 88);
			this.langRes1.SetLRSable(this.lblPartType, AlleVia.Common.LRSOption.NotLRSable);
			this.lblPartType.Name = "lblPartType";
			this.lblPartType.Size = new System.Drawing.Size(130, 21);
			this.lblPartType.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblPartType.TabIndex = 6;
			this.lblPartType.Text = "Part Type:";			// 
			// cmbPartType
			// 
			this.cmbPartType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbPartType.Enabled = false;
			this.cmbPartType.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.cmbPartType.ForeColor = System.Drawing.Color.Black;
			this.cmbPartType.ItemHeight = 13;
			this.cmbPartType.Location = new System.Drawing.Point(144, 88);
			this.langRes1.SetLRSable(this.cmbPartType, AlleVia.Common.LRSOption.Recursive);
			this.cmbPartType.Name = "cmbPartType";
			this.cmbPartType.Size = new System.Drawing.Size(164, 21);
			this.cmbPartType.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbPartType.TabIndex = 7;			// 
			// pnlMain
			// 
			this.pnlMain.CanvasColor = System.Drawing.SystemColors.Control;
			this.pnlMain.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			// 
			// 
			// 
			this.pnlMain.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.pnlMain.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.pnlMain.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.pnlMain.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.pnlMain.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.pnlMain.Style.GradientAngle = 90;
			this.pnlMain.Controls.Add(this.lblPartType);
			this.pnlMain.Controls.Add(this.fxgPiping);
			this.pnlMain.Controls.Add(this.cmbPartType);
			this.pnlMain.Controls.Add(this.cmbCS);
			this.pnlMain.Controls.Add(this.lblCoordSystem);
			this.pnlMain.Controls.Add(this.lblCSCount);
			this.pnlMain.Controls.Add(this.chkPiping);
			this.pnlMain.Controls.Add(this.nudCSCount);
			this.pnlMain.Controls.Add(this.tlpPartTypes);
			this.pnlMain.DisabledBackColor = System.Drawing.Color.Empty;
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMain.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.pnlMain.Location = new System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.pnlMain, AlleVia.Common.LRSOption.LRSable);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(596, 328);
			this.pnlMain.TabIndex = 0;
			this.pnlMain.Text = "AbsolutePanelC1";			// 
			// tlpPartTypes
			// 
			this.tlpPartTypes.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tlpPartTypes.ColumnCount = 5;
			this.tlpPartTypes.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
			this.tlpPartTypes.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.tlpPartTypes.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334F));
			this.tlpPartTypes.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.tlpPartTypes.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334F));
			this.tlpPartTypes.Controls.Add(this.cmbPT1, 0, 0);
			this.tlpPartTypes.Controls.Add(this.lblPT1, 1, 0);
			this.tlpPartTypes.Controls.Add(this.cmbPT2, 2, 0);
			this.tlpPartTypes.Controls.Add(this.lblPT2, 3, 0);
			this.tlpPartTypes.Controls.Add(this.cmbPT3, 4, 0);
			this.tlpPartTypes.Enabled = false;
			this.tlpPartTypes.Location = new System.Drawing.Point(3, 112);
			this.langRes1.SetLRSable(this.tlpPartTypes, AlleVia.Common.LRSOption.LRSable);
			this.tlpPartTypes.Name = "tlpPartTypes";
			this.tlpPartTypes.RowCount = 1;
			this.tlpPartTypes.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tlpPartTypes.Size = new System.Drawing.Size(590, 27);
			this.tlpPartTypes.TabIndex = 8;
			this.tlpPartTypes.Visible = false;			// 
			// cmbPT1
			// 
			this.cmbPT1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cmbPT1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbPT1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.cmbPT1.ForeColor = System.Drawing.Color.Black;
			this.cmbPT1.ItemHeight = 13;
			this.cmbPT1.Location = new System.Drawing.Point(3, 3);
			this.langRes1.SetLRSable(this.cmbPT1, AlleVia.Common.LRSOption.Recursive);
			this.cmbPT1.Name = "cmbPT1";
			this.cmbPT1.Size = new System.Drawing.Size(180, 21);
			this.cmbPT1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbPT1.TabIndex = 0;			// 
			// lblPT1
			// 
			this.lblPT1.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.lblPT1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblPT1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblPT1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblPT1.Location = new System.Drawing.Point(189, 3);
			this.langRes1.SetLRSable(this.lblPT1, AlleVia.Common.LRSOption.LRSable);
			this.lblPT1.Name = "lblPT1";
			this.lblPT1.Size = new System.Drawing.Size(6, 16);
			this.lblPT1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblPT1.TabIndex = 1;
			this.lblPT1.Text = ".";
			this.lblPT1.TextAlignment = System.Drawing.StringAlignment.Center;			// 
			// cmbPT2
			// 
			this.cmbPT2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cmbPT2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbPT2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.cmbPT2.ForeColor = System.Drawing.Color.Black;
			this.cmbPT2.ItemHeight = 13;
			this.cmbPT2.Location = new System.Drawing.Point(204, 3);
			this.langRes1.SetLRSable(this.cmbPT2, AlleVia.Common.LRSOption.Recursive);
			this.cmbPT2.Name = "cmbPT2";
			this.cmbPT2.Size = new System.Drawing.Size(180, 21);
			this.cmbPT2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbPT2.TabIndex = 2;			// 
			// lblPT2
			// 
			this.lblPT2.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.lblPT2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblPT2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblPT2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblPT2.Location = new System.Drawing.Point(390, 3);
			this.lblPT2.LRSable = AlleVia.Common.LRSOption.LRSable;
			this.langRes1.SetLRSable(this.lblPT2, AlleVia.Common.LRSOption.LRSable);
			this.lblPT2.Name = "lblPT2";
			this.lblPT2.Size = new System.Drawing.Size(6, 16);
			this.lblPT2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblPT2.TabIndex = 3;
			this.lblPT2.Text = ".";
			this.lblPT2.TextAlignment = System.Drawing.StringAlignment.Center;			// 
			// cmbPT3
			// 
			this.cmbPT3.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cmbPT3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbPT3.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.cmbPT3.ForeColor = System.Drawing.Color.Black;
			this.cmbPT3.ItemHeight = 13;
			this.cmbPT3.Location = new System.Drawing.Point(405, 3);
			this.langRes1.SetLRSable(this.cmbPT3, AlleVia.Common.LRSOption.Recursive);
			this.cmbPT3.Name = "cmbPT3";
			this.cmbPT3.Size = new System.Drawing.Size(182, 21);
			this.cmbPT3.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbPT3.TabIndex = 4;			// 
			// fxgPiping
			// 
			this.fxgPiping.AllowSorting = AllowSortingEnum.None;
			this.fxgPiping.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.fxgPiping.BackColor = System.Drawing.Color.AliceBlue;
			this.fxgPiping.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
			this.fxgPiping.ColumnInfo = "2,0,0,0,0,100,Columns:0{Width:122;}\t1{Width:124;}\t";
			this.fxgPiping.ExtendLastCol = true;
			this.fxgPiping.Location = new System.Drawing.Point(0, 144);
			this.langRes1.SetLRSable(this.fxgPiping, AlleVia.Common.LRSOption.LRSable);
			this.fxgPiping.Name = "fxgPiping";
			this.fxgPiping.Rows.Count = 1;
			this.fxgPiping.Rows.DefaultSize = 20;
			this.fxgPiping.SelectionMode = SelectionModeEnum.Cell;
			this.fxgPiping.Size = new System.Drawing.Size(596, 264);
			this.fxgPiping.StyleInfo = resources.GetString("fxgPiping.StyleInfo");
			this.fxgPiping.TabIndex = 9;
			// 
			// PipingEdit
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96, 96);
			this.Controls.Add(this.pnlMain);
			this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.NotLRSable);
			this.Name = "PipingEdit";
			this.Size = new System.Drawing.Size(596, 338);
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nudCSCount)).EndInit();
			this.pnlMain.ResumeLayout(false);
			this.pnlMain.PerformLayout();
			this.tlpPartTypes.ResumeLayout(false);
			this.tlpPartTypes.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.fxgPiping)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

    #region delegates
    /// <summary>
    /// Raised by Validate when custom validation of the piping stream fails.
    /// </summary>
    public delegate void WantFocusEventHandler();
    #endregion // delegates

    #region props
    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public virtual EditReport Report
    {
      get{return er;}
      // Forwards the report to the grid so that both edit the same object.
      set{er = value;  fxgPiping.Report = value;}
    }
    #endregion // props

    #region I_EditControl Members
    public void LoadData()
    {
      // Held true while the controls are refilled, so the checkbox, CS and count handlers return
      // early.
      this.bCodeChange = true;
      cmbCS.Items.Clear();

      if(er.pip == null)
      {
				if(((er.pt & PART_TYPE.VAL_PIPING) == PART_TYPE.VAL_PIPING))
				{
					// The part type carries VAL_PIPING but has no stream yet. Clearing bCodeChange
					// lets chkPiping_CheckedChanged run when the box turns checked. That handler
					// creates the stream and calls LoadData again before this call continues.
					this.bCodeChange = false;
					//ej är inte rimligt, men ibland är piping påslaget från start
					chkPiping.Checked = true;
				}
				else
				{
					chkPiping.Checked = false;
					nudCSCount.MinValue = 0;
					nudCSCount.Value = 0;
					cmbCS.SelectedIndex = -1;
					cmbPartType.SelectedIndex = -1;
				}
      }
      else
      {
				chkPiping.Checked = true;
				PipingStream ps = er.pip;

				// CS rows come in input/output pairs, so for example 4 rows show as 2. The value
				// is set before MinValue is raised to 1.
				this.nudCSCount.Value = ps.pps.CS.Rows.Count / 2;
				nudCSCount.MinValue = 1;
                for(int i = 0 ; i <= ps.pps.CS.Rows.Count - 1 ; i++)
                {
                    try
                    {
                        // CS rows are looked up by iCS 0..n-1, so combo index i is iCS i. Any
                        // failure, such as no row for that iCS, adds "???" so that later indexes
                        // stay aligned.
                        this.cmbCS.Items.Add(ps.pps.CS.FindByiCS(i).strName);
                    }
                    catch (Exception exc)
                    {
                        this.cmbCS.Items.Add("???");
                    }
                }

                if(this.cmbCS.Items.Count > 0)
				{
					// Selected while bCodeChange is true, so cmbCS_SelectedIndexChanged does not
					// load piping here.
					this.cmbCS.SelectedIndex = 0;
				}
      }

      fxgPiping.LoadData();
      this.bCodeChange = false;
    }

    public bool ReloadOnSwitch{get{return false;}}

    public virtual void SetMode(EDIT_MODE em, PART_TYPE pt)
    {
      this.em = em;
      // The box is editable only from ENG_START upward, and only when the part type lacks
      // VAL_PIPING, since LoadData forces piping on for those types.
      chkPiping.Enabled = (em >= EDIT_MODE.ENG_START) & !((er.pt & PART_TYPE.VAL_PIPING) == PART_TYPE.VAL_PIPING);
      this.UpdateView();
      fxgPiping.SetMode(em, pt);
    }

    public void UpdateView()
    {
      this.cmbCS.Enabled = this.chkPiping.Checked;
      // The CS list stays browsable in lower modes, but the pair count and the part type can
      // change only from ENG_START.
      this.nudCSCount.Enabled = this.chkPiping.Checked & (em >= EDIT_MODE.ENG_START);
      this.cmbPartType.Enabled = this.chkPiping.Checked & (em >= EDIT_MODE.ENG_START);

      fxgPiping.UpdateView();
      if((er != null) && (er.pip != null))
      {
				string strNodeText = "";
				// For top node "7" the part type has five dotted parts p0..p4. The text of "p0.p1"
				// selects cmbPartType, and "T.p2", "U.p3" and "V.p4" select the three sub-code
				// combos.
				if(Mesa.Base.StdCodeHelper.GetTopNode(er.PartType) == "7")
				{
					string[] parts = er.PartType.Split('.');
					if (parts.Length >= 2)
						strNodeText = Mesa.Base.StdCodeHelper.GetNodeText(parts[0] + '.' + parts[1] , true);
					if(parts.Length == 5)
					{
						// The flag is saved and restored around these assignments so
						// cmbPTX_SelectedIndexChanged does not call UpdatePTs and rewrite
						// PartType. The finally block restores it even on failure.
						bool bPrevCodeChange = this.bCodeChange;
						this.bCodeChange = true;
						try
						{
							this.cmbPT1.SelectedIndex = -1;
							this.cmbPT2.SelectedIndex = -1;
							this.cmbPT3.SelectedIndex = -1;
							this.cmbPT1.SelectedItem = Mesa.Base.StdCodeHelper.GetNodeText("T" + '.' + parts[2], false);
							this.cmbPT2.SelectedItem = Mesa.Base.StdCodeHelper.GetNodeText("U" + '.' + parts[3], false);
							this.cmbPT3.SelectedItem = Mesa.Base.StdCodeHelper.GetNodeText("V" + '.' + parts[4], false);
						}
						finally
						{
							this.bCodeChange = bPrevCodeChange;
						}
					}
					// The sub-code row is shown for any top node "7" type, even when PartType does
					// not have five parts.
					this.ValvesVisible = true;
				}
				else
					strNodeText = Mesa.Base.StdCodeHelper.GetNodeText(er.PartType , true);
				// cmbPartType_SelectedIndexChanged does not check bCodeChange. A selection made
				// here therefore runs UpdatePTs and LoadInfo.
				if((strNodeText != null) && cmbPartType.Items.Contains(strNodeText))
					cmbPartType.SelectedItem = strNodeText;
				else
					cmbPartType.SelectedIndex = -1;
      }
    }

    public event WantFocusEventHandler WantFocus;
    /// <summary>
    /// Passes when there is no stream. Otherwise a true result from er.OnValidating means failure:
    /// the report is flagged, WantFocus is raised and false is returned.
    /// </summary>
    public bool Validate(PART_TYPE pt, AlleVia.SMAP.Base.LogMan lm)
    {
      bool bRes = false;

      bRes = true;
      if(er.pip != null)
      {
				ValidatingEventArgs veaArgs = new ValidatingEventArgs(PART_TYPE.PIPING , er.pip);
				if(er.OnValidating(veaArgs))
				{
					er.bCustomValidationFailed = true;
					if (WantFocus != null)
						WantFocus();
					return false;
				}
      }

      return bRes;
    }

    public void SaveData()
    {
    }
    #endregion // I_EditControl Members

    #region handlers
    private void chkPiping_CheckedChanged(object sender, System.EventArgs e)
    {
      // Ignores changes made by LoadData and any change made before Report is set.
      if (bCodeChange | (er == null))
				return;

      if(this.chkPiping.Checked)
      {
				if(er.pip == null)
				{
					try
					{
						// On failure the stream is cleared and the box unchecked. That re-enters
						// this handler, which finds no stream and only calls UpdateView.
						er.CreatePiping(er.pipCSCount , er.defLengthUnit);
					}
					catch(Exception exc)
					{
						PartEditorApp.lm.Log(exc , Base.LogMan.LOG_MODE.ALL);
						er.pip = null;
						chkPiping.Checked = false;
						return;
					}

					LoadData();
					this.cmbCS.SelectedIndex = 0;
				}
      }
      else
      {
				if(er.pip != null)
				{
					DialogResult dr = Mesa.Base.Controls.MsgBox.Create().Show(AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.PartEditor", "peConfirmRemovePipingStream", "#<peConfirmRemovePipingStream>"], MessageBoxButtons.YesNo , MessageBoxIcon.Warning , Mesa.Base.LogMan.strApp);
					if(dr != DialogResult.Yes)
					{
						// Re-checking re-enters this handler. Since the stream still exists, it
						// does nothing but call UpdateView.
						this.chkPiping.Checked = true;
						return;
					}
			
					er.pip = null;
					er.LoadPiping(0);
					LoadData();
				}
      }
      UpdateView();
    }

    private void cmbCS_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      if (bCodeChange | (er == null))
				return;
      if (er.pip == null)
				return;
			
      try
      {
				// Guards against an index outside the current CS rows, for example while the combo
				// is being refilled.
				if (this.cmbCS.SelectedIndex < 0 | cmbCS.SelectedIndex > er.pip.pps.CS.Rows.Count - 1)
					return;

				// A value of -1 means nothing has been loaded yet or the last pair was just
				// deleted, so there is nothing to save. Otherwise the current data is saved before
				// LoadPiping switches to the new index.
				if (nCSPrevSel >= 0)
					er.SavePiping();

				er.LoadPiping(this.cmbCS.SelectedIndex);
				UpdateView();
				nCSPrevSel = this.cmbCS.SelectedIndex;
      }
      catch(Exception exc)
      {
				PartEditorApp.lm.Log(exc , Base.LogMan.LOG_MODE.ALL);
      }
    }

    private void nudCSCount_ValueChanged(object sender, System.EventArgs e)
    {
      if (bCodeChange | (er == null))
				return;
      if (er.pip == null)
				return;

      if (er.pip.pps.CS.Rows.Count > 0)	cmbCS.Enabled = true;

      // An equal pair count means the value was set from the rows, so nothing changes.
      if(nudCSCount.Value == er.pip.pps.CS.Rows.Count / 2)
      {
				return;
      }

      try
      {
				// Adds one pair after the last row. For example, with 4 rows and a new value of 3,
				// it adds iCS 4 "INPUT_POINT_3" and iCS 5 "OUTPUT_POINT_3", each with an "IO" Var
				// row.
				if(nudCSCount.Value > er.pip.pps.CS.Rows.Count / 2)
				{
					PipingStreamSet pps = er.pip.pps;

					int newPCS = pps.CS.Rows.Count;

					pps.CS.AddCSRow(newPCS, "INPUT_POINT_" + nudCSCount.Value);
					pps.Var.AddVarRow(0 , newPCS , "IO","",1,1);

					pps.CS.AddCSRow(newPCS + 1, "OUTPUT_POINT_" + nudCSCount.Value);
					pps.Var.AddVarRow(0 , newPCS + 1 ,"IO","",2,1);

					pps.AcceptChanges();
				}
				else
				{
					// Removes only the last pair (iCS n-2 and n-1) and their Var rows. If the user
					// declines, LoadData below resets the count from the unchanged rows.
					DialogResult dr = Mesa.Base.Controls.MsgBox.Create().Show(AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.PartEditor", "peConfirmRemoveCSPair", "#<peConfirmRemoveCSPair>"] , MessageBoxButtons.YesNo , MessageBoxIcon.Question , Mesa.Base.LogMan.strApp);
					if(dr == DialogResult.Yes)
					{
						PipingStreamSet pps = er.pip.pps;

						int  i = pps.CS.Rows.Count - 2;
						pps.CS.FindByiCS(i).Delete();
						pps.CS.FindByiCS(i+1).Delete();
						foreach(PipingStreamSet.VarRow varRow in pps.Var.Select("iCS=" + i + " OR iCS=" + (i + 1)))
							varRow.Delete();
						pps.AcceptChanges();
						// The higher index is removed first so that index i still points at the
						// right item.
						cmbCS.Items.RemoveAt(i + 1);
						cmbCS.Items.RemoveAt(i);
						// Stops cmbCS_SelectedIndexChanged from saving the deleted pair.
						nCSPrevSel = -1;
					}
				}

				LoadData();
				// When this differs from the index 0 set by LoadData, cmbCS_SelectedIndexChanged
				// runs and loads the last pair.
				this.cmbCS.SelectedIndex = this.cmbCS.Items.Count - 1;
				this.UpdateView();
      }
      catch(Exception exc)
      {
				PartEditorApp.lm.Log(exc , Base.LogMan.LOG_MODE.ALL);
      }
    }

    public void ShowInfo()
    {
      LoadInfo(false);
    }

    public bool CanShowInfo()
    {
      return true;
    }

    /// <summary>
    /// ParentForm must be an EditorForm, otherwise the cast throws. bUpdateOnly is false from
    /// ShowInfo and true after a part type change.
    /// </summary>
    private void LoadInfo(bool bUpdateOnly)
    {
      ((EditorForm)this.ParentForm).OnLoadHelp(er.PartType, "pip_SN", bUpdateOnly, AlleVia.SMAP.Base.LocalLRS.GetStr("strType", "#Details"));
    }

    private void cmbPartType_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      try
      {
				if(cmbPartType.SelectedIndex >= 0)
				{
					// Sub-code combos are shown only when the selected code's top node is "7".
					ValvesVisible = Base.StdCodeHelper.GetTopNode((string)htPartTypes[cmbPartType.SelectedItem]) == "7";
					UpdatePTs();
					LoadInfo(true);
				}
      }
      catch(Exception exc)
      {
				PartEditorApp.lm.Log(exc , Base.LogMan.LOG_MODE.ALL);
      }
    }

    /// <summary>
    /// Returns GetNodeEnd of the code behind the selected item of combo 1, 2 or 3. Any other number
    /// gives "0".
    /// </summary>
    private string GetSelCode(int ci)
    {
      switch(ci)
      {
				case 1:
					return Base.StdCodeHelper.GetNodeEnd(Convert.ToString(htPT1[cmbPT1.SelectedItem]));
				case 2:
					return Base.StdCodeHelper.GetNodeEnd(Convert.ToString(htPT2[cmbPT2.SelectedItem]));
				case 3:
					return Base.StdCodeHelper.GetNodeEnd(Convert.ToString(htPT3[cmbPT3.SelectedItem]));
				default:
					return "0";
      }
    }

    /// <summary>
    /// Writes er.PartType from the selections. For example, code "C" with sub-code ends e1, e2 and
    /// e3 gives "C.e1.e2.e3". With the sub-codes shown, all four combos must have a selection,
    /// otherwise PartType is left unchanged.
    /// </summary>
    private void UpdatePTs()
    {
      try
      {
				if (er == null)
					return;

				if (ValvesVisible)
				{
					if(cmbPartType.SelectedIndex < 0 | cmbPT1.SelectedIndex < 0 || 
						cmbPT2.SelectedIndex < 0 || cmbPT3.SelectedIndex < 0)
						return;
					er.PartType = Convert.ToString(htPartTypes[cmbPartType.SelectedItem]) + '.' + 
							GetSelCode(1) + '.' + 
							GetSelCode(2) + '.' + 
							GetSelCode(3);
				}
				else
				{
					if(cmbPartType.SelectedIndex < 0)
						return;
					er.PartType = Convert.ToString(htPartTypes[cmbPartType.SelectedItem]);
				}

				this.LoadInfo(true);
      }
      catch(Exception exc)
      {
				PartEditorApp.lm.Log(exc , Base.LogMan.LOG_MODE.ALL);
      }
    }

    private void cmbPTX_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      if (bCodeChange)
				return;
      UpdatePTs();
    }

    private bool _valvesVisible = false;
    private bool ValvesVisible
    {
      get {return _valvesVisible;}
      set 
      {
				tlpPartTypes.Visible = value;
				// Enabled is recomputed from em on every set, so it follows the mode stored by the
				// last SetMode call.
				tlpPartTypes.Enabled = em >= EDIT_MODE.ENG_START;
				if (value)
				{
					tlpPartTypes.BringToFront();
					tlpPartTypes.Focus();
				}

				_valvesVisible = value;
      }
    }
    #endregion // handlers

    #region vars
    /// <summary>
    /// Set through Report and shared with the grid.
    /// </summary>
    protected EditReport er = null;
    private EDIT_MODE em;
    protected bool bCodeChange = false;
    /// <summary>
    /// Index of the CS last loaded through cmbCS, or -1 when there is none to save.
    /// </summary>
    private int nCSPrevSel = -1;
    #endregion // vars
  }
}
