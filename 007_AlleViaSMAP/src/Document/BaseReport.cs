/*
 * Base for report components that pull data from an I_Reportable_NEW source: assigning DataSource
 * loads once through the subclass's Load and then reloads on each DataChange event of that source.
 * Rebind wraps Load in BeginLoadData/EndLoadData, while Refresh wraps it in
 * BeforeReportDataChanged/AfterReportDataChanged. One flag, set between BeginInit and EndInit or
 * while Enabled is false, makes Rebind return without loading; Refresh ignores it.
 */
using System;
using System.ComponentModel;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
	public abstract class BaseReport : Component, I_Report_NEW, ISupportInitialize
	{
		protected I_Reportable_NEW mDS;
		protected bool mInitPending;
		protected bool mEnabled = true;

		protected abstract void Load();

		protected abstract bool IsDataSourceTypeSupported(object Ds);

		[Category("Report Data")]
		[Description("Poskytovatel dat...")]
		[DefaultValue(typeof(I_Reportable_NEW), null)]
		public virtual I_Reportable_NEW DataSource
		{
			get
			{
				return mDS;
			}
			set
			{
				// The old source is unhooked and cleared first, so a rejected value leaves the
				// report with no source rather than the previous one.
				if (mDS != null)
				{
					mDS.DataChange -= onDSDataChange;
				}
				mDS = null;
				if (value == null)
				{
					return;
				}
				if (!IsDataSourceTypeSupported(value))
				{
					throw new WrongDataSourceException();
				}
				mDS = value;
				// Loading happens before subscribing, so a DataChange raised during this first
				// load does not start a second Rebind.
				Rebind();
				mDS.DataChange += onDSDataChange;
			}
		}

		private void onDSDataChange(object sender, EventArgs e)
		{
			Rebind();
		}

		public void Rebind()
		{
			if (mInitPending)
			{
				return;
			}
			OnBeginLoadData(new EventArgs());
			Load();
			OnEndLoadData(new EventArgs());
		}

		public void Refresh()
		{
			NotifyBeforeDataChange();
			Load();
			NotifyAfterDataChange();
		}

		public void NotifyBeforeDataChange()
		{
			OnBeforeReportDataChanged(new EventArgs());
		}

		public void NotifyAfterDataChange()
		{
			OnAfterReportDataChanged(new EventArgs());
		}

		public event EventHandler BeginLoadData;
		public event EventHandler EndLoadData;
		public event EventHandler AfterReportDataChanged;
		public event EventHandler BeforeReportDataChanged;

		protected virtual void OnBeforeReportDataChanged(EventArgs e)
		{
			BeforeReportDataChanged?.Invoke(this, e);
		}

		protected virtual void OnAfterReportDataChanged(EventArgs e)
		{
			AfterReportDataChanged?.Invoke(this, e);
		}

		protected virtual void OnBeginLoadData(EventArgs e)
		{
			BeginLoadData?.Invoke(this, e);
		}

		protected virtual void OnEndLoadData(EventArgs e)
		{
			EndLoadData?.Invoke(this, e);
		}

		public virtual void BeginInit()
		{
			mInitPending = true;
		}

		public virtual void EndInit()
		{
			// Only clears the flag; nothing is loaded until Rebind is next called.
			mInitPending = false;
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool Enabled
		{
			get
			{
				return mEnabled;
			}
			set
			{
				if (mEnabled == value)
				{
					return;
				}
				mEnabled = value;
				// Disabling reuses the init flag, so the Rebind below returns at once; re-enabling
				// clears it and reloads.
				mInitPending = !value;
				Rebind();
			}
		}

		protected override void Dispose(bool disposing)
		{
			// Going through the setter detaches the DataChange handler from the source before
			// disposal.
			DataSource = null;
			base.Dispose(disposing);
		}
	}
}
