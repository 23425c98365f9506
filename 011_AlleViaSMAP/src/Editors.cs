/*
 * Fills gaps in a part's multilingual data by copying values from a source language into one or
 * more target languages. The array overload calls the single-language overload once per target.
 * The single-language overload first fills empty category paths and specs for every language. When
 * the languages differ, it then copies empty part names and part file names, stops if any property
 * has no source-language name, and assigns GUIDs. Last, it fills each missing target property name
 * from the cached property definition, or else copies the source name.
 */
using AlleVia.SMAP.Document;
using System;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.Common;
using AlleVia.Common.Streams;
using System.Xml.Serialization;
using AlleVia.SMAP.Tools;
using LRS=AlleVia.Common.LRS;
using AlleVia.SMAP.Base.Cad;
using AlleVia.SMAP.GUIDS;
using Microsoft.VisualBasic;

namespace AlleVia.SMAP
{
    public class Editors
    {
        /// <summary>
        /// Returns true if at least one target call returned true, and false for an empty array.
        /// The loop never stops early, so every target language is processed even after one
        /// succeeds.
        /// </summary>
        public static bool FixTranslations(SMAPInfo si, Language srcLang, Language[] destLangs, LogMan lm)
        {
            bool b = false;

            foreach (Language destLang in destLangs)
            {
                if (FixTranslations(si, srcLang, destLang, lm))
                    b = true;
            }

            return b;
        }

        public static bool FixTranslations(SMAPInfo si, Language srcLang, Language destLang, LogMan lm)
        {

            #region 'Category
            // This loop runs for every language in si.Langs before the srcLang == destLang check,
            // so category data is filled even when nothing else is. An empty path is taken from
            // the source language's header. An empty spec becomes the last category level, the
            // entry at index getCatLevelSum() - 1.
            foreach (Language lang in si.Langs)
            {
                LangHeader lh = si.stream.LH(lang);
                if (Strings.Len(lh.strCatPath) < 1)
                    lh.strCatPath = si.stream.LH(srcLang).strCatPath;
                if (Strings.Len(lh.strCatSpec) < 1)
                    lh.strCatSpec = lh.getCatLevels()[lh.getCatLevelSum() - 1];
            }
            #endregion

            // With the same source and target, only the category fill above is applied and the
            // result is false.
            if (srcLang == destLang)
                return false;
            #region 'Part Name and Files Names
            // A single-stream part holds one set of part data, so empty target names come from
            // si.ss.LD() with no language argument. A multi-stream part is handled per part index,
            // copying from srcLang.
            if (si.nStreamType == STREAM_TYPE.SINGLE_STREAM)
            {
                LangData ld = si.ss.LD(destLang);
                if (ld.strPartName.Length == 0)
                    ld.strPartName = si.ss.LD().strPartName;
                if (ld.strPartFileName.Length == 0)
                    ld.strPartFileName = si.ss.LD().strPartFileName;
            }
            else
            {
                for (int i3 = 0; i3 <= si.ms.nPartCount - 1; i3++)
                {
                    LangData ld = si.ms.LD(destLang, i3);
                    if (ld.strPartName.Length == 0)
                        ld.strPartName = si.ms.LD(srcLang, i3).strPartName;
                    if (ld.strPartFileName.Length == 0)
                        ld.strPartFileName = si.ms.LD(srcLang, i3).strPartFileName;
                }
            }
            #endregion

            #region 'Properties
            InfoPropMan pm = si.pm;

            // If any property has no source-language name, the manager's Check() runs and the
            // method returns false before GUIDs are assigned or any property name is copied.
            for (int i = 0; i <= pm.nPropSum - 1; i++)
            {
                if (Strings.Len(pm.strName(srcLang, i)) == 0)
                {
                    si.pm.Check();
                    return false;
                }
            }
            #endregion

            try
            {
                // DataGuide.lm is a static shared field; a null lm becomes an EmptyLogMan so the
                // catch below can still log. If AssignGUIDs throws, no property names are
                // translated and the result is false.
                GUIDS.DataGuide.lm = lm ?? new EmptyLogMan(false);
                DataGuide.dg.AssignGUIDs(si, GUIDS.DataGuide.lm, false, true, true);
            }
            catch (Exception ex)
            {
                GUIDS.DataGuide.lm.Log(ex);
                return false;
            }


            #region 'Properties'Names
            for (int i = 0; i <= pm.nPropSum - 1; i++)
            {
                try
                {
                    int lenDest = 0;
                    // A failed read of the target name leaves lenDest at 0, so the name is treated
                    // as missing.
                    try { lenDest = Strings.Len(pm.strName(destLang, i)); } catch { }

                    if (lenDest == 0)
                    {
                        // The property is looked up in DBCache by class and GUID. An ID below 1
                        // means no match, and the source-language name is copied as is.
                        PropDef pd = new PropDef() { 
                            SmapType = pm.nPropClass(i),
                            GUIDProp = pm.guidProp(i) };
                        pd.ID = DBCache.Properties.Find(pd);
                        if (pd.ID < 1)
                        {
                            pm.setName(destLang, i, pm.strName(srcLang, i));
                        }
                        else
                        {
                            // On a match, both the source and target names are overwritten with
                            // the cached definition's texts by switching pd.Lang. pd.Lang is then
                            // set to LocalLRS.Lang.
                            pd = (PropDef)DBCache.Properties[pd.ID];
                            pd.Lang = srcLang;
                            pm.setName(srcLang, i, pd.Name);
                            pd.Lang = destLang;
                            pm.setName(destLang, i, pd.Name);
                            pd.Lang = LocalLRS.Lang;
                        }
                    }

                }
                catch (Exception)
                {
                    // An exception for one property only falls back to copying its source name;
                    // the loop goes on with the next property.
                    pm.setName(destLang, i, pm.strName(srcLang, i));
                }
            }


            // True once GUIDs were assigned, even if no name actually changed.
            return true;
            #endregion
        }
    }
}
