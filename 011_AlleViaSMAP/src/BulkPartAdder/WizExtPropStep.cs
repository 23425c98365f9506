/*
 * Lets the user pick which template properties are extended, and checks the category data before
 * extension values are entered. Validate requires a category, at least one characteristic, names
 * in every language under EPLAN branding, a valid last category, confirmation for an empty
 * specification and at least one non-original SMAP-class property. UpdateReport then syncs
 * Report.ext.Props with the SMAP-class properties the source category does not manage. It drops
 * extended rows whose property or current-language name no longer matches. A step built with
 * direct set to true reports itself as first.
 */
using System;
using DevComponents.DotNetBar.Controls;
using AlleVia.SMAP.Base;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.GUIDS;
using AlleVia.Common.Streams;
using AlleVia.Common;

namespace AlleVia.SMAP.BulkPartAdder
{
    public class WizExtPropStep : WizardStep
    {
        /// <summary>
        /// Set only by the constructor that takes a flag, and returned by IsFirst.
        /// </summary>
        public bool DirectLoaded = false;
        public WizExtPropStep()
        {
        }
        public WizExtPropStep(bool direct)
        {
            this.DirectLoaded = direct;
        }

        public override bool AllowLangChange
        {
            get
            {
                return true;
            }
        }

        protected override ControlC CreateControl()
        {
            return new CatPropEditor();
        }

        public override string Name
        {
            get
            {
                return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpwExtCatProp", "#<bpwExtCatProp>"];
            }
        }

