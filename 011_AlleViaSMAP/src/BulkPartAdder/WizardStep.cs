/*
 * Defines the common base of a wizard step. Each step creates its editor control when it is
 * constructed, and that control must implement I_SingleLangConsumer. Report binding, rebinding and
 * updating are forwarded to that control. Neighbouring steps come from GetNextStep and
 * GetPrevStep, which resolve them through a StepHashTable; the base versions return null, and
 * IsFirst and IsLast default to false. Subclasses raise the Allow events to switch the wizard's
 * navigation buttons.
 */
using System;
using System.Windows.Forms;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
	public abstract class WizardStep : I_SingleLangConsumer
	{
		public delegate void AllowFinishChagedEventHandler(bool bAllow);
		public delegate void AllowPrevChagedEventHandler(bool bAllow);
		public delegate void AllowCancelChangedEventHandler(bool bAllow);

		public event AllowCancelChangedEventHandler AllowCancelChanged;
		public event AllowFinishChagedEventHandler AllowFinishChaged;
		public event AllowPrevChagedEventHandler AllowPrevChaged;

		protected ControlC m_control;

		public abstract string Name { get; }

		public WizardStep()
		{
			// CreateControl runs inside the base constructor, before any derived constructor body,
			// so overrides cannot rely on fields that a derived constructor sets.
			m_control = CreateControl();
		}

		/// <summary>
		/// Override this to provide a new user control
		/// </summary>
		protected abstract ControlC CreateControl();

		public ControlC Control
		{
			get
			{
				return m_control;
			}
		}

		protected I_SingleLangConsumer Consumer
		{
			get
			{
				// The cast throws InvalidCastException if the control does not implement
				// I_SingleLangConsumer.
				return (I_SingleLangConsumer)m_control;
			}
		}

		public SingleLangEditReport Report
		{
			get
			{
				// When there is no control, reading gives null and assigning is silently dropped.
				if (!(m_control is null))
				{
					return Consumer.Report;
				}
				return null;
			}
			set
			{
				if (!(m_control is null))
				{
					Consumer.Report = value;
				}
			}
		}

		public MultiInfo DataSource
		{
			get
			{
				// Reads through the control's report, so a control and a bound report must exist
				// before this is used.
				return Consumer.Report.DataSource;
			}
		}

		public virtual bool IsFirst
		{
			get
			{
				return false;
			}
		}

		public virtual bool IsLast
		{
			get
			{
				return false;
			}
		}

		public virtual WizardStep GetNextStep(StepHashTable sht)
		{
			return null;
		}
		public virtual WizardStep GetPrevStep(StepHashTable sht)
		{
			return null;
		}

		public virtual string HelpText
		{
			get
			{
				// Build help text simply
				string helpText = GetType().ToString();
				// Keeps only the short class name, e.g. "AlleVia.SMAP.BulkPartAdder.WizExcelStep"
				// becomes "WizExcelStep", which with the prefix gives the key "bpaWizExcelStep".
				helpText = helpText.Substring(helpText.LastIndexOf(".") + 1);
				// Looks up the keys bpaX, bpaX2 and bpaX3, each empty when missing, and joins them
				// with "|". Each "|" then becomes a line break, "#" and "@" are removed, and each
				// "(.)" becomes an indented bullet line. Only '\n' characters are trimmed from the
				// two ends.
				return (Singleton<LRS>.Instance[LRSNamespace, "bpa" + helpText, string.Empty]
					+ "|" + Singleton<LRS>.Instance[LRSNamespace, "bpa" + helpText + "2", string.Empty]
					+ "|" + Singleton<LRS>.Instance[LRSNamespace, "bpa" + helpText + "3", string.Empty]).Replace("|", "\r\n").Replace("#", "").Replace("@", "").Replace("(.)", "\r\n  • ").Trim(new[] { '\n' });
			}
		}

		public virtual string LRSNamespace
		{
			get
			{
				return "AlleVia.SMAP.BulkPartAdder";
			}
		}

		public virtual bool FixedControl
		{
			get
			{
				return true;
			}
		}

		public void RebindReport()
		{
			Consumer.RebindReport();
		}

		public virtual bool UpdateReport(bool onPrev)
		{
			return Consumer.UpdateReport(onPrev);
		}

		public virtual void OnAfterLoad()
		{
		}

		public virtual bool OnBeforeLoad(Form parent)
		{
			return true;
		}

		public virtual bool Validate(LogMan lm)
		{
			return true;
		}

		public virtual bool AllowLangChange
		{
			get
			{
				return false;
			}
		}

		#region Events for allowing/disabling the navigation buttons

		protected virtual void OnAllowFinishChanged(bool bAllow)
		{
			// Raises each event only when a handler is attached.
			if (!ReferenceEquals(AllowFinishChaged, null))
				AllowFinishChaged(bAllow);
		}

		protected virtual void OnAllowPrevChanged(bool bAllow)
		{
			if (!ReferenceEquals(AllowPrevChaged, null))
				AllowPrevChaged(bAllow);
		}

		protected virtual void OnAllowCancelChanged(bool bAllow)
		{
			if (!ReferenceEquals(AllowCancelChanged, null))
				AllowCancelChanged(bAllow);
		}
		#endregion Events for allowing/disabling the navigation buttons
		#region Redrawing the controls

		public virtual bool Redraw
		{
			get
			{
				return false;
			}
			set
			{
			}
		}

		#endregion Redrawing the controls
	}
}
