/*
 * Wizard step for editing part values in a PartValEdit grid, where language changes are allowed.
 * Its validation defers to Report.CheckEmptyProps. Moving forward goes to the visual navigation
 * page only when Report.MyCatVer is set, and otherwise goes straight to writing.
 */
using System.Windows.Forms;
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.Common.UserInterfaces;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
	public class WizPartValStep : WizardStep
	{
		protected override ControlC CreateControl()
		{
            return new PartValEdit();
		}

        public override string Name
        {
			get
			{
                return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaStep5PartValues", "#<bpaStep5PartValues>"];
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
			if(Report.MyCatVer)
				return sht[typeof(WizVisualStep)];
			else
				return sht[typeof(WizWriteStep)];
        }

        /// <summary>
        /// Going back from an extend-existing run asks for confirmation first. Any answer other
        /// than Yes returns null, and Yes goes to WizExtPartNames instead of WizCatPropStep.
        /// </summary>
        public override WizardStep GetPrevStep(StepHashTable sht)
        {
            if(Report.Mapping == InputMappingType.ExtendExisting)
            {
                if(MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaConfirmGoBack", "#<bpaConfirmGoBack>"],
                    MessageBoxButtons.YesNo, MessageBoxIcon.Warning, LogMan.strApp) != DialogResult.Yes)
                    return null;

                return sht[typeof(WizExtPartNames)];
            }
            
            return sht[typeof(WizCatPropStep)];
        }

		public override bool Validate(LogMan lm)
		{
			return Report.CheckEmptyProps(lm);
		}

		/// <summary>
		/// After the base load, refreshes the grid view. Any exception from the refresh is
		/// swallowed so loading the page continues.
		/// </summary>
		public override void OnAfterLoad()
		{
			base.OnAfterLoad ();
			try
			{
				((PartValEdit)Control).fxgPartVal.UpdateView();
			}
			catch(System.Exception)
			{
			}
		}

	}
}
