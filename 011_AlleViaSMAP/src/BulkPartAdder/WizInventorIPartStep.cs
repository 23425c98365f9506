/*
 * Wizard step for choosing an Inventor iPart master, reached from WizMethodInventorStep and
 * leading to WizCatPropStep. It overrides LRSNamespace, so its title and validation message are
 * looked up under the Inventor namespace rather than the namespace the other steps pass literally.
 */
using System.Windows.Forms;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces;
using AlleVia.Common.UserInterfaces.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
    public class WizInventorIPartStep : WizardStep
    {
        /// <summary>
        /// Used by Name and Validate below as the first key of each LRS lookup.
        /// </summary>
        public override string LRSNamespace
        {
            get
            {
                return "AlleVia.SMAP.BulkPartAdder.Inventor";
            }
        }

		protected override ControlC CreateControl()
		{
            return new Inventor.InventorIPartOptions();
		}

        public override string Name
        {
			get
			{
                return Singleton<LRS>.Instance[LRSNamespace, "bpaStep2IPart", "#<bpaStep2IPart>"];
			}
        }

        public override bool FixedControl
        {
			get
			{
				return false;
			}
        }

        public override WizardStep GetNextStep(StepHashTable sht)
        {
            return sht[typeof(WizCatPropStep)];
        }

        public override WizardStep GetPrevStep(StepHashTable sht)
        {
            return sht[typeof(WizMethodInventorStep)];
        }

        /// <summary>
        /// Driver's Control
        /// </summary>
        protected Inventor.InventorIPartOptions IPartOptionsControl
        {
            get
            {
                return (Inventor.InventorIPartOptions)Control;
            }
        }

        /// <summary>
        /// Checks only that the master text box is not empty. An empty box logs an information
        /// message and blocks the step; any other text passes without further checks.
        /// </summary>
        public override bool Validate(LogMan lm)
        {
            if (IPartOptionsControl.txtMaster.Text.Length == 0)
            {
                lm.Log(Singleton<LRS>.Instance[LRSNamespace, "bpaSelectIPartMaster", "#<bpaSelectIPartMaster>"],
                    MsgBoxStyle.Information, LogMan.LOG_MODE.ALL, null);
                return false;
            }

            return true;
        }

    }
}
