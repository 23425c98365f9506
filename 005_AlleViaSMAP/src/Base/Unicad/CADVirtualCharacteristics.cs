/*
 * Stores per-language name and value characteristics as dynamic attributes of the parent document.
 * Values for one language live in an attribute set named from the prefix SMAPVirtualCharValues_
 * plus the language symbol. The default language is an integer in the SMAPVirtualCharSettings set.
 * Language.Default passed to the readers and writers is replaced by LocalLRS.Lang. Several methods
 * bracket their access with OpenDynamicAttributes and CloseDynamicAttributes, closing with true
 * after writes and false after reads.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using AlleVia.SMAP.Base;
using AlleVia.Common;

namespace AlleVia.SMAP.Base.Unicad
{
    public class CADVirtualCharacteristics
    {
        /// <summary>
        /// Document whose dynamic attributes hold all the data; this class keeps no other state.
        /// </summary>
        protected CADDocumentBase xParent;

        /// <summary>
        /// Reads the stored integer and casts it to Language. When no value comes back it returns
        /// Language.Default, which PutCharacteristics treats as not yet set.
        /// </summary>
        public Language DefaultLanguage
        {
            get
            {
                object oVal = null;
                UNICAD_ATTRIBUTE_TYPE tType = UNICAD_ATTRIBUTE_TYPE.uadInteger;
                xParent.GetDynamicAttribute("SMAPVirtualCharSettings", "DefaultLanguage", ref tType, ref oVal);
                if (oVal != null)
                    return (Language)Convert.ToInt32(oVal);
                return Language.Default;
            }
            set
            {
                xParent.SetDynamicAttribute("SMAPVirtualCharSettings", "DefaultLanguage", UNICAD_ATTRIBUTE_TYPE.uadInteger, value);
            }
        }

        /// <summary>
        /// Lists one language for each values set that holds at least one attribute; empty sets are
        /// skipped. A set whose suffix cannot be converted yields Language.Default in the list. The
        /// list is unsorted, so callers that binary-search it sort it first.
        /// </summary>
        public virtual List<Language> GetLanguages()
        {
            xParent.OpenDynamicAttributes();
            List<Language> lngs = new List<Language>();
            List<string> sANames = xParent.GetDynamicAttributeSetsNames("SMAPVirtualCharValues*");
            if (sANames != null)
            {
                foreach (string sAtt in sANames)
                {
                    if (xParent.GetDynamicAttributesCount(sAtt) > 0)
                        lngs.Add(locGetLngFromVirtualAttSetName(sAtt));
                }
            }
            xParent.CloseDynamicAttributes(false);
            return lngs;
        }
        
        protected static VCharNameComparer cmpVCharName = new VCharNameComparer();
        /// <summary>
        /// Orders characteristics by name, ignoring case, so Sort and BinarySearch in
        /// IsEqualByNamesValues use one ordering.
        /// </summary>
        protected class VCharNameComparer : IComparer<VirtualCharacteristic>
        {
            public int Compare(VirtualCharacteristic x, VirtualCharacteristic y)
            {
                return String.Compare(x.Name, y.Name, true);
            }
        }
        
        /// <summary>
        /// Returns true when neither object has any language and false when they share none.
        /// Otherwise it compares only the characteristics in the language GetEqualLanguage picks.
        /// Each of x's characteristics must be found in y by name and must have the same active
        /// value, both compared without regard to case.
        /// </summary>
        public static bool IsEqualByNamesValues(CADVirtualCharacteristics x, CADVirtualCharacteristics y)
        {
            if (x == null)
                throw new ArgumentNullException("x");
            if (y == null)
                throw new ArgumentNullException("y");
            int iEqLng = GetEqualLanguage(x, y);
            if (iEqLng == 0)
                return true;
            if (iEqLng < 0)
                return false;
            
            //--- Compare arrays of VirtualCharacteristics
            List<VirtualCharacteristic> vX = x.GetCharacteristics((Language)iEqLng);
            List<VirtualCharacteristic> vY = y.GetCharacteristics((Language)iEqLng);
            // BinarySearch needs y sorted with the same comparer it searches with; x is walked in
            // its own order.
            vY.Sort(cmpVCharName);
            foreach (VirtualCharacteristic vCh in vX)
            {
                int iYInd = vY.BinarySearch(vCh, cmpVCharName);
                if (iYInd < 0)
                    return false;
                if (String.Compare(vCh.ActiveValue, vY[iYInd].ActiveValue, true) != 0)
                    return false;
            }
            return true;
        }
        /// <summary>
        /// Picks the shared language in this order: x's default if y has values in it, then y's
        /// default if x has values in it, then the local language if both have it, then the first
        /// language of x's sorted list that y also has. Returns 0 when neither has a language and
        /// -2 when none is shared. Example: x has {A, B} with default A, and y has {B} with default
        /// B. A is not in y, so the second test returns B.
        /// </summary>
        protected static int GetEqualLanguage(CADVirtualCharacteristics x, CADVirtualCharacteristics y)
        {
            List<AlleVia.Common.Language> lngs_x = x.GetLanguages();
            List<AlleVia.Common.Language> lngs_y = y.GetLanguages();
            if (lngs_x.Count == 0 && lngs_y.Count == 0)
                return 0;
            // Both lists are sorted because every test below uses BinarySearch.
            lngs_x.Sort();
            lngs_y.Sort();
            if (lngs_y.BinarySearch(x.DefaultLanguage) >= 0)
                return (int)x.DefaultLanguage;
            if (lngs_x.BinarySearch(y.DefaultLanguage) >= 0)
                return (int)y.DefaultLanguage;
            if (lngs_x.BinarySearch(LocalLRS.Lang) >= 0
                && lngs_y.BinarySearch(LocalLRS.Lang) >= 0)
                    return (int)LocalLRS.Lang;
            foreach (Language lng in lngs_x)
            {
                if (lngs_y.BinarySearch(lng) >= 0)
                    return (int)lng;
            }
            return -2;
        }

        /// <summary>
        /// When the requested language has no values, it falls back to the local language, then the
        /// stored default, then the first listed language. With no languages at all it returns an
        /// empty string. Each characteristic becomes a line of name, tab, " = " and active value,
        /// and the lines are joined by CRLF.
        /// </summary>
        public string ToString(Language lang)
        {
            List<Language> lngs = GetLanguages();
            if (!lngs.Contains(lang))
            {
                if (lngs.Contains(LocalLRS.Lang))
                    lang = LocalLRS.Lang;
                else if (lngs.Contains(DefaultLanguage))
                    lang = DefaultLanguage;
                else if (lngs.Count > 0)
                    lang = lngs[0];
                else
                    return string.Empty;
            }
            List<string> sPairs = new List<string>();
            foreach(VirtualCharacteristic vC in GetCharacteristics(lang))
            {
                sPairs.Add(vC.Name + "\t = " + vC.ActiveValue);
            }
            return String.Join("\r\n", sPairs.ToArray());
        }

        /// <summary>
        /// The index counts positions in the list GetCharacteristics returns for that language. An
        /// index at or past its end does nothing. Any error from the lookup or deletion, including
        /// one from a negative index, is swallowed.
        /// </summary>
        public void DeleteCharacteristic(int index, Language lang)
        {
            if (lang == Language.Default)
                lang = LocalLRS.Lang;
            List<VirtualCharacteristic> vChars = GetCharacteristics(lang);
            if (index < vChars.Count)
            {
                string sAttSetName = locGetAttSetNameForVirtualChars(lang);
                if (!String.IsNullOrEmpty(sAttSetName))
                {
                    try
                    {
                        xParent.DeleteDynamicAttribute(sAttSetName, vChars[index].Name);
                    }
                    catch (Exception) { }
                }
            }
        }

        /// <summary>
        /// Unlike the index overload, exceptions from the deletion reach the caller.
        /// </summary>
        public void DeleteCharacteristic(string sName, Language lang)
        {
            if (lang == Language.Default)
                lang = LocalLRS.Lang;
            string sAttSetName = locGetAttSetNameForVirtualChars(lang);
            if (!String.IsNullOrEmpty(sAttSetName))
                xParent.DeleteDynamicAttribute(sAttSetName, sName);
        }

        /// <summary>
        /// Writes one value as a string attribute in the language's set and returns the attribute
        /// write's result.
        /// </summary>
        public bool PutCharacteristic(string sName, string sValue, Language lang)
        {
            if (lang == Language.Default)
                lang = LocalLRS.Lang;
            string sAttSetName = locGetAttSetNameForVirtualChars(lang);
            if (!String.IsNullOrEmpty(sAttSetName))
                return xParent.SetDynamicAttribute(sAttSetName, sName, UNICAD_ATTRIBUTE_TYPE.STRING_TYPE, sValue);
            return false;
        }

        /// <summary>
        /// Keeps writing after a failed attribute write and returns false if any write failed. The
        /// items' own Language fields are ignored in favour of lang.
        /// </summary>
        public bool PutCharacteristics(List<VirtualCharacteristic> aChars, Language lang)
        {
            if (lang == Language.Default)
                lang = LocalLRS.Lang;
            string sAttSetName = locGetAttSetNameForVirtualChars(lang);
            bool result = true;
            if (!String.IsNullOrEmpty(sAttSetName))
            {
                foreach (VirtualCharacteristic vChar in aChars)
                {
                    if (!xParent.SetDynamicAttribute(sAttSetName, vChar.Name, UNICAD_ATTRIBUTE_TYPE.STRING_TYPE, vChar.ActiveValue))
                        result = false;
                }
            }
            return result;
        }

        /// <summary>
        /// Writes each characteristic into the set of its own language, so one call can fill
        /// several languages.
        /// </summary>
        public bool PutCharacteristics(List<VirtualCharacteristic> aChars)
        {
            string sAttSetName = "";
            bool result = true;
            Language defLang = Language.Default;
            xParent.OpenDynamicAttributes();
            if (aChars.Count > 0)
            {
                foreach (VirtualCharacteristic vChar in aChars)
                {
                    // The mapped language is stored back into the caller's object.
                    if (vChar.Language == Language.Default)
                        vChar.Language = LocalLRS.Lang;
                    sAttSetName = locGetAttSetNameForVirtualChars(vChar.Language);
                    // setting default language if there is no local default in DM
                    if (defLang == Language.Default && vChar.IsDefaultlanguage)
                    {
                        // Only the first item flagged as default sets the stored default, and
                        // later flagged items are ignored. defLang is local to this call, so
                        // whatever default was stored before is overwritten by that first flagged
                        // item.
                        DefaultLanguage = vChar.Language;
                        defLang = vChar.Language;
                    }
                    if (!xParent.SetDynamicAttribute(sAttSetName, vChar.Name, UNICAD_ATTRIBUTE_TYPE.STRING_TYPE, vChar.ActiveValue))
                        result = false;
                }
                // When no item was flagged and nothing was stored before, the local language
                // becomes the default. An empty list writes nothing, but attributes are still
                // closed with true.
                if (DefaultLanguage == Language.Default)
                    DefaultLanguage = LocalLRS.Lang;
            }
            xParent.CloseDynamicAttributes(true);
            return result;
        }

        /// <summary>
        /// Returns null when the attribute is missing. The value is kept as its ToString text, and
        /// IsDefaultlanguage compares lang with the stored default.
        /// </summary>
        public VirtualCharacteristic GetCharacteristic(string sName, Language lang)
        {
            if (lang == Language.Default)
                lang = LocalLRS.Lang;
            string sAttSetName = locGetAttSetNameForVirtualChars(lang);
            if (!String.IsNullOrEmpty(sAttSetName))
            {
                VirtualCharacteristic vChar = new VirtualCharacteristic();
                UNICAD_ATTRIBUTE_TYPE tType = UNICAD_ATTRIBUTE_TYPE.uadUndefined;
                object oVal = null;
                if (xParent.GetDynamicAttribute(sAttSetName, sName, ref tType, ref oVal))
                {
                    vChar.Name = sName;
                    vChar.Values.Add(oVal.ToString());
                    vChar.Language = lang;
                    vChar.IsDefaultlanguage = (lang == DefaultLanguage);
                    return vChar;
                }
            }
            return null;
        }

        /// <summary>
        /// Concatenates each language's list in the order GetLanguages reports them. The nested
        /// calls open and close attributes themselves inside this outer pair.
        /// </summary>
        public List<VirtualCharacteristic> GetAllCharacteristics()
        {
            xParent.OpenDynamicAttributes();
            List<VirtualCharacteristic> vChars = new List<VirtualCharacteristic>();
            foreach (Language lang in GetLanguages())
                vChars.AddRange(GetCharacteristics(lang));
            xParent.CloseDynamicAttributes(false);
            return vChars;
        }

        /// <summary>
        /// Returns an empty list when the language's set holds no attributes.
        /// </summary>
        public List<VirtualCharacteristic> GetCharacteristics(Language lang)
        {
            xParent.OpenDynamicAttributes();
            if (lang == Language.Default)
                lang = LocalLRS.Lang;
            string sAttSetName = locGetAttSetNameForVirtualChars(lang);
            List<VirtualCharacteristic> vChars = new List<VirtualCharacteristic>();
            if (!String.IsNullOrEmpty(sAttSetName))
            {
                VirtualCharacteristic vChar = null;
                CADDynamicAttributes dAtts = xParent.GetDynamicAttributes(sAttSetName);
                Language lngVirt = locGetLngFromVirtualAttSetName(sAttSetName);
                // The default is read once here, because each DefaultLanguage read queries the
                // document.
                Language lngDef = DefaultLanguage;
                // The cast to object makes this a reference comparison with null, bypassing any ==
                // operator the attributes type may define.
                if ((object)dAtts != null)
                {
                    foreach (KeyValuePair<string, CADDynamicAttribute> kvAtt in (Dictionary<string, CADDynamicAttribute>)dAtts)
                    {
                        vChar = new VirtualCharacteristic();
                        vChar.Name = kvAtt.Value.Name;
                        vChar.Values.Add(kvAtt.Value.Value.ToString());
                        vChar.Language = lang;
                        vChar.IsDefaultlanguage = (lang == lngDef);
                        vChars.Add(vChar);
                    }
                }
            }
            xParent.CloseDynamicAttributes(false);
            return vChars;
        }

        /// <summary>
        /// Covers every language's values set as well as the settings set that holds
        /// DefaultLanguage, and closes with true.
        /// </summary>
        public void DeleteAllCharacteristics()
        {
            xParent.OpenDynamicAttributes();
            List<string> sAttSetNames = xParent.GetDynamicAttributeSetsNames("SMAPVirtualCharValues*");
            if (sAttSetNames != null)
            {
                foreach (string sName in sAttSetNames)
                {
                    xParent.DeleteDynamicAttribute(sName, "");
                }
            }
            xParent.DeleteDynamicAttribute("SMAPVirtualCharSettings", "");
            xParent.CloseDynamicAttributes(true);
        }
        
        public CADVirtualCharacteristics(CADDocumentBase Parent)
        {
            xParent = Parent;
        }

        /// <summary>
        /// Strips the prefix, upper-cases the rest and converts it with LangFromSymbol. Any
        /// exception from the conversion yields Language.Default.
        /// </summary>
        protected Language locGetLngFromVirtualAttSetName(string sAttSetName)
        {
            try
            {
                return LocalLRS.LangFromSymbol(sAttSetName.Replace("SMAPVirtualCharValues_", "").ToUpper());
            }
            catch (Exception) { }
            return Language.Default;
        }
        /// <summary>
        /// Searches for sets whose names start with the prefix and the language symbol. Exactly one
        /// match returns that set's stored name. No match or several matches return the built name,
        /// and a write then creates or uses that name.
        /// </summary>
        protected string locGetAttSetNameForVirtualChars(Language lang)
        {
            List<string> sAttSets = xParent.GetDynamicAttributeSetsNames("SMAPVirtualCharValues_" + LocalLRS.LangToSymbol(lang) + "*");
            if (sAttSets.Count == 1)
                return sAttSets[0];
            return "SMAPVirtualCharValues_" + LocalLRS.LangToSymbol(lang);
        }
    }
}
