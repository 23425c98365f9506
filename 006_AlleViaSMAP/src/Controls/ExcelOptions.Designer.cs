using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Windows.Forms;
namespace AlleVia.SMAP.Controls
{
[ToolboxItem(true)]
public class ExcelOptions : AlleVia.Common.UserInterfaces.Controls.ControlC
{
	private System.ComponentModel.IContainer components;

	public ExcelOptions()
	{
		InitializeComponent();
	}

	// UserControl overrides dispose to clean up the component list.
	protected override void Dispose(bool disposing)
	{
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}
	public AlleVia.Common.UserInterfaces.Controls.GroupBoxC grbExcel;
	private AlleVia.Common.UserInterfaces.Controls.RadioButtonC withEventsField_rdbExcelHidden;
	public AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbExcelHidden
	{
		get { return withEventsField_rdbExcelHidden; }
		set
		{
			if (withEventsField_rdbExcelHidden != null)
			{
				withEventsField_rdbExcelHidden.CheckedChanged -= rdbExcelHidden_CheckedChanged;
			}
			withEventsField_rdbExcelHidden = value;
			if (withEventsField_rdbExcelHidden != null)
			{
				withEventsField_rdbExcelHidden.CheckedChanged += rdbExcelHidden_CheckedChanged;
			}
		}
	}
	private AlleVia.Common.UserInterfaces.Controls.RadioButtonC withEventsField_rdbExcelOperating;
	public AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbExcelOperating
	{
		get { return withEventsField_rdbExcelOperating; }
		set
		{
			if (withEventsField_rdbExcelOperating != null)
			{
				withEventsField_rdbExcelOperating.CheckedChanged -= rdbExcelOperating_CheckedChanged;
			}
			withEventsField_rdbExcelOperating = value;
			if (withEventsField_rdbExcelOperating != null)
			{
				withEventsField_rdbExcelOperating.CheckedChanged += rdbExcelOperating_CheckedChanged;
			}
		}
	}
	private AlleVia.Common.UserInterfaces.Controls.RadioButtonC withEventsField_rdbExcelVisible;
	public AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbExcelVisible
	{
		get { return withEventsField_rdbExcelVisible; }
		set
		{
			if (withEventsField_rdbExcelVisible != null)
			{
				withEventsField_rdbExcelVisible.CheckedChanged -= rdbExcelVisible_CheckedChanged;
			}
			withEventsField_rdbExcelVisible = value;
			if (withEventsField_rdbExcelVisible != null)
			{
				withEventsField_rdbExcelVisible.CheckedChanged += rdbExcelVisible_CheckedChanged;
			}
		}
	}
	public AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkKillExcel;
	[DebuggerStepThrough()]
	private void InitializeComponent()
	{
			this.grbExcel = new AlleVia.Common.UserInterfaces.Controls.GroupBoxC();
			this.chkKillExcel = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
			this.rdbExcelHidden = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.rdbExcelOperating = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.rdbExcelVisible = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			((System.ComponentModel.ISupportInitialize)this.langRes1).BeginInit();
			this.grbExcel.SuspendLayout();
			this.SuspendLayout();
			//
			//langRes1
			//
			this.langRes1.ControlClass = "ExcelOptions";
			this.langRes1.CallInEndInit = true;
			//
			//grbExcel
			//
			this.grbExcel.BackColor = Color.Transparent;
			this.grbExcel.Controls.Add(this.chkKillExcel);
			this.grbExcel.Controls.Add(this.rdbExcelHidden);
			this.grbExcel.Controls.Add(this.rdbExcelOperating);
			this.grbExcel.Controls.Add(this.rdbExcelVisible);
			this.grbExcel.Dock = DockStyle.Fill;
			this.grbExcel.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, Convert.ToByte(238));
			this.grbExcel.ForeColor = Color.Black;
			this.grbExcel.Location = new Point(0, 0);
			this.langRes1.SetLRSable((global::System.ComponentModel.IComponent) this.grbExcel, AlleVia.Common.LRSOption.R);
			this.grbExcel.Name = "grbExcel";
			this.grbExcel.Size = new Size(308, 136);
			this.grbExcel.TabIndex = 1;
			this.grbExcel.TabStop = false;
			this.grbExcel.Text = "Excel";
			//
			//chkKillExcel
			//
			this.chkKillExcel.Anchor = (AnchorStyles) (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.chkKillExcel.BackColor = Color.Transparent;
            this.chkKillExcel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.chkKillExcel.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, Convert.ToByte(238));
			this.chkKillExcel.Location = new Point(16, 104);
			this.langRes1.SetLRSable((global::System.ComponentModel.IComponent) this.chkKillExcel, AlleVia.Common.LRSOption.R);
			this.chkKillExcel.Name = "chkKillExcel";
			this.chkKillExcel.Size = new Size(101, 16);
			this.chkKillExcel.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.chkKillExcel.TabIndex = 3;
			this.chkKillExcel.Text = "Kill Excel on exit";
			//
			//rdbExcelHidden
			//
			this.rdbExcelHidden.Anchor = (AnchorStyles) (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.rdbExcelHidden.BackColor = Color.Transparent;
            this.rdbExcelHidden.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.rdbExcelHidden.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
			this.rdbExcelHidden.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, Convert.ToByte(238));
			this.rdbExcelHidden.Location = new Point(16, 76);
			this.langRes1.SetLRSable((global::System.ComponentModel.IComponent) this.rdbExcelHidden, AlleVia.Common.LRSOption.R);
			this.rdbExcelHidden.Name = "rdbExcelHidden";
			this.rdbExcelHidden.Size = new Size(120, 16);
			this.rdbExcelHidden.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.rdbExcelHidden.TabIndex = 2;
			this.rdbExcelHidden.Text = "Excel always hidden";
			//
			//rdbExcelOperating
			//
			this.rdbExcelOperating.Anchor = (AnchorStyles) (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.rdbExcelOperating.BackColor = Color.Transparent;
            this.rdbExcelOperating.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.rdbExcelOperating.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
			this.rdbExcelOperating.Checked = true;
			this.rdbExcelOperating.CheckState = CheckState.Checked;
			this.rdbExcelOperating.CheckValue = "Y";
			this.rdbExcelOperating.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, Convert.ToByte(238));
			this.rdbExcelOperating.Location = new Point(16, 52);
			this.langRes1.SetLRSable((global::System.ComponentModel.IComponent) this.rdbExcelOperating, AlleVia.Common.LRSOption.R);
			this.rdbExcelOperating.Name = "rdbExcelOperating";
			this.rdbExcelOperating.Size = new Size(156, 16);
			this.rdbExcelOperating.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.rdbExcelOperating.TabIndex = 1;
			this.rdbExcelOperating.Text = "Hide Excel during operation";
			//
			//rdbExcelVisible
			//
			this.rdbExcelVisible.Anchor = (AnchorStyles) (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.rdbExcelVisible.BackColor = Color.Transparent;
            this.rdbExcelVisible.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.rdbExcelVisible.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
			this.rdbExcelVisible.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, Convert.ToByte(238));
			this.rdbExcelVisible.Location = new Point(16, 28);
			this.langRes1.SetLRSable((global::System.ComponentModel.IComponent) this.rdbExcelVisible, AlleVia.Common.LRSOption.R);
			this.rdbExcelVisible.Name = "rdbExcelVisible";
			this.rdbExcelVisible.Size = new Size(117, 16);
			this.rdbExcelVisible.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.rdbExcelVisible.TabIndex = 0;
			this.rdbExcelVisible.Text = "Excel always visible";
			//
			//ExcelOptions
			//
			System.Drawing.SizeF AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
			this.AutoScaleDimensions = AutoScaleDimensions;
			this.Controls.Add(this.grbExcel);
			this.langRes1.SetLRSable((global::System.ComponentModel.IComponent) this, AlleVia.Common.LRSOption.R);
			this.Name = "ExcelOptions";
			this.Size = new Size(308, 136);
			((System.ComponentModel.ISupportInitialize)this.langRes1).EndInit();
			this.grbExcel.ResumeLayout(false);
			this.grbExcel.PerformLayout();
			this.ResumeLayout(false);
	}
	#region events
	public delegate void ExcelVisChangedEventEventHandler(VIS_MODE vis);
	public event ExcelVisChangedEventEventHandler ExcelVisChangedEvent;
	#endregion
	#region Excel 내부 변수
	#region Enums
	public enum VIS_MODE
	{
		VISIBLE = 1,
		OPERATING = 2,
		HIDDEN = 3
	}
	#endregion
	#region Private Fields
	private VIS_MODE m_VisibleMode;
	#endregion
	#region Properties
	public VIS_MODE VisibleMode
	{
		get { return m_VisibleMode; }
	}
	#endregion
	#region Event Method
	private void rdbExcelVisible_CheckedChanged(System.Object sender, System.EventArgs e)
	{
		if (rdbExcelVisible.Checked)
		{
			m_VisibleMode = VIS_MODE.VISIBLE;

			if ((ExcelVisChangedEvent != null))
				ExcelVisChangedEvent(VIS_MODE.VISIBLE);
			this.ParentForm.Activate();
		}
	}

