/*
 * Wizard step that hosts the VisNavEditor between the part values page and the write page, and
 * passes its Redraw flag straight through to that editor.
 */
using System;
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.Common.UserInterfaces;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
	public class WizVisualStep : WizardStep
	{
		protected override ControlC CreateControl()
		{
            return new VisNavEditor();
		}

        public override string Name
        {
			get
			{
                return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaStep6VisNav", "#<bpaStep6VisNav>"];
			}
        }

        public override bool FixedControl
        {
			get
			{
				return false;
			}
        }

		public override bool AllowLangChange
		{
			get
			{
				return true;
			}
		}

        public override WizardStep GetNextStep(StepHashTable sht)
        {
            return sht[typeof(WizWriteStep)];
        }

        public override WizardStep GetPrevStep(StepHashTable sht)
        {
            return sht[typeof(WizPartValStep)];
        }

		/// <summary>
		/// Grows the hosting form to a minimum height of 510 scaled by the screen's vertical ratio;
		/// for example, a ratio of 1.5 gives 765. A taller form is left as it is, and any exception
		/// is ignored.
		/// </summary>
		public override void OnAfterLoad()
		{
			try
			{
				int height = Convert.ToInt32(Base.Utils.GetScreenRatioY()*510);

				if (Control.FindForm().Height < height)
					Control.FindForm().Height = height;
			}
			catch (Exception)
			{
			}
		}

		public override bool Redraw
		{
			get
			{
				return ((VisNavEditor)Control).Redraw;
			}
			set
			{
				((VisNavEditor)Control).Redraw = value;
			}
		}
	}
}
