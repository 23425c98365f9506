/*
 * Wizard step that asks for a family master and checks its members before the wizard moves on. It
 * creates a FamilyOptions control, reaches it again through FamilyControl, and sits between
 * WizMethodStep and WizFeatureStep. Validate first requires text in the master box. It then reads
 * family information only while the control's status is still UNTESTED, and turns the resulting
 * status into a pass or a logged message.
 */
using System.Windows.Forms;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces;
using AlleVia.Common.UserInterfaces.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
	public class WizFamilyStep : WizardStep
	{
		protected override ControlC CreateControl()
		{
            return new FamilyOptions();
		}

        public override string Name
        {
			get
			{
                return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaStep2FamilyOfParts", "#<bpaStep2FamilyOfParts>"];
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
			return sht[typeof(WizFeatureStep)];
        }

        public override WizardStep GetPrevStep(StepHashTable sht)
        {
			return sht[typeof(WizMethodStep)];
        }

        /// <summary>
        /// Driver's Control
        /// </summary>
        protected FamilyOptions FamilyControl
        {
            get
            {
                return (FamilyOptions)Control;
            }
        }

        /// <summary>
        /// Passes only when the status ends as OK. NOT_UPTODATE and NO_CHECKED log their own
        /// messages. Any other status, including one that is still UNTESTED after the read, returns
        /// false with no message.
        /// </summary>
        public override bool Validate(LogMan lm)
        {
            if (FamilyControl.txtMaster.Text.Length==0)
            {
                lm.Log(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaSelectFamilyMaster", "#<bpaSelectFamilyMaster>"], 
                    MsgBoxStyle.Information, LogMan.LOG_MODE.ALL, null);
                return false;
            }

            // The read is skipped once a status is known, so a status set by an earlier pass is
            // reused on later validations.
            if (FamilyControl.CheckStatus == FamilyOptions.FAM_STATUS.UNTESTED)
                FamilyControl.ReadFamilyInfo();

            switch (FamilyControl.CheckStatus)
            {
                case FamilyOptions.FAM_STATUS.OK:
                    return true;

                case FamilyOptions.FAM_STATUS.NOT_UPTODATE:
                    lm.Log(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaFamilyMemberStatus", "#<bpaFamilyMemberStatus>"], 
                        MsgBoxStyle.Exclamation, LogMan.LOG_MODE.ALL, null);
                    return false;

                case FamilyOptions.FAM_STATUS.NO_CHECKED:
                    lm.Log(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaFamilyMemberNotSelected", "#<bpaFamilyMemberNotSelected>"],
                        MsgBoxStyle.Exclamation, LogMan.LOG_MODE.ALL, null);
                    return false;
            }

            return false;

        }
	}
}
