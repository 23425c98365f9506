/*
 * Opens the extend-parts branch of the wizard and checks that the source parts can be extended.
 * Validate rejects an empty source list. It then gathers the documents whose status is
 * StreamCreated and lets the user decide whether to generate them first. Going back returns to the
 * method step for the active CAD system; going forward opens WizExtPropStep.
 */
using System;
using System.Collections;
using DevComponents.DotNetBar.Controls;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;
using AlleVia.Common.Streams;

namespace AlleVia.SMAP.BulkPartAdder
{
    public class WizExtSelectStep : WizardStep
    {
        protected override ControlC CreateControl()
        {
            return new ExtendOptions();
        }

        public override string Name
        {
            get
            {
                return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpwExtSelect", "#<bpwExtSelect>"];
            }
        }

        protected ExtendOptions ExtendControl
        {
            get
            {
                return (ExtendOptions)this.Control;
            }
        }
        public override WizardStep GetNextStep(StepHashTable sht)
        {
            return sht[typeof(WizExtPropStep)];
        }

        public override WizardStep GetPrevStep(StepHashTable sht)
        {
            // SolidWorks and Inventor have their own method steps; every other CAD type goes back
            // to WizMethodStep.
            switch (Base.Unicad.CADMaster.CADType)
            {
                case CAD_TYPE.UCCT_SOLIDWORKS:
                    return sht[typeof(WizMethodSolidWorksStep)];
                case CAD_TYPE.CAD_INVENTOR:
                    return sht[typeof(WizMethodInventorStep)];
                default:
                    return sht[typeof(WizMethodStep)];
            }
        }

        public override bool FixedControl
        {
            get
            {
                return false;
            }
        }
        /// <summary>
        /// Same minimum-height rule as the property step: at least 500 scaled by the vertical
        /// screen ratio.
        /// </summary>
        public override bool OnBeforeLoad(System.Windows.Forms.Form parent)
        {
            int deltaY = System.Convert.ToInt32(500.0 * Base.Utils.GetScreenRatioY());
            if (parent.Height < deltaY)
                parent.Height = deltaY;
            return base.OnBeforeLoad(parent);
        }

        public override bool Validate(LogMan lm)
        {
            // only allowed if source file already contains variants
            if (Report.SourceFiles.Count == 0)
            {
                MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaNoBulkFile", "#<bpaNoBulkFile>"], System.Windows.Forms.MessageBoxIcon.Warning, LogMan.strApp);
                return false;
            }
            return extendPartsCheck(Report.SourceFiles);
        }

        /// <summary>
        /// Returns true when no document needs generating. Otherwise the answer decides: Yes
        /// returns the result of generating the collected documents, No continues without
        /// generating, and Cancel or any other result returns false.
        /// </summary>
        private bool extendPartsCheck(SortedList sourceFiles)
        {
            // only if source parts were already generated. otherwise ask for generating the source parts since thats needed for
            // property values in extended catalog
            MultiDocArray tmdA = new MultiDocArray();

            // get all parts in source list which are not generated yet
            bool bNotGen = false;
            // Only documents with status StreamCreated are collected; WizExtPartNames later reads
            // such documents from their SourceFP.
            foreach (StdDocument doc in Report.SourceFiles.Values)
            {
                if (doc.StatusID == STATUS.StreamCreated)
                {
                    tmdA.Add(doc);
                    bNotGen = true;
                }
            }

            // are there not genrated parts?
            if (bNotGen)
            {
                // ask for generating
                switch (MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.DBAdmin", "dbaExtendNotGenerQuestion", "To create single variants from the selected parts, the source files must be generated before.$N$Do you want to generate them as single files?$N$Click YES to generate the source files before, to get single customized variants with \"\"Extend parts\"\"!$N$Click NO to leave them NOT generated, but then you only get the variants as \"\"Parent parts\"\"!"], Branding.AppName, System.Windows.Forms.MessageBoxButtons.YesNoCancel, System.Windows.Forms.MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, null, System.Windows.Forms.HelpNavigator.Index, true, null))
                {
                    case System.Windows.Forms.DialogResult.Yes:
                        // generate
                        return BulkPartApp.GenerateFunct(tmdA);
                    case System.Windows.Forms.DialogResult.Cancel:
                        return false;
                    case System.Windows.Forms.DialogResult.No:
                        return true;
                }
            }
            else
                return true;

            return false;
        }

    }
}
