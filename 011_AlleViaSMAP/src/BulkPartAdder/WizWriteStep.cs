/*
 * Final wizard step that runs the write through its WriteLog control as soon as the page loads. It
 * is marked as last, and goes back to the visual page or the part values page depending on
 * Report.MyCatVer.
 */
using System.Windows.Forms;
using Microsoft.VisualBasic;
using AlleVia.Common.Streams;
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.Common.UserInterfaces;
using AlleVia.Common.UserInterfaces.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
	public class WizWriteStep : WizardStep
	{
		protected override ControlC CreateControl()
		{
            return new WriteLog();
		}

        public override string Name
        {
			get
			{
                return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaStep7WriteAddParts", "#<bpaStep7WriteAddParts>"];
			}
        }

        public override string HelpText
        {
			get
			{
                return null;
			}
        }

        public override WizardStep GetPrevStep(StepHashTable sht)
        {
			if(Report.MyCatVer)
				return sht[typeof(WizVisualStep)];
			else
				return sht[typeof(WizPartValStep)];

        }

        public override bool IsLast
        {
			get
			{
				return true;
			}
        }

		protected WriteLog WriteLogControl
		{
			get
			{
				return (WriteLog)Control;
			}
		}

		public override void OnAfterLoad()
		{
			base.OnAfterLoad ();

			// Finish, back and cancel are disabled while Process runs. Afterwards back and cancel
			// return, but finish is enabled only when Process returned true.
			OnAllowFinishChanged(false);
			OnAllowPrevChanged(false);
			OnAllowCancelChanged(false);
			if(WriteLogControl.Process())
			{
				OnAllowFinishChanged(true);
			}
			OnAllowCancelChanged(true);
			OnAllowPrevChanged(true);
		}
	}
}
