/*
 * Assigns GUIDs to characteristics, categories, parts, documents and properties. MyGuidAuthority
 * keeps any non-empty GUID it is given and otherwise creates a fresh one. GuidDBAuthority first
 * asks a GuidDBClient for a stored GUID and, for categories, checks that the stored characteristic
 * set matches. It raises NewCatName, NewChar and PartMove events, whose handlers can cancel or
 * allow a step, and writes the result back to the database. Every Assign method ends by handing
 * the chosen GUID to CheckAndAssign and returns its boolean; the exception classes carry a GUID
 * type and detail text.
 */
using System;
using System.Data;
using Microsoft.VisualBasic;
using AlleVia.Common.Messaging;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.Common;
using static AlleVia.SMAP.Base.GeneralBase;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.SMAP.GUIDS
{
    /// <summary>
    /// Needs no database: each Assign method decides from the passed-in GUID alone, so repeated
    /// calls with an empty GUID yield different GUIDs.
    /// </summary>
    public class MyGuidAuthority : GuidAuthority
    {
        public override AlleVia.SMAP.Base.GUID_AUTHORITY Type
        {
            get
            {
                return AlleVia.SMAP.Base.GUID_AUTHORITY.TEST_AUTHORITY;
            }
        }

        // Keep the given characteristic guid or generate a new one
        public override bool AssignCharGUID(PropertyDataSet.LangDataTable lang, int iProp, PROP_CLASS nPropClass, UNIT_CLASS nUnitClass, ref string guidChar)
        {
            string guid = null;
            if (GeneralBase.IsEmptyGuid(guidChar))
                guid = GuidToString(Guid.NewGuid());
            else
                guid = guidChar;
            // The detail text is "#" plus the property index, e.g. iProp 3 gives "#3".
            return CheckAndAssign(ref guidChar, guid, GUID_TYPE.CHARACTERISTIC, "#" + iProp.ToString());
        }

        // Keep the given category guid or generate a new one
        public override bool AssignCatGUID(InfoDataSet.LangInfoDataTable lang, string[] guidChar, SmapVersion partVer, ref string guidCat)
        {
            string guid = null;
            if (GeneralBase.IsEmptyGuid(guidCat))
                guid = GuidToString(Guid.NewGuid());
            else
                guid = guidCat;
            return CheckAndAssign(ref guidCat, guid, GUID_TYPE.CATEGORY, "");
        }

        // Keep the given part guid or generate a new one
        public override bool AssignPartGUID(string guidCat, SmapVersion partVer, ref string guidPart)
        {
            string guid = null;
            if (GeneralBase.IsEmptyGuid(guidPart))
                guid = GuidToString(Guid.NewGuid());
            else
                guid = guidPart;
            return CheckAndAssign(ref guidPart, guid, GUID_TYPE.PART, "");
        }

        // Keep the given document guid or generate a new one
        public override bool AssignDocGUID(string strPath, ref string guidDoc)
        {
            string guid = null;
            if (GeneralBase.IsEmptyGuid(guidDoc))
                guid = GuidToString(Guid.NewGuid());
            else
                guid = guidDoc;
            return CheckAndAssign(ref guidDoc, guid, GUID_TYPE.PART, "");
        }

        /// <summary>
        /// Keeps no document store, so every path maps to the empty GUID constant.
        /// </summary>
        public override string GetDocGUID(string strPath)
        {
            return Guids.EMPTY_GUID;
        }

        // Keep the given property guid or generate a new one
        public override bool AssignPropGUID(string strName, PROP_CLASS nPropClass, ref string guidProp)
        {
            string guid = null;
            if (GeneralBase.IsEmptyGuid(guidProp))
                guid = GuidToString(Guid.NewGuid());
            else
                guid = guidProp;
            return CheckAndAssign(ref guidProp, guid, GUID_TYPE.PART, "");
        }
    }

    /// <summary>
    /// The message is the GUID type's text, ": " and the detail; Type keeps the GUID type for
    /// handlers and the severity is fixed at Warning.
    /// </summary>
    public class GuidMismatchException : MultiLangException
    {
        public GUID_TYPE Type;

        public GuidMismatchException(GUID_TYPE t, string det)
            : base(General.GUIDTypeToString(t) + ": " + det)
        {
            Type = t;
            Severity = MSG.Type.Warning;
        }
    } // class GuidMismatchException

    /// <summary>
    /// Same message layout as GuidMismatchException, but with Information severity and no stored
    /// GUID type.
    /// </summary>
    public class NewGuidException : MultiLangException
    {
        public NewGuidException(GUID_TYPE t, string det)
            : base(General.GUIDTypeToString(t) + ": " + det)
        {
            Severity = MSG.Type.Information;
        }
    } // class NewGuidException

    /// <summary>
    /// Thrown by AssignCatGUID when a category stored at this version has a different
    /// characteristic set; severity is left as MultiLangException sets it.
    /// </summary>
    public class ChangeCatNameGuidException : MultiLangException
    {
        public ChangeCatNameGuidException(GUID_TYPE t, string det)
            : base(General.GUIDTypeToString(t) + ": " + det)
        {
        }
    } // class ChangeCatNameGuidException

    /// <summary>
    /// Thrown by AssignCatGUID before any lookup when the same characteristic GUID appears twice in
    /// the list.
    /// </summary>
    public class DuplicateCatCharsGuidException : MultiLangException
    {
        public DuplicateCatCharsGuidException(GUID_TYPE t, string det)
            : base(General.GUIDTypeToString(t) + ": " + det)
        {
        }
    } // class DuplicateCatCharsGuidException

    /// <summary>
    /// The one-argument form gives only the type text; the two-argument form appends the GUID that
    /// was not found.
    /// </summary>
    public class GuidNotFoundException : MultiLangException
    {
        public GuidNotFoundException(GUID_TYPE t)
            : base(General.GUIDTypeToString(t))
        {
        }
        public GuidNotFoundException(GUID_TYPE t, string g)
            : base(General.GUIDTypeToString(t) + ": " + g)
        {
        }
    } // class GuidNotFoundException

    /// <summary>
    /// The message is just the detail, without a type prefix, at Error severity; AssignCatGUID
    /// throws it when a NewCatName handler cancels.
    /// </summary>
    public class NewCatNameException : MultiLangException
    {
        public NewCatNameException(string det)
            : base(det)
        {
            Severity = MSG.Type.Error;
        }
    } // class NewCatNameException

    /// <summary>
    /// Thrown when the language rows of one category or characteristic resolve to two different
    /// stored GUIDs; the detail shows both GUIDs and the conflicting row.
    /// </summary>
    public class GuidMergeException : MultiLangException
    {
        public GuidMergeException(GUID_TYPE t, string g)
            : base(General.GUIDTypeToString(t) + ": " + g)
        {
        }
    } // class GuidMergeException

    /// <summary>
    /// Resolves GUIDs through the database so that the same name, path or characteristic set keeps
    /// its GUID across calls, and stores new assignments.
    /// </summary>
    public class GuidDBAuthority : GuidAuthority
    {
        /// <summary>
        /// Used for every lookup and write; it is set only by the constructor.
        /// </summary>
        protected GuidDBClient gdbc;

        public override AlleVia.SMAP.Base.GUID_AUTHORITY Type
        {
            get
            {
                return AlleVia.SMAP.Base.GUID_AUTHORITY.GUID_DB_AUTHORITY;
            }
        }

        public GuidDBAuthority(GuidDBClient gdbc)
        {
            this.gdbc = gdbc;
        }

        /// <summary>
        /// Builds readable text for a characteristic: its names in the local language, or all names
        /// tagged with the local language symbol if it has none there, then its unit class. Any
        /// exception from the client is swallowed and the text built so far is returned, so a
        /// failure can leave an opening " (" without its ")".
        /// </summary>
        private string PrintChar(string c, bool brack = true)
        {
            string ret = "";
            try
            {
                if (brack)
                    ret += " (";
                int id = gdbc.GetCharID(c);
                string[] names = gdbc.GetCharNames(id, (int)LocalLRS.Lang);
                if (names.Length == 0)
                {
                    names = gdbc.GetCharNames(id);
                    ret += LocalLRS.GetStr("guidAssignedCharNames") + " [" + LocalLRS.LangToSymbol(LocalLRS.Lang) + "]: ";
                }
                else
                    ret += LocalLRS.GetStr("guidAssignedCharNames") + ": ";
                if (names.Length > 0)
                {
                    foreach (string n in names)
                        ret += n + ", ";
                    // The trailing ", " is trimmed, then "; " is appended; e.g. names Length and
                    // Len give "Length, Len; ".
                    ret = ret.TrimEnd(new char[] { ',', ' ' }) + "; ";
                }
                UNIT_CLASS nUnitClass = gdbc.GetCharUnitClass(id);
                ret += LocalLRS.GetStr("strUnitClass") + ": " + UnitMan.UnitClassToString(nUnitClass);
                if (brack)
                    ret += ")";
            }
            catch (Exception) { }
            return ret;
        }

        /// <summary>
        /// The header label is written once, before the first entry, and later entries are
        /// separated by "; "; an empty array gives "".
        /// </summary>
        private string PrintCharsInfo(string[] cc)
        {
            string ret = "";
            foreach (string c in cc)
            {
                if (ret.Length > 0)
                    ret += "; ";
                else
                    ret = LocalLRS.GetStr("guidDBChars") + ": ";
                ret += c;
                ret += PrintChar(c);
            }
            return ret;
        }

        /// <summary>
        /// Finds the category's GUID from its language paths, picks or creates one when none is
        /// stored, and checks the stored characteristic set for that GUID and version. A mismatch
        /// switches to a fallback GUID, or throws if the category already existed. It then stores
        /// every language path and returns via CheckAndAssign.
        /// </summary>
        public override bool AssignCatGUID(InfoDataSet.LangInfoDataTable lang, string[] guidChar, SmapVersion partVer, ref string guidCat)
        {
            InfoDataSet.LangInfoRow rLang = null;
            string guidCatNew = "#";
            string path = "";

            // assert unique characteristics (t_char) IDs
            for (int i = 0; i <= guidChar.Length - 1; i++)
            {
                // A value occurs twice when its first and last index differ; e.g. {a, b, a} gives
                // 0 and 2 at i = 0, so the detail starts with "#0".
                if (Array.IndexOf(guidChar, guidChar[i]) != Array.LastIndexOf(guidChar, guidChar[i]))
                    throw new DuplicateCatCharsGuidException(GUID_TYPE.CHARACTERISTIC, "#" + i.ToString() + ": " + guidChar[i] + " " + PrintChar(guidChar[i]));
            }

            // enumerate lang categories
            foreach (InfoDataSet.LangInfoRow l in lang)
            {
                // path takes the first row's path, then is overwritten by the local language's
                // row, so it names the category in messages and NewCatName.
                rLang = l;
                // catName of first active language (LocalLRS.Lang)
                if (Strings.Len(path) < 1 | rLang.iLangID == (int)LocalLRS.Lang)
                    path = rLang.strCatPath;
                // determine guidCat from DB
                string guidCatCur = "#";
                try
                {
                    guidCatCur = gdbc.GetCatGUID(FileServer.TrimSlash(rLang.strCatPath), rLang.iLangID);
                }
                catch { }
                // "#" means nothing found so far, and failed lookups keep it. The first real
                // result seeds guidCatNew; a later row with a different GUID (length over 1)
                // raises a merge conflict.
                if (guidCatNew == "#")
                    guidCatNew = guidCatCur;
                else if (Strings.Len(guidCatCur) > 1 && guidCatCur != guidCatNew)
                    throw new GuidMergeException(GUID_TYPE.CATEGORY, guidCatNew + " x " + guidCatCur + " [" + LocalLRS.LangToSymbol((Language)rLang.iLangID) + ": " + rLang.strCatPath + "]");
            }

            // guid keeps the GUID found in the database, or "#", for the
            // ChangeCatNameGuidException text.
            string guid = guidCatNew;
            string guidNew = null;
            int ID = -1;
            if (guidCatNew == "#") // category doesn't exist in GDB
            {
                // generate a new guidCat
                if (GeneralBase.IsEmptyGuid(guidCat))
                    guidNew = GuidToString(Guid.NewGuid());
                else
                {
                    // T_Cats.iver is not unique
                    if (gdbc.HasCatGUID(guidCat))
                    {
                        // The given GUID is already stored for some category, so a handler decides
                        // whether to reuse it; cancelling throws NewCatNameException.
                        CatNameEventArgs e = new CatNameEventArgs(path, guidCat);
                        NewCatName(e);
                        if (e.Cancel)
                            throw new NewCatNameException("'" + path + "' [" + guidCat + "]");
                    }
                    guidNew = guidCat;
                }
                // fallback guid used when the stored characteristics don't match
                guidCatNew = GuidToString(Guid.NewGuid());
            }
            else
            {
                // category in DB
                guidNew = guidCatNew;
                // Setting the fallback to null makes a characteristic mismatch below set guidNew
                // to null, which turns into ChangeCatNameGuidException instead of a new GUID.
                guidCatNew = null;
            }

            // NewGuids: compare characteristics
            string changeGuidReason = "";
            // A negative ID means no category is stored under this GUID at this version, so there
            // is nothing to compare and guidNew is kept.
            ID = gdbc.GetCatID(guidNew, partVer.ToInteger());
            if (ID >= 0)
            {
                string[] cc = null;
                cc = gdbc.GetCatChars(ID);
                if (cc.Length != guidChar.Length)
                {
                    // E.g. 3 requested against 2 stored gives a reason ending "; #3 x 2" and
                    // switches to the fallback GUID.
                    changeGuidReason = PrintCharsInfo(cc) + "; #" + guidChar.Length.ToString() + " x " + cc.Length.ToString();
                    guidNew = guidCatNew;
                    ID = -1;
                }
                if (ID >= 0)
                {
                    // With equal counts and unique requested IDs, finding each one in cc proves
                    // both sets are equal; found entries are blanked as they are matched.
                    for (int i = 0; i <= guidChar.Length - 1; i++)
                    {
                        // a characteristic missing in the stored category gives index -1 and ends up in the catch
                        try
                        {
                            cc[Array.IndexOf(cc, guidChar[i])] = "";
                        }
                        catch (Exception)
                        {
                            changeGuidReason = PrintCharsInfo(gdbc.GetCatChars(ID)) + ";  #" + i.ToString();
                            guidNew = guidCatNew;
                            break;
                        }
                    }
                }

                // guidNew is null only for a category that was found in the database and whose
                // characteristics differ at this version.
                if (null == guidNew)
                {
                    throw new ChangeCatNameGuidException(GUID_TYPE.CATEGORY, guid + " v" + ((SmapVersion)partVer).ToString() + ": " + changeGuidReason);
                }
                else
                {
                    // check again newly generated GUID
                    ID = gdbc.GetCatID(guidNew, partVer.ToInteger());
                    if (ID >= 0)
                    {
                        cc = gdbc.GetCatChars(ID);
                        if (ID >= 0 && cc.Length != guidChar.Length)
                        {
                            changeGuidReason = PrintCharsInfo(cc) + "; #" + guidChar.Length.ToString() + " x " + cc.Length.ToString();
                            guidNew = GuidToString(Guid.NewGuid());
                            ID = -1;
                        }
                        if (ID >= 0)
                        {
                            for (int i = 0; i <= guidChar.Length - 1; i++)
                            {
                                try
                                {
                                    cc[Array.IndexOf(cc, guidChar[i])] = "";
                                }
                                catch (Exception)
                                {
                                    changeGuidReason = PrintCharsInfo(gdbc.GetCatChars(ID)) + ";  #" + i.ToString();
                                    guidNew = GuidToString(Guid.NewGuid());
                                    ID = -1;
                                    break;
                                }
                            }
                        }
                    }
                }
            }

            // store catName & guid
            foreach (InfoDataSet.LangInfoRow l in lang)
            {
                // Every non-blank language path is stored with the characteristic list and the
                // final GUID at this version, including when the GUID is new.
                rLang = l;
                if (!string.IsNullOrEmpty(Strings.Trim(rLang.strCatPath)))
                {
                    gdbc.SetCategory(guidChar, FileServer.TrimSlash(rLang.strCatPath), (Language)rLang.iLangID, guidNew, partVer.ToInteger());
                }
            }

            // changeGuidReason is still empty when the stored set matched or no stored category
            // was found.
            return CheckAndAssign(ref guidCat, guidNew, GUID_TYPE.CATEGORY, changeGuidReason);
        }

        /// <summary>
        /// Finds a characteristic's GUID by name, property class, language and unit class. It first
        /// tries the row of language ID 2 for this property, then scans every language row. If
        /// nothing is found it asks NewChar and then keeps the given GUID or creates one. Names are
        /// stored for non-standard GUIDs, and the result goes through CheckAndAssign with a printed
        /// description.
        /// </summary>
        public override bool AssignCharGUID(PropertyDataSet.LangDataTable lang, int iProp, PROP_CLASS nPropClass, UNIT_CLASS nUnitClass, ref string guidChar)
        {
            // check for existing guid from DB
            string guidChar1 = "#";
            PropertyDataSet.LangRow rLang = null;
            string path = "";
            // standard characteristics are kept unless std matching is checked
            if (GuidDBClient.IsStdID(gdbc.GetCharID(guidChar)) && !bCheckStdCharMatch)
                return true;
            try
            // check for an existing prop of the reference language in db
            {
                // A failed FindByiPropiLangID counts the same as a missing row.
                rLang = lang.FindByiPropiLangID(iProp, 2);
            }
            catch (Exception)
            {
                rLang = null;
            }

            if (rLang != null)
            {
                // pathName of local language
                if (Strings.Len(path) < 1 | rLang.iLangID == (int)LocalLRS.Lang)
                    path = rLang.strName;
                try
                {
                    guidChar1 = gdbc.GetCharGUID(rLang.strName, (int)nPropClass, rLang.iLangID, (int)nUnitClass);
                }
                catch
                {
                }
                // A non-standard match found through this row clears the row, so the scan below
                // runs; a standard match keeps the row.
                if (Strings.Len(guidChar1) > 1 && !GuidDBClient.IsStdID(gdbc.GetCharID(guidChar1)))
                    rLang = null;
            }

            // Scans all language rows of this property when there is no reference row, when
            // standard matching is on, or when nothing was found and the given GUID is not
            // standard.
            if (rLang is null || bCheckStdCharMatch || (guidChar1 == "#" && !GuidDBClient.IsStdID(gdbc.GetCharID(guidChar))))
            {
                // The RowFilter stays set after the scan and limits the storing loop below to this
                // property.
                lang.DefaultView.RowFilter = "iProp=" + iProp.ToString();
                foreach (DataRowView rv in lang.DefaultView)
                {
                    rLang = (PropertyDataSet.LangRow)rv.Row;
                    // pathName of local language
                    if (Strings.Len(path) < 1 | rLang.iLangID == (int)LocalLRS.Lang)
                        path = rLang.strName;
                    string guidChar2 = "#";
                    try
                    {
                        guidChar2 = gdbc.GetCharGUID(rLang.strName, (int)nPropClass, rLang.iLangID, (int)nUnitClass);
                    }
                    catch { }
                    // Same merge rule as for categories: the first real result seeds guidChar1,
                    // and a different later one throws.
                    if (guidChar1 == "#")
                        guidChar1 = guidChar2;
                    else if (Strings.Len(guidChar2) > 1 && guidChar2 != guidChar1)
                        throw new GuidMergeException(GUID_TYPE.CHARACTERISTIC, guidChar1 + " x " + guidChar2 + " [" + LocalLRS.LangToSymbol((Language)rLang.iLangID) + ": " + rLang.strName + "]");
                }
            }

            // build guid if not found
            string guid = null;
            if (guidChar1 == "#")
            {
                // No stored match exists, so a NewChar handler may refuse; refusing throws
                // GuidNotFoundException.
                NewCharEventArgs e = new NewCharEventArgs(path);
                NewChar(e);
                if (e.Cancel)
                    throw new GuidNotFoundException(GUID_TYPE.CHARACTERISTIC);
                // A fresh GUID replaces an empty one, and also a standard one when standard
                // matching is on; otherwise the given GUID is kept.
                if (GeneralBase.IsEmptyGuid(guidChar) | (bCheckStdCharMatch && GuidDBClient.IsStdID(gdbc.GetCharID(guidChar))))
                    guid = GuidToString(Guid.NewGuid());
                else
                    guid = guidChar;
            }
            else
                guid = guidChar1;

            // store characteristic's names & guid except std ones
            if (!GuidDBClient.IsStdID(gdbc.GetCharID(guid)))
                foreach (DataRowView rv in lang.DefaultView)
                {
                    rLang = (PropertyDataSet.LangRow)rv.Row;
                    // check if name is valid
                    if (!string.IsNullOrEmpty(Strings.Trim(rLang.strName)))
                        gdbc.SetChar(rLang.strName, (Language)rLang.iLangID, guid, nUnitClass, nPropClass);
                }
            // The detail is the unbracketed description plus "#iProp".
            return CheckAndAssign(ref guidChar, guid, GUID_TYPE.CHARACTERISTIC, PrintChar(guid, false) + "; #" + iProp.ToString());
        }

        /// <summary>
        /// Keeps the given part GUID or creates one. Unless Type is DB_AUTHORITY, it checks that an
        /// already stored part belongs to the given category and version. A move to another
        /// category is raised through PartMove, and a refusal gives the part a new GUID.
        /// </summary>
        public override bool AssignPartGUID(string guidCat, SmapVersion partVer, ref string guidPart)
        {
            string guid = null;
            if (GeneralBase.IsEmptyGuid(guidPart))
                guid = GuidToString(Guid.NewGuid());
            else
                guid = guidPart;
            string printMsg = "";
            // SmapDBAuthority overrides Type to DB_AUTHORITY and so skips all database checks and
            // writes for parts.
            if (Type != GUID_AUTHORITY.DB_AUTHORITY)
            {
                // catID is the given category at this version; ID is the part's stored record, or
                // negative if the part is new.
                int catID = gdbc.GetCatID(guidCat, partVer.ToInteger());
                int ID = gdbc.GetPartID(guid);
                if (ID >= 0)
                {
                    // A stored part cannot be checked against a category missing at this version.
                    if (catID < 0)
                        throw new GuidNotFoundException(GUID_TYPE.CATEGORY, guidCat);
                    int catRef = gdbc.GetPartCat(ID);
                    // Setting ID to -1 skips the move check below.
                    if (catID == catRef) // same category -> ok
                        ID = -1;
                    else if (gdbc.GetCatGUID(catRef) == gdbc.GetCatGUID(catID)) // different versions -> update to current
                        ID = -1;
                    else
                    {
                        // different categories -> eventually new PN
                        PartMoveEventArgs e = new PartMoveEventArgs(guid, gdbc.GetCatGUID(catRef) + ":" + new SmapVersion(gdbc.GetCatVer(catRef)), guidCat + ":" + partVer);
                        // PartMove is raised only when the stored category version differs from
                        // partVer; otherwise e.Allow is read without the event being raised.
                        if (gdbc.GetCatVer(catRef) != partVer.ToInteger()) // silently update different versions
                            PartMove(e);
                        if (!e.Allow)
                        {
                            // printMsg carries the former category GUID into CheckAndAssign, and
                            // the new GUID's own stored record is looked up.
                            printMsg = gdbc.GetCatGUID(catRef); // FORMERLY STORED CATEGORY GUID
                            guid = GuidToString(Guid.NewGuid()); // NEW PARTNAME
                            ID = gdbc.GetPartID(guid);
                        }
                        else
                            ID = -1;
                    }
                    // This is reached with ID >= 0 only when the newly generated GUID is itself a
                    // stored part; a second refusal creates yet another GUID without another
                    // check.
                    if (ID >= 0 && catID != catRef && gdbc.GetCatGUID(catRef) != gdbc.GetCatGUID(catID))
                    {
                        PartMoveEventArgs e = new PartMoveEventArgs(guid, gdbc.GetCatGUID(catRef), guidCat + ":" + partVer);
                        PartMove(e);
                        if (!e.Allow)
                        {
                            printMsg = gdbc.GetCatGUID(catRef); // FORMERLY STORED CATEGORY GUID
                            guid = GuidToString(Guid.NewGuid());
                        }
                    }
                }
                if (bWritePartGUID && catID >= 0) // first time docs might be saved before cats are written to db...
                    gdbc.SetPart(catID, guid);
            }
            return CheckAndAssign(ref guidPart, guid, GUID_TYPE.PART, printMsg);
        }

        public override bool AssignDocGUID(string strPath, ref string guidDoc)
        {
            // "#" marks "not found", and a failed lookup leaves it.
            string guid = "#";
            try
            {
                guid = gdbc.GetDocGUID(strPath);
            }
            catch (Exception) { }

            // A stored GUID for the path wins; otherwise the given non-empty GUID is kept, or a
            // fresh one is created.
            if (guid == "#")
            {
                if (GeneralBase.IsEmptyGuid(guidDoc))
                    guid = GuidToString(Guid.NewGuid());
                else
                    guid = guidDoc;
            }

            // The path and GUID are written every time, even when the GUID was just read from the
            // database.
            gdbc.SetDoc(strPath, guid);
            return CheckAndAssign(ref guidDoc, guid, GUID_TYPE.DOCUMENT);
        }

        /// <summary>
        /// Returns "#", not the empty GUID, when the lookup throws.
        /// </summary>
        public override string GetDocGUID(string strPath)
        {
            string ret = "#";
            try
            {
                ret = gdbc.GetDocGUID(strPath);
            }
            catch (Exception) { }

            return ret;
        }

        /// <summary>
        /// Same pattern as AssignDocGUID, keyed by property name and class instead of a path.
        /// </summary>
        public override bool AssignPropGUID(string strName, PROP_CLASS nPropClass, ref string guidProp)
        {
            string guid = "#";
            try
            {
                guid = gdbc.GetPropGUID(strName, nPropClass);
            }
            catch (Exception) { }

            if (guid == "#")
            {
                if (GeneralBase.IsEmptyGuid(guidProp))
                    guid = GuidToString(Guid.NewGuid());
                else
                    guid = guidProp;
            }

            gdbc.SetProp(strName, nPropClass, guid);
            return CheckAndAssign(ref guidProp, guid, GUID_TYPE.DOCUMENT);
        }
    } // class GuidDBAuthority

    /// <summary>
    /// Differs from GuidDBAuthority only in Type; DB_AUTHORITY makes AssignPartGUID skip its
    /// database checks and writes, and the other methods behave as in the base class.
    /// </summary>
    public class SmapDBAuthority : GuidDBAuthority
    {
        public override AlleVia.SMAP.Base.GUID_AUTHORITY Type
        {
            get
            {
                return AlleVia.SMAP.Base.GUID_AUTHORITY.DB_AUTHORITY;
            }
        }

        public SmapDBAuthority(GuidDBClient gdbc) : base(gdbc)
        {
        }
    } // class SmapDBAuthority
} // namespace AlleVia.SMAP.GUIDS
