/*
 * Wizard step that shows the FeatureSelect control and leads on to WizCatPropStep. Its way back
 * depends on how the input was mapped, so the same feature page serves manual, worksheet and
 * family input.
 */
using System.Windows.Forms;


using AlleVia.SMAP.Base;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.Common.UserInterfaces;
using AlleVia.Common.UserInterfaces.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
	/// <summary>
    /// Select the features
	/// </summary>
    public class WizFeatureStep : WizardStep
	{
		protected override ControlC CreateControl()
		{
            return new FeatureSelect();
		}

        public override string Name
        {
			get
			{
                return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaStep3Features", "#<bpaStep3Features>"];
			}
        }

        public override WizardStep GetNextStep(StepHashTable sht)
        {
			return sht[typeof(WizCatPropStep)];
        }

        /// <summary>
        /// Goes back to the step matching Report.Mapping: None to WizManualStep, WorkSheet to
        /// WizExcelStep, FamilyOfParts to WizFamilyStep. Any other mapping returns null.
        /// </summary>
        public override WizardStep GetPrevStep(StepHashTable sht)
        {
            switch (Report.Mapping)
            {
                case InputMappingType.None:
                    return sht[typeof(WizManualStep)];
                case InputMappingType.WorkSheet:
                    return sht[typeof(WizExcelStep)];
                case InputMappingType.FamilyOfParts:
                    return sht[typeof(WizFamilyStep)];
                default:
                    return null;
            }
		}

        public override bool FixedControl
        {
            get
            {
                return true;
            }
        }


    }
}
