/*
 * Wizard step for manual data input through a ManualOptions control. Both directions depend on the
 * CAD type held by Base.Unicad.CADMaster: back goes to the method step of the matching platform,
 * and forward skips the feature page unless the type is FEATURE. Validate blocks the step while
 * the data source has no variables.
 */
using System.Windows.Forms;
using Microsoft.VisualBasic;

using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces;
using AlleVia.Common.UserInterfaces.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
	/// <summary>
    /// Select the manual data input options
	/// </summary>
    public class WizManualStep : WizardStep
	{
		protected override ControlC CreateControl()
		{
            return new ManualOptions();
		}

        public override string Name
        {
			get
			{
                return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaStep2Manual", "#<bpaStep2Manual>"];
			}
        }

        protected ManualOptions ManualControl
        {
            get
            {
                return (ManualOptions)Control;
            }
        }

        public override WizardStep GetNextStep(StepHashTable sht)
        {
			if(Base.Unicad.CADMaster.CADType ==CAD_TYPE.FEATURE)
				return sht[typeof(WizFeatureStep)];
			else
				return sht[typeof(WizCatPropStep)];
        }

        /// <summary>
        /// SolidWorks goes back to WizMethodSolidWorksStep and Inventor to WizMethodInventorStep.
        /// Every other CAD type goes back to the generic WizMethodStep.
        /// </summary>
        public override WizardStep GetPrevStep(StepHashTable sht)
        {
            if (Base.Unicad.CADMaster.CADType == CAD_TYPE.UCCT_SOLIDWORKS)
                return sht[typeof(WizMethodSolidWorksStep)];
            else if (Base.Unicad.CADMaster.CADType == CAD_TYPE.CAD_INVENTOR)
                return sht[typeof(WizMethodInventorStep)];
            else
			    return sht[typeof(WizMethodStep)];
        }

        public override bool FixedControl
        {
            get
            {
                return false;
            }
        }

        public override bool Validate(LogMan lm)
        {
            // A zero VarCount shows a message box directly instead of logging through lm, then
            // refuses the step. Any positive count passes.
            if (DataSource.VarCount == 0)
            {
                MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaNoBulkFile", "#<bpaNoBulkFile>"], 
                    System.Windows.Forms.MessageBoxIcon.Exclamation, LogMan.strApp);
                return false;
            }

            return true;
        }
	}
}
