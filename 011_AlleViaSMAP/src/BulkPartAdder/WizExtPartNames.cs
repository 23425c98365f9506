/*
 * Turns the extend-parts settings into one variant row per source file and value combination. Each
 * row gets property values, a resolved part-name pattern and per-language file names. UpdateReport
 * saves the pattern text and filename choice from the ExtPartNames control in Report.extHeader,
 * then rebuilds the variant tables of Report.DataSource. For each source file it reads the SMAP
 * data and property manager, fills each property value for each combination, substitutes the
 * extended values into the part-name pattern, and searches for a file name DBDoc does not yet
 * know. GetPrevStep only leaves the step after the user confirms, and GetNextStep goes on to
 * WizPartValStep.
 */
using System;
using System.Collections.Generic;
using DevComponents.DotNetBar.Controls;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;
using AlleVia.Common.Streams;
using System.Text;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.GUIDS;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;

namespace AlleVia.SMAP.BulkPartAdder
{
    public class WizExtPartNames : WizardStep
    {
        protected override ControlC CreateControl()
        {
            return new ExtPartNames();
        }

        public override string Name
        {
            get
            {
                return Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpwExtPartNames", "#<bpwExtPartNames>"];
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
            return sht[typeof(WizPartValStep)];
        }

        public override WizardStep GetPrevStep(StepHashTable sht)
        {
            // Going back needs a Yes in the confirmation box; any other answer returns null
            // instead of the previous step.
            if (MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaConfirmGoBack", "#<bpaConfirmGoBack>"], System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation, LogMan.strApp) != System.Windows.Forms.DialogResult.Yes)
                return null;

            return sht[typeof(WizExtValueStep)];
        }

        public override bool FixedControl
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// The two header fields are saved in both directions, but the variant tables are only
        /// rebuilt when moving forward. Both paths return true.
        /// </summary>
        public override bool UpdateReport(bool onPrev)
        {
            Report.extHeader.strCommonPattern = ((ExtPartNames)Control).txtCommon.Text;
            Report.extHeader.bGenFilenames = ((ExtPartNames)Control).rdbUsePartNameForFilename.Checked;
            if (onPrev) return true;

            // calculate combination count
            int combinationCount = 1;
            // The combination count is the product of every extended property's value count. For
            // example, counts 3 and 2 give 6 variants per source file. With no extended properties
            // the count stays 1.
            foreach (ExtPropSet.PropsRow propsRow in Report.ext.Props)
            {
                combinationCount *= propsRow.nExtValCount;
            }

            // adding rows to special variant match table
            MultiInfo dataSource = Report.DataSource;
            dataSource.ClearVars();

            for (int j = 0; j <= Report.SourceFiles.Count - 1; j++)
            {
                // get sourcefiles and attribs
                string key_docFP = System.Convert.ToString(Report.SourceFiles.GetKey(j));
                string currentExtension = FileServer.GetExtensionName(key_docFP);
                StdDocument stdDoc = (StdDocument)Report.SourceFiles[key_docFP];
                SMAPInfo current = new SMAPInfo();
                PropMan currentPM = new PropMan();
                try
                {
                    // Documents whose status is StreamCreated are read from their SourceFP, the
                    // others from the source list key. The same source feeds both the SMAP data
                    // and the property manager.
                    var source = stdDoc.StatusID == STATUS.StreamCreated ? FileServer.DownloadForRead(stdDoc.SourceFP) : FileServer.DownloadForRead(key_docFP);
                    current.Read(source, true, false, false);
                    DataGuide.dg.AssignGUIDs(current, new EmptyLogMan(false), true);
                    currentPM.ReadFile(source);
                }
                catch (Exception e)
                {
                    throw;
                }
                SingleStream Source = null;
                // Only single-stream and multi-stream data are handled; any other stream type
                // aborts the whole update with InvalidSmapInfoException. For multi streams, the
                // document's iVariant picks the stream, and the gs properties of that variant are
                // merged into currentPM.
                switch (current.nStreamType)
                {
                    case STREAM_TYPE.SINGLE_STREAM:
                        Source = current.ss;
                        break;
                    case STREAM_TYPE.MULTI:
                        Source = current.ms[stdDoc.iVariant];
                        if (current.gs != null)
                            Document.Extensions.AddPropsTo(current.gs, currentPM, stdDoc.iVariant);
                        break;
                    default:
                        throw new InvalidSmapInfoException(key_docFP);
                }

                // filter technical parameters
                var techParams = new List<String>(FileServer.GetManagedPropNames(stdDoc.SourceFP));
                techParams.Add(LocalLRS.GetStr("strVersion"));

                // varIndex drives the variant suffix. It starts at -1 for each source file and is
                // only increased while searching for a free file name.
                int varIndex = -1;

                for (int i = 0; i <= combinationCount - 1; i++)
                {
                    // create dictionary for the file variant
                    int variantID = j * combinationCount + i;
                    MultiInfoSet.VarDefRow varDefRow = dataSource.VarDef.AddVarDefRow(variantID, "1", "", key_docFP, stdDoc.SourceFP, "");
                    
                    // fill prop values

                    foreach (MultiInfoSet.PropDefRow propDefRow in dataSource.PropDef)
                    {
                        // Each PropDef row is handled once per variant, keyed by its name in the
                        // report language. A missing or empty name becomes an empty string.
                        MultiInfoSet.PropNamesRow propNamesRow = dataSource.PropNames.FindByidPropidLang(propDefRow.idProp, (int)Report.Lang);
                        string propName = (propNamesRow != null && Strings.Len(propNamesRow.strName) > 0 ? propNamesRow.strName : "");
                        switch ((PROP_CLASS)(short)propDefRow.nPropClass)
                        {
                            case PROP_CLASS.SMAP:
                            case PROP_CLASS.SMAPINT:
                            case PROP_CLASS.SMAPVAR:
                            case PROP_CLASS.VARIABLE:
                                // SMAP-class properties are looked up by GUID in the source's
                                // property manager, at the document variant for multi streams and
                                // at index 0 otherwise. An empty GUID, a null item or any
                                // exception during lookup leaves no value row for the property.
                                if (!Guids.IsEmptyGuid(propDefRow.guidProp))
                                {
                                    try
                                    {
                                        PropItem pi = current.pm[current.pm.FindPropGUID(propDefRow.guidProp),
                                            current.nStreamType == STREAM_TYPE.MULTI ? stdDoc.iVariant : 0];
                                        if (pi != null)
                                            dataSource.PropVals.AddPropValsRow(propDefRow, varDefRow, pi.strDisplayValue());
                                    }
                                    catch (Exception e)
                                    {

                                    }
                                }
                                break;
                            case PROP_CLASS.CUSTOM:
                                if (currentPM.HasCustom(propName) && !techParams.Contains(propName, StringComparer.OrdinalIgnoreCase))
                                    dataSource.PropVals.AddPropValsRow(propDefRow, varDefRow, currentPM.GetCustom(propNamesRow.strName));
                                else
                                    dataSource.PropVals.AddPropValsRow(propDefRow, varDefRow, "");
                                break;
                            case PROP_CLASS.STANDARD:
                                if (!techParams.Contains(propName, StringComparer.OrdinalIgnoreCase))
                                {
                                    // Standard properties map to FILE_ID by subtracting 300 from
                                    // the property ID; CAD properties below map to CAD_ID by
                                    // subtracting 350.
                                    FILE_ID fid = (FILE_ID)(propDefRow.idProp - 300);
                                    dataSource.PropVals.AddPropValsRow(propDefRow,
                                        varDefRow, currentPM.GetStd(fid));
                                }
                                else
                                    dataSource.PropVals.AddPropValsRow(propDefRow, varDefRow, "");
                                break;
                            case PROP_CLASS.CAD:
                                CAD_ID cid = (CAD_ID)(propDefRow.idProp - 350);
                                // The filename CAD property is filled even when it is listed as
                                // technical; other technical CAD properties get an empty value.
                                if (!techParams.Contains(propName, StringComparer.OrdinalIgnoreCase) ||
                                    cid == CAD_ID.FILENAME)
                                    // special rule for filename (because template filename is used as prefix of filename)
                                    dataSource.PropVals.AddPropValsRow(propDefRow, varDefRow, currentPM.GetCad(cid));
                                else
                                    dataSource.PropVals.AddPropValsRow(propDefRow, varDefRow, "");
                                break;
                        }
                    }

                    // fill extended properties and pattern info
                    int variantsLeft = combinationCount;
                    StringBuilder sb = new StringBuilder();
                    // strPatternEN starts as the file's new part-name pattern, and its
                    // placeholders are replaced with this combination's values below.
                    string strPatternEN = Report.ext.PartNames.FindBy_strOrigFileName(key_docFP).strNewPartNamePattern;

                    // collecting pattern properties
                    var propNameRegex = new Regex(@"(\[[^]]+\])");
                    var propCollection = propNameRegex.Matches(strPatternEN);
                    foreach (Match match in propCollection)
                    {
                        sb.Append(match.Groups[0]);
                        sb.Append("_");
                    }

                    // trim leading and trailing underscores
                    var strModelNumber = sb.ToString().Trim(new char[] { '_' });

                    foreach (ExtPropSet.PropsRow propRow in Report.ext.Props)
                    {
                        // valueIndex decodes i as a mixed-radix number in which the first extended
                        // property varies slowest. For counts 3 and 2 and i = 4, the first
                        // property gets 4 % 6 / 2 = 2 and the second gets 4 % 2 / 1 = 0. This
                        // depends on variantsLeft being divided by each count in the same order at
                        // the end of the loop.
                        int valueIndex = i % variantsLeft / (variantsLeft / propRow.nExtValCount);
                        string value = "";

                        ExtPropSet.ExtPropValRow propValRow = Report.ext.ExtPropVal.FindBy_idProp_idVal(propRow._idProp,
                            valueIndex);
                        
                        if (propValRow != null)
                            value = propValRow.strValue;

                        // An extended property that already got a value in the PropDef pass above
                        // keeps it; only a missing one gets the extended value here.
                        if (dataSource.PropVals.FindByidPropidVar(propRow._idProp, varDefRow.idVar) == null)
                        {
                            // insert in prop values table, because it is missing (checkbox not used in template)
                            dataSource.PropVals.AddPropValsRow(dataSource.PropDef.FindByidProp(propRow._idProp),
                                varDefRow, value);
                        }

                        
                        string propPlaceholder = "[" + propRow.strName + "]";
                        // A non-empty norm code replaces the plain value in both the pattern and
                        // the model number, while the value row above keeps strValue.
                        if ((propValRow != null) && Strings.Len(propValRow.strNormCode) > 0)
                            value = propValRow.strNormCode;

                        strPatternEN = strPatternEN.Replace(propPlaceholder, value);
                        // A blank value would leave a gap in the model number, so the property
                        // name and index are used instead, e.g. "Length_2".
                        if (!String.IsNullOrWhiteSpace(value))
                            strModelNumber = strModelNumber.Replace(propPlaceholder, value);
                        else
                            strModelNumber = strModelNumber.Replace(propPlaceholder, propRow.strName + "_" + valueIndex);

                        variantsLeft /= propRow.nExtValCount;
                    }

                    // Double spaces left by the substitutions are collapsed and the ends trimmed.
                    // This trimmed pattern is what the file name is built from and what is stored
                    // with the variant.
                    strPatternEN = strPatternEN.Replace("  ", " ").Trim();

                    // create filename

                    // version suffix for variant file name
                    string strSuffixVersion = Settings.AddVersionSuffix && !BulkPartApp.CreateMulti ? "_v" + Report.Header[0].partVersion : "";

                    // language specific parameters for file names
                    string strFilenameNoExtFilter = ""; // used for finding variants which exist

                    // names holds one base file name per language, in LangDef order, and both
                    // loops below index it the same way.
                    string[] names = new string[dataSource.LangDef.Count];

                    for (int iLang = 0; iLang < dataSource.LangDef.Count; iLang++)
                    {
                        MultiInfoSet.LangDefRow langDefRow = dataSource.LangDef[iLang];
                        LangData ld = Source.LD((Language)(langDefRow.idLang));
                        // In edit mode each name is the existing part file name without extension;
                        // otherwise the name is built from the pattern or from the source file
                        // name.
                        if (!BulkPartApp.EditMode)
                        {
                            // When the part-name option is chosen and the pattern is not empty,
                            // the name comes from the pattern itself. A Latin UI language keeps
                            // only ALLOWED_PATH_PART characters; any other UI language drops only
                            // FORBIDDEN_PATH_PART characters. The check uses the UI language, not
                            // the row's language.
                            if (((ExtPartNames)Control).rdbUsePartNameForFilename.Checked && !String.IsNullOrEmpty(strPatternEN))
                            {
                                strFilenameNoExtFilter = "";

                                // removing illegal chars                        
                                StringBuilder sb2 = new StringBuilder();
                                // bSpace records that the last appended character was a
                                // replacement underscore, so each run of rejected characters
                                // becomes a single underscore. For example, if space and '/' are
                                // rejected, "A /B" becomes "A_B".
                                bool bSpace = false;
                                foreach (Char c in strPatternEN)
                                {
                                    if (LRS.IsLangLatin(Singleton<LRS>.Instance.Language))
                                    {
                                        if (FileServer.ALLOWED_PATH_PART.IndexOf(c) >= 0)
                                        {
                                            // allowed characters only
                                            sb2.Append(c);
                                            bSpace = false;
                                        }
                                        else if (!bSpace)
                                        {
                                            // characters, which are not allowed, replaced by "_"
                                            sb2.Append("_");
                                            bSpace = true;
                                        }
                                    }
                                    else if (FileServer.FORBIDDEN_PATH_PART.IndexOf(c) < 0)
                                    {
                                        sb2.Append(c);
                                        bSpace = false;
                                    }
                                    else if (!bSpace)
                                    {
                                        // forbidden characters replaced by "_"
                                        sb2.Append("_");
                                        bSpace = true;
                                    }
                                }
                                strFilenameNoExtFilter = sb2.ToString();
                            }
                            else
                            {
                                // normal ordering part (filename contains version suffix in all cases)
                                strFilenameNoExtFilter = FileServer.GetFileNameWithoutExtension(ld.strPartFileName);
              
                                if (String.IsNullOrWhiteSpace(strFilenameNoExtFilter))
                                    strFilenameNoExtFilter = FileServer.GetFileNameWithoutExtension(key_docFP);

                                strFilenameNoExtFilter = strFilenameNoExtFilter.Replace("_v" + Source.SH.strPartVersion, "") + "_" + strModelNumber;
                            }
                            names[iLang] = strFilenameNoExtFilter;
                        }
                        else
                            names[iLang] = FileServer.GetFileNameWithoutExtension(ld.strPartFileName);
                    }

                    // find an unused filename
                    if (!BulkPartApp.EditMode)
                    {
                        // One varIndex is shared by all languages, so a name taken in any language
                        // raises the suffix for all of them. A candidate is free only when both
                        // the plain name and the version-suffixed name return "#". The inner loop
                        // ends only through that break.
                        for (int k = 0; k < dataSource.LangDef.Count; k++)  // foreach language
                        {
                            MultiInfoSet.LangDefRow langDefRow = dataSource.LangDef[k];
                            Source.LD((Language)(langDefRow.idLang));

                            for (int num = 0; num < 10000000000; num++)     // foreach count of variant
                            {
                                // GetVarSuffix maps the current varIndex to a suffix; a blank
                                // suffix adds nothing to the candidate name.
                                string suffix = BulkPartApp.GetVarSuffix(varIndex);
                                string strFilenamePartExt =
                                    names[k] +
                                    (String.IsNullOrWhiteSpace(suffix) ? "" : "_" + suffix);

                                // check if varFile exists
                                if (DBDoc.GetDocFilepathByFilename(strFilenamePartExt) == "#" &&
                                    DBDoc.GetDocFilepathByFilename(strFilenamePartExt + strSuffixVersion) == "#")
                                    break;


                                // else go on
                                varIndex++;
                            }

                        }
                    }

                    // set the same variant for all languages
                    string strSuffix = BulkPartApp.GetVarSuffix(varIndex);
                    
                    // The suffix found by the search is applied to every language, so all names of
                    // one variant share it. In edit mode the names are used without suffix or
                    // version.
                    for (int k = 0; k < dataSource.LangDef.Count; k++)
                    {
                        MultiInfoSet.LangDefRow langDefRow = dataSource.LangDef[k];
                        LangData ld = Source.LD((Language)(langDefRow.idLang));

                        // set name of file
                        string strName;
                        if (!BulkPartApp.EditMode)
                        {
                            strName = FileServer.AddExtension(
                                names[k] + (string.IsNullOrWhiteSpace(strSuffix) ? "" : "_" + strSuffix) + strSuffixVersion,
                                currentExtension);
                        }
                        else
                        {
                            strName = FileServer.AddExtension(
                                names[k],
                                currentExtension);
                        }

                        // Only the report language stores the resolved pattern as its part name.
                        // Other languages take the pattern with the file's old part name replaced
                        // by their own part name, shortcuts removed.
                        if (langDefRow.idLang == (int)Report.Lang)
                            // name for current language
                            dataSource.VarNames.AddVarNamesRow(varDefRow, langDefRow, ld.strPartFolder, strName, strPatternEN);
                        else            // name for other languages (use strOrigFileName)
                        {
                            string strME2 = strPatternEN.Replace(Report.ext.PartNames.FindBy_strOrigFileName(key_docFP).strOldPartName, DefCharSet.RemoveShortcuts(ld.strPartName));
                            dataSource.VarNames.AddVarNamesRow(varDefRow, langDefRow, ld.strPartFolder, strName, strME2);
                        }
                    }

                }
                varIndex++;
            }

            // fill up variant ID table
            dataSource.OnVarsChanged();

            return true;
        }
    }
}