	private void rdbExcelOperating_CheckedChanged(System.Object sender, System.EventArgs e)
	{
		if (rdbExcelOperating.Checked)
		{
			m_VisibleMode = VIS_MODE.OPERATING;

			if ((ExcelVisChangedEvent != null))
				ExcelVisChangedEvent(VIS_MODE.OPERATING);

			try
			{
				if (ParentForm != null)
				{
					ParentForm.Activate();
				}
			}
			catch (Exception ex)
			{
			}
		}
	}

	private void rdbExcelHidden_CheckedChanged(System.Object sender, System.EventArgs e)
	{
		if (rdbExcelHidden.Checked)
		{
			m_VisibleMode = VIS_MODE.HIDDEN;

			if ((ExcelVisChangedEvent != null))
				ExcelVisChangedEvent(VIS_MODE.HIDDEN);

			this.ParentForm.Activate();

		}
	}
	#endregion
	#endregion

	#region 공통 Method
	/// <summary>
	/// 엑셀을 종료하려면 True
	/// </summary>
	public bool KillExcel
	{
		get { return chkKillExcel.Checked; }
	}
	public void SaveSet()
    {
		AlleVia.SMAP.Base.FormSet.SaveSet(this.rdbExcelVisible);
		AlleVia.SMAP.Base.FormSet.SaveSet(this.rdbExcelOperating);
		AlleVia.SMAP.Base.FormSet.SaveSet(this.rdbExcelHidden);
		AlleVia.SMAP.Base.FormSet.SaveSet(this.chkKillExcel);
    }
	public void GetSet()
	{
		 AlleVia.SMAP.Base.FormSet.GetSet(this.rdbExcelVisible);
		 AlleVia.SMAP.Base.FormSet.GetSet(this.rdbExcelOperating);
		 AlleVia.SMAP.Base.FormSet.GetSet(this.rdbExcelHidden);
		 AlleVia.SMAP.Base.FormSet.GetSet(this.chkKillExcel);
		rdbExcelHidden_CheckedChanged(null, null);
		rdbExcelOperating_CheckedChanged(null, null);
		rdbExcelVisible_CheckedChanged(null, null);
	}

	#endregion
}
}
