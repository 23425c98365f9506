/*
 * Collects the values for each extended property and builds the common part-name pattern per
 * language. UpdateReport writes each language's extCommonPattern, starting from shortcuts or the
 * original-name wildcard, and adds placeholders for properties marked bAddToPartName. It then has
 * the data source generate per-file patterns and rebinds the report. Validate caps the number of
 * value combinations, which is the same product WizExtPartNames later expands into variants.
 */
using System;
using DevComponents.DotNetBar.Controls;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;
using AlleVia.Common.Streams;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Microsoft.VisualBasic;


namespace AlleVia.SMAP.BulkPartAdder
{
    public class WizExtValueStep : WizardStep
    {
        protected override ControlC CreateControl()
        {
            return new ExtPropValues();
        }

        public override string Name
        {
            get
            {
                return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpwExtValues", "#<bpwExtValues>"];
            }
        }

        public override WizardStep GetNextStep(StepHashTable sht)
        {
            return sht[typeof(WizExtPartNames)];
        }

        public override WizardStep GetPrevStep(StepHashTable sht)
        {
            return sht[typeof(WizExtPropStep)];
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
        public override bool UpdateReport(bool onPrev)
        {
            Report.Update();

            foreach (Language language in DataSource.Langs)
            {
                // The common pattern starts from the one in the header when shortcut keys were put
                // into it, else from the original part-name wildcard. Each property with
                // bAddToPartName whose key is not in it is appended as a placeholder.
                string strME = DataSource.LangDef.FindByidLang((int)language).extCommonPattern;
                // If removing shortcuts leaves the header unchanged, it contains none. The pattern
                // then restarts from the original part-name wildcard placeholder, and any earlier
                // header text is dropped.
                if (DefCharSet.RemoveShortcuts(strME) == strME)
                    strME = "[" + MultiInfo.OriginalPartnameWildcard + "]";

                // check for shortcuts which were put into the header of the extend pattern via double-click from property list
                foreach (ExtPropSet.PropsRow prop in Report.ext.Props.Select(@"bAddToPartName=True"))
                {
                    MultiInfoSet.PropNamesRow row = DataSource.PropNames.FindByidPropidLang(prop._idProp, (int)language);
                    if (row != null)
                    {
                        int idDefChar = DefCharSet.GetPropID(row.strName, language);
                        bool bShortCut = false;
                        if (idDefChar >= 0)
                        {
                            string strShort = DefCharSet.merk.prp.FindByid_prop(idDefChar).shortcut;
                            // A shortcut counts only when it is non-empty and not "#". Its key is
                            // the shortcut wrapped in percent signs, so "%L%" is replaced by "
                            // [Length] " when present. A property whose key is not found is
                            // appended at the end.
                            if (Strings.Len(strShort) > 0 && strShort != "#")
                            {
                                string strKey = "%" + DefCharSet.merk.prp.FindByid_prop(idDefChar).shortcut + "%";
                                if (strME.IndexOf(strKey) >= 0)
                                {
                                    strME = strME.Replace(strKey, " [" + row.strName + "] ");
                                    bShortCut = true;
                                }
                            }
                        }
                        if (!bShortCut)
                            // just add property as a placeholder
                            strME = strME + " [" + row.strName + "]";
                    }
                }
                // Remaining shortcuts are stripped and double spaces collapsed before storing, so
                // the stored pattern holds only text and placeholders.
                DataSource.LangDef.FindByidLang((int)language).extCommonPattern = DefCharSet.RemoveShortcuts(strME).Replace("  ", " ");
            }
            // generate extPatterns
            DataSource.GenerateExtPatterns(Report.SourceFiles);
            Report.Rebind();
            return true;
        }

        public override bool Validate(LogMan lm)
        {
            // The combination count is the product of all value counts; for example, 3, 4 and 5
            // values give 60. A count above BulkPartApp.ExtMaxVariants is logged with the message
            // and blocks the step.
            int maxVariants = BulkPartApp.ExtMaxVariants;
            int combinationCount = 1;
            foreach (ExtPropSet.PropsRow propsRow in Report.ext.Props)
            {
                combinationCount *= propsRow.nExtValCount;
            }
            if (combinationCount > maxVariants)
            {
                lm.Log(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaExtTooManyVariants", "#<bpaExtTooManyVariants>"] + "\r\n\r\n" + combinationCount.ToString());
                return false;
            }

            return true;
        }
    }
}