        public override WizardStep GetNextStep(StepHashTable sht)
        {
            return sht[typeof(WizExtValueStep)];
        }
        public override WizardStep GetPrevStep(StepHashTable sht)
        {
            return sht[typeof(WizExtSelectStep)];
        }
        public override bool IsFirst
        {
            get
            {
                return this.DirectLoaded;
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
        /// Raises the parent form's height to at least 500 scaled by the screen's vertical ratio; a
        /// taller form is left as it is.
        /// </summary>
        public override bool OnBeforeLoad(System.Windows.Forms.Form parent)
        {
            int deltaY = System.Convert.ToInt32(500.0 * Base.Utils.GetScreenRatioY());
            if (parent.Height < deltaY)
                parent.Height = deltaY;
            return base.OnBeforeLoad(parent);
        }
        public CatPropEditor CatPropControl
        {
            get
            {
                return (CatPropEditor)this.Control;
            }
        }
        /// <summary>
        /// Each check shows its own warning and returns false at the first failure, so the order
        /// decides which message the user sees.
        /// </summary>
        public override bool Validate(LogMan lm)
        {
            if (String.IsNullOrEmpty(Report.rowHeader.strCatBranch))
            {
                MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaSelectCategory", "#<bpaSelectCategory>"], System.Windows.Forms.MessageBoxIcon.Warning, LogMan.strApp);
                return false;
            }
            var view = DataSource.PropDefChars;
            if (view.Count == 0)
            {
                MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaAddChar", "#<bpaAddChar>"], System.Windows.Forms.MessageBoxIcon.Warning, LogMan.strApp);
                return false;
            }

            // Under EPLAN branding, every characteristic needs a non-empty name in every language
            // of the data source. The warning shows the symbol of the first language without a
            // name.
            if (Branding.BrandingType == BRANDING_TYPE.EPLAN)
            {
                foreach (System.Data.DataRowView drv in view)
                {
                    MultiInfoSet.PropDefRow propDef = (MultiInfoSet.PropDefRow)(drv.Row);
                    foreach (MultiInfoSet.LangDefRow langDef in Report.DataSource.LangDef)
                    {
                        MultiInfoSet.PropNamesRow row = Report.DataSource.PropNames.FindByidPropidLang(propDef.idProp, langDef.idLang);
                        if (row == null || row.strName.Length == 0)
                        {
                            MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaEmptyCharName", "#<bpaEmptyCharName>"] +
                                "\r\n" + LRS.LangToSymbol((Language)langDef.idLang), System.Windows.Forms.MessageBoxIcon.Warning, LogMan.strApp);
                            return false;
                        }
                    }
                }
            }

            // check category ID at server
            try
            {
                // The last category of the branch is converted to a path part and validated with
                // the given arguments. Any exception becomes a warning with its message and blocks
                // the step.
                FileServer.ValidatePathPart(FileServer.PathFromNorm(General.GetLastCat(Report.rowHeader.strCatBranch), true), AlleVia.Common.Language.English, 32, 1, false);
            }
            catch (Exception ecat)
            {
                MsgBox.Create().Show(LocalLRS.GetStr("strCategory") + ": " + ecat.Message, System.Windows.Forms.MessageBoxIcon.Warning, LogMan.strApp);
                return false;
            }
            // check if specification is empty
            if (String.IsNullOrWhiteSpace(Report.rowHeader.strCatSpec))
            {
                // An empty specification passes only when the user does not answer No.
                if (MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaEmptySpecification", "#<bpaEmptySpecification>"], System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Information, LogMan.strApp) == System.Windows.Forms.DialogResult.No)
                    return false;
            }

            // check if at least one custom char exists
            foreach (MultiInfoSet.PropDefRow propDefRow in Report.DataSource.PropDef)
            {

                switch ((PROP_CLASS)(short)propDefRow.nPropClass)
                {
                    case PROP_CLASS.SMAP:
                    case PROP_CLASS.SMAPINT:
                    case PROP_CLASS.SMAPVAR:
                    case PROP_CLASS.VARIABLE:
                        if (!propDefRow.bOriginal)
                            return true;
                        break;
                }
            }
            MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaAddExtraChar", "#<bpaAddExtraChar>"], System.Windows.Forms.MessageBoxIcon.Warning, LogMan.strApp);
            return false;
        }

        public override bool UpdateReport(bool onPrev)
        {
            // Returns false only when the base update fails; Report.ext is created on first use.
            if (!base.UpdateReport(onPrev))
                return false;

            Report.Update();

            if (Report.ext == null)
                Report.ext = new ExtPropSet();

            // All ALL MANAGED PROPS AND TECHNICAL ONES
            PropertyIDList plm = DBCache.CatProp.FindByID_CAT(Report.SourceCatID); // id, order

            System.Collections.Specialized.StringCollection guidList = new System.Collections.Specialized.StringCollection();

            // PROPERTIES AND TECHNICAL ONES
            for (int i = 0; i <= plm.Count - 1; i++)
            {
                I_SMAPProperty pr = DBCache.CatProp[Report.SourceCatID, (int)plm[i]];
                guidList.Add(pr.GUIDProp);
            }

            foreach (MultiInfoSet.PropDefRow propDefRow in Report.DataSource.PropDef)
            {
                switch ((PROP_CLASS)(short)propDefRow.nPropClass)
                {
                    case PROP_CLASS.SMAP:
                    case PROP_CLASS.SMAPINT:
                    case PROP_CLASS.SMAPVAR:
                    case PROP_CLASS.VARIABLE:
                        if (!guidList.Contains(propDefRow.guidProp)) // if not managed with specification
                        {
                            // managing custom or technical properties to be extended
                            var propRow = Report.Props.FindBy_idProp(propDefRow.idProp); // templateDict
                            var extRow = Report.ext.Props.FindBy_idProp(propDefRow.idProp); // extPropDict
                            // A property is re-added when it has no extended row or its name
                            // changed, which replaces the old row and its settings. Otherwise only
                            // class, unit class, unit and variable are refreshed, and the rest of
                            // the row is kept.
                            if (extRow == null || propRow.strName != extRow.strName)
                            {
                                if (extRow != null)
                                    extRow.Delete();
                                Report.ext.Props.AddPropsRow(propDefRow.idProp, propRow._nPropClass, propRow.strName, 1, true, propRow.strVariable, propRow.strUnitClass, propRow.strUnit);
                            }
                            else
                            {
                                extRow._nPropClass = propRow._nPropClass;
                                extRow.strUnitClass = propRow.strUnitClass;
                                extRow.strUnit = propRow.strUnit;
                                extRow.strVariable = propRow.strVariable;
                            }
                        }
                        break;
                }
            }
            // Select() returns a row array, so rows can be deleted while iterating. A row is
            // removed when its property is gone from PropDef or its stored name differs from the
            // current-language name; a missing name counts as empty.
            foreach (ExtPropSet.PropsRow row in Report.ext.Props.Select())
            {
                // deleting old properties
                MultiInfoSet.PropDefRow propDefRow = Report.DataSource.PropDef.FindByidProp(row._idProp);
                MultiInfoSet.PropNamesRow namesRow = propDefRow == null ? null : Report.DataSource.PropNames.FindByidPropidLang(propDefRow.idProp, (int)Report.Lang);
                if (propDefRow == null ||
                    (namesRow == null ? String.Empty : namesRow.strName) != row.strName)
                    row.Delete();
            }

            return true;
        }
    }
}
