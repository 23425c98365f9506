/*
 * Defines the first page of the bulk part wizard, where the input method is chosen, as one shared
 * base and three platform variants. The abstract base fixes the page title and marks the step as
 * first. Each variant builds the same InputMethod control and makes visible only the radio buttons
 * for its own platform's extra sources. GetNextStep in each variant turns Report.Mapping into the
 * following step. All variants share the manual, worksheet and extend-existing routes, and each
 * adds its own platform route.
 */
using System.Windows.Forms;

using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.Common.UserInterfaces;
using AlleVia.Common.UserInterfaces.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
    public abstract class WizMethodStepBase : WizardStep
    {
        protected WizMethodStepBase()
        {
        }

        public override string Name
        {
            get
            {
                return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaStep1Method", "#<bpaStep1Method>"];
            }
        }

        /// <summary>
        /// Returned true for all three variants, none of which defines GetPrevStep.
        /// </summary>
        public override bool IsFirst
        {
            get
            {
                return true;
            }
        }
    }

    public class WizMethodSolidWorksStep : WizMethodStepBase
    {
        public override string LRSNamespace
        {
            get
            {
                return "AlleVia.SMAP.BulkPartAdder.SolidWorks";
            }
        }

        /// <summary>
        /// Shows the configurations option on the shared InputMethod control, which the other
        /// variants leave hidden.
        /// </summary>
        protected override ControlC CreateControl()
        {
            InputMethod input = new InputMethod();
            input.rdbConfigurations.Visible = true;
            return input;
        }

        /// <summary>
        /// SwConfiguration leads to WizSolidWorksConfigurationStep. A mapping the switch does not
        /// list, such as FamilyOfParts or IPart, returns null.
        /// </summary>
        public override WizardStep GetNextStep(StepHashTable sht)
        {
            switch (Report.Mapping)
            {
                case InputMappingType.None:
                    return sht[typeof(WizManualStep)];
                case InputMappingType.WorkSheet:
                    return sht[typeof(WizExcelStep)];
                case InputMappingType.SwConfiguration:
                    return sht[typeof(WizSolidWorksConfigurationStep)];
                case InputMappingType.ExtendExisting:
                    return sht[typeof(WizExtSelectStep)];
                default:
                    return null;
            }
        }
    }

    public class WizMethodInventorStep : WizMethodStepBase
    {
        public override string LRSNamespace
        {
            get
            {
                return "AlleVia.SMAP.BulkPartAdder.Inventor";
            }
        }

        /// <summary>
        /// Shows both the iPart and content center options; the IPart and ContentCenter mappings
        /// then lead to their own steps in GetNextStep.
        /// </summary>
        protected override ControlC CreateControl()
        {
            InputMethod input = new InputMethod();
            input.rdbIPart.Visible = true;
            input.rdbContentCenter.Visible = true;
            return input;
        }

        public override WizardStep GetNextStep(StepHashTable sht)
        {
            switch (Report.Mapping)
            {
                case InputMappingType.None:
                    return sht[typeof(WizManualStep)];
                case InputMappingType.WorkSheet:
                    return sht[typeof(WizExcelStep)];
                case InputMappingType.IPart:
                    return sht[typeof(WizInventorIPartStep)];
                case InputMappingType.ContentCenter:
                    return sht[typeof(WizInventorContentCenterStep)];
                case InputMappingType.ExtendExisting:
                    return sht[typeof(WizExtSelectStep)];
                default:
                    return null;
            }
        }
    }

    /// <summary>
    /// Keeps the inherited LRSNamespace, shows the family option, and routes FamilyOfParts to
    /// WizFamilyStep. Any unlisted mapping returns null.
    /// </summary>
    public class WizMethodStep : WizMethodStepBase
	{
		protected override ControlC CreateControl()
		{
            InputMethod input = new InputMethod();
            input.rdbFamily.Visible = true;
            return input;
		}

        public override WizardStep GetNextStep(StepHashTable sht)
        {
            switch (Report.Mapping)
            {
                case InputMappingType.None:
                    return sht[typeof(WizManualStep)];
                case InputMappingType.WorkSheet:
                    return sht[typeof(WizExcelStep)];
                case InputMappingType.FamilyOfParts:
                    return sht[typeof(WizFamilyStep)];
                case InputMappingType.ExtendExisting:
                    return sht[typeof(WizExtSelectStep)];
                default:
                    return null;
            }
        }
	}
}
