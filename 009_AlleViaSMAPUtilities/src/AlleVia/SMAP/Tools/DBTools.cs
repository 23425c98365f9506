using AlleVia.SMAP.Base.Controls;
using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace AlleVia.SMAP.Tools {
    /// <summary>
    /// Static lookups against the standard-parts database. Public methods catch every exception and
    /// report failure as an empty string, null, false or an empty list, so a missing part and a
    /// database error look the same to callers.
    /// </summary>
    public class DBTools {
        protected static bool xDbOk;
        protected static Document.CatDict xoCatDict;

        #region "Protected Methods"

        /// <summary>
        /// Is the DB avaiable to use?
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        protected static bool locConnectToDB() {
            // A successful connection is remembered in xDbOk for the life of the process. A
            // failure is not remembered, so each later call retries and shows the message again.
            if (xDbOk)
                return true;

            try {
                Document.DBCache.UseDB = true;
                xDbOk = true;
                return true;
            }
            catch (Exception ex) {
                IMsgBox oMsg = MsgBox.Create();
                oMsg.Show(ex.Message, MessageBoxIcon.Exclamation, Base.Branding.AppName);
                return false;
            }
        }
        /// <summary>
        /// Function to get the guid by char_name
        /// </summary>
        /// <param name="sCharName">char_name to get the correspond guid</param>
        /// <returns>returns a string with the guid otherwise empty</returns>
        /// <remarks></remarks>
        public static string GetCharGuidByName(string sCharName) {
            try {
                // A failed connection is turned into an exception so that the catch below returns
                // the method's empty result.
                if (!(locConnectToDB()))
                    throw new Exception();

                foreach (DictionaryEntry oProp in Document.DBCache.Properties) {
                    // Names are compared case-insensitively through ToLower, and the GUID of the
                    // first matching property is returned. A null sCharName throws and ends as an
                    // empty string, the same result as no match.
                    if (((Document.PropDef)(oProp.Value)).Name.ToLower().Equals(sCharName.ToLower()))
                        return ((Document.PropDef)(oProp.Value)).GUIDProp;
                }

                return "";
            }
            catch (Exception) {
                return "";
            }
        }
        /// <summary>
        /// Get category guid by the part guid and version
        /// </summary>
        /// <param name="PartGuid">Part guid to look use to get the Category</param>
        /// <param name="Version">Part version to look use to get the Category</param>
        /// <returns>returns the category guid in a string, otherwise returns a empty string</returns>
        /// <remarks></remarks>
        public static string GetCategoryGuidByPartGuidVer(string PartGuid, string Version) {
            try {
                Document.StdDocument oDoc = null;
                Document.Category oCat = new Document.Category();

                oDoc = locGetStdDocByGUIDVer(PartGuid, Version);

                // locGetStdDocByGUIDVer returns null when nothing is found, so reading ID throws
                // and the catch yields an empty string. This method does not call locConnectToDB;
                // the document lookup sets UseDB itself.
                if (oDoc.ID > 0) {
                    oCat.DB_Load_Cat(oDoc.ID_Cat);
                    return oCat.GUIDVer.GUID;
                }
                else {
                    return "";
                }
            }
            catch {
                return "";
            }
        }
        /// <summary>
        /// Load standard document info using part guid and version
        /// </summary>
        /// <param name="Guid">Guid to find the standard document in the database</param>
        /// <param name="Version">Version to find the standard document in the database</param>
        /// <param name="sPartName">OUTPUT part name</param>
        /// <param name="sPartFullFileName">OUTPUT part full filename</param>
        /// <param name="sCatPath">OUTPUT Category Path</param>
        /// <returns></returns>
        /// <remarks></remarks>
        [Obsolete("Function is based on SMAP6.0")]
        public static bool GetSTDDocPropsByGuidVer(string Guid, string Version, ref string sPartName, ref string sPartFullFileName, ref string sCatPath) {
            try {
                if (!(locConnectToDB()))
                    throw new Exception();

                return locGetSTDDocPropsByGuidVer(Guid, Version, ref sPartName, ref sPartFullFileName, ref sCatPath);
            }
            catch (Exception) {
                return false;
            }
        }
        /// <summary>
        /// Load standard document info using part guid and version
        /// </summary>
        /// <param name="Guid">Guid to find the standard document in the database</param>
        /// <param name="Version">Version to find the standard document in the database</param>
        /// <param name="sPartName">OUTPUT part name</param>
        /// <param name="sPartFullFileName">OUTPUT part full filename</param>
        /// <param name="sCatPath">OUTPUT Category Path</param>
        /// <returns></returns>
        /// <remarks></remarks>
        [Obsolete("Function is based on SMAP6.0")]
        public static bool GetSTDDocPropsByGuidVer(Guid Guid, Version Version, ref string sPartName, ref string sPartFullFileName, ref string sCatPath) {
            try {
                if (!(locConnectToDB()))
                    throw new Exception();

                return locGetSTDDocPropsByGuidVer(Guid, Version, ref sPartName, ref sPartFullFileName, ref sCatPath);
            }
            catch (Exception) {
                return false;
            }
        }
        /// <summary>
        /// Function gets specification by guid and version
        /// </summary>
        /// <param name="Guid">guid to look for the specification</param>
        /// <param name="Version">version to look for the specification</param>
        /// <param name="sPartName">OUTPUT part name</param>
        /// <param name="sPartFullFileName">OUTPUT part fullname</param>
        /// <param name="sCatPath">OUTPUT category path</param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static string GetSTDCatSpecByGuidVer(string Guid, string Version, ref string sPartName, ref string sPartFullFileName, ref string sCatPath) {
            try {
                if (!(locConnectToDB()))
                    throw new Exception();

                return locGetSTDCatSpecByGuidVer(Guid, Version, ref sPartName, ref sPartFullFileName, ref sCatPath);
            }
            catch (Exception) {
                return "";
            }
        }
        /// <summary>
        /// Function gets specification by guid and version
        /// </summary>
        /// <param name="Guid">guid to look for the specification</param>
        /// <param name="Version">version to look for the specification</param>
        /// <param name="sPartName">OUTPUT part name</param>
        /// <param name="sPartFullFileName">OUTPUT part fullname</param>
        /// <param name="sCatPath">OUTPUT category path</param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static string GetSTDCatSpecByGuidVer(Guid Guid, Version Version, ref string sPartName, ref string sPartFullFileName, ref string sCatPath) {
            try {
                if (!(locConnectToDB()))
                    throw new Exception();

                return locGetSTDCatSpecByGuidVer(Guid, Version, ref sPartName, ref sPartFullFileName, ref sCatPath);
            }
            catch (Exception) {
                return "";
            }
        }
        /// <summary>
        /// Returns a standard STD document based on the GUID and Version
        /// </summary>
        /// <param name="Guid">GUID of the Standard Document</param>
        /// <param name="Version">Version of the Standard Document</param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static Document.StdDocument GetStdDocByGuidVer(string Guid, string Version) {
            try {
                if (!(locConnectToDB()))
                    throw new Exception();

                return locGetStdDocByGUIDVer(Guid, Version);
            }
            catch (Exception) {
                return null;
            }
        }
        /// <summary>
        /// Returns a standard STD document based on the GUID and Version
        /// </summary>
        /// <param name="Guid">GUID of the Standard Document</param>
        /// <param name="Version">Version of the Standard Document</param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static Document.StdDocument GetStdDocByGuidVer(Guid Guid, string Version) {
            try {
                if (!(locConnectToDB()))
                    throw new Exception();

                return locGetStdDocByGUIDVer(Guid, Version);
            }
            catch (Exception) {
                return null;
            }
        }
        /// <summary>
        /// Returns a standard STD document based on the GUID and Version
        /// </summary>
        /// <param name="Guid">GUID of the Standard Document</param>
        /// <param name="Version">Version of the Standard Document</param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static Document.StdDocument GetStdDocByGuidVer(Guid Guid, Version Version) {
            try {
                if (!(locConnectToDB()))
                    throw new Exception();

                return locGetStdDocByGUIDVer(Guid, Version);
            }
            catch (Exception) {
                return null;
            }
        }
        /// <summary>
        /// Return std doc full filename based on guid and version
        /// </summary>
        /// <param name="Guid">GUID of the Standard Document</param>
        /// <param name="Version">Version of the Standard Document</param>
        /// <returns>returns a string with the fullfilename if exists the document otherwise returns emtpy</returns>
        /// <remarks></remarks>
        public static string GetSTDDocFullFileNameByGuidVer(string Guid, string Version) {
            try {
                if (!(locConnectToDB()))
                    throw new Exception();

                return locGetSTDDocFullFileNameByGuidVer(Guid, Version);
            }
            catch (Exception) {
                return "";
            }
        }
        /// <summary>
        /// Return std doc full filename based on guid and version
        /// </summary>
        /// <param name="Guid">GUID of the Standard Document</param>
        /// <param name="Version">Version of the Standard Document</param>
        /// <returns>returns a string with the fullfilename if exists the document otherwise returns emtpy</returns>
        /// <remarks></remarks>
        public static string GetSTDDocFullFileNameByGuidVer(Guid Guid, string Version) {
            try {
                if (!(locConnectToDB()))
                    throw new Exception();

                return locGetSTDDocFullFileNameByGuidVer(Guid, Version);
            }
            catch (Exception) {
                return "";
            }
        }
        /// <summary>
        /// Get category guid by the category id
        /// </summary>
        /// <param name="ID">category id to use to look and get the guid of the category</param>
        /// <returns>returns the guid of a string, otherwise a empty string</returns>
        /// <remarks></remarks>
        public static string GetCatGuidByID(int ID) {
            try {
                if (!(locConnectToDB()))
                    throw new Exception();

                Document.Category oCat;

                oCat = new Document.Category();
                // Any exception, including a failed connection, yields an empty string.
                oCat.DB_Load_Cat(ID);

                return oCat.GUIDVer.GUID;
            }
            catch (Exception) {
                return "";
            }
        }
        /// <summary>
        /// Get category guid by branch
        /// </summary>
        /// <param name="sBranch">Branch</param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static string GetCatGuidByBranch(string sBranch) {
            Document.Category oCat = null;

            try {
                // The category dictionary is loaded once into a static field, and this class never
                // reloads it. Categories added to the database afterwards are not seen by the
                // branch and GUID lookups that use it.
                if (((xoCatDict == null))) {
                    Document.CatDict oDict = new Document.CatDict();
                    oDict.DB_Load();
                    xoCatDict = oDict;
                }

                foreach (Document.Category oItem in xoCatDict) {
                    oCat = oItem;

                    if (string.Compare(oCat.Branch, sBranch, true) == 0)
                        break;

                    // oCat is reset on every miss, so after the loop it is non-null only when
                    // break was hit. The first case-insensitive match wins.
                    oCat = null;
                }

                if (((oCat != null)))
                    return oCat.GUIDVer.GUID;
                else
                    return "";
            }
            catch {
                return "";
            }
        }
        /// <summary>
        /// Get category branch by the category Guid
        /// </summary>
        /// <param name="sGUID"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static string GetCatBranchByGUID(string sGUID) {
            Document.Category oCat = null;

            try {
                if (((xoCatDict == null))) {
                    Document.CatDict oDict = new Document.CatDict();
                    oDict.DB_Load();
                    xoCatDict = oDict;
                }

                foreach (Document.Category oItem in xoCatDict) {
                    oCat = oItem;

                    if (string.Compare(oCat.GUIDVer.GUID, sGUID, true) == 0)
                        break;

                    oCat = null;
                }

                if (((oCat != null)))
                    return oCat.Branch;
                else
                    return "";
            }
            catch {
                return "";
            }
        }
        /// <summary>
        /// Get category guid by branch name and version
        /// </summary>
        /// <param name="sBranch">Branch to look for the category guid</param>
        /// <param name="sVersion">Version to look for the category guid</param>
        /// <returns>returns espected category guid otherwise empty string</returns>
        /// <remarks></remarks>
        public static string GetCatGuidByBranchVersion(string sBranch, string sVersion) {
            Document.Category oCat = null;

            try {
                if (((xoCatDict == null))) {
                    Document.CatDict oDict = new Document.CatDict();
                    oDict.DB_Load();
                    xoCatDict = oDict;
                }

                foreach (Document.Category oItem in xoCatDict) {
                    oCat = oItem;

                    // SmapVersion is built from sVersion on every pass. A version it cannot parse
                    // throws, and the method returns an empty string.
                    if ((string.Compare(oCat.Branch, sBranch, true) == 0) && (new Common.SmapVersion(sVersion).Equals(oCat.GUIDVer.Version)))
                        break;

                    oCat = null;
                }

                if (((oCat != null)))
                    return oCat.GUIDVer.GUID;
                else
                    return "";
            }
            catch {
                return "";
            }
        }
        /// <summary>
        /// Get Filtered Standard Document
        /// </summary>
        /// <param name="strCATBranch"></param>
        /// <param name="strPartVersion"></param>
        /// <param name="aRefPropGUID"></param>
        /// <param name="aCmpMethod"></param>
        /// <param name="aObjVal"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static ArrayList GetFilteredSTDdocument(string strCATBranch, string strPartVersion, Array aRefPropGUID, Array aCmpMethod, Array aObjVal) {
            ArrayList arrObjT = null;
            try {
                Common.SmapVersion ver = null;
                int catID = -1;
                if (!(locConnectToDB()))
                    throw new Exception();

                //' Check if is for a specific version
                //' OR if it's for latest version
                try {
                    // A non-empty version selects that exact version. An empty one takes the first
                    // ID returned for the branch. On an empty array that lookup throws and the
                    // fallback below is used.
                    if (Strings.Len(strPartVersion) > 0) {
                        ver = new Common.SmapVersion(strPartVersion);
                        catID = Base.DB.DBCat.GetCatID_bybranchver(strCATBranch, ver.ToInteger());
                    }
                    else
                    {
                        ver = new Common.SmapVersion();
                        catID = Base.DB.DBCat.GetCatIDs_bybranchver(strCATBranch)[0];
                    }
                }
                catch (Exception)
                {
                    // This runs when the version cannot be parsed, when no category matches it, or
                    // when the branch lookup returns an empty array. It falls back to the first
                    // entry of GetCatVersions for the branch. If that is empty too, catID stays -1
                    // and an empty list is returned.
                    int[] vers = Base.DB.DBCat.GetCatVersions(strCATBranch);

                    if (vers.Length > 0)
                    {
                        catID = Base.DB.DBCat.GetCatID_bybranchver(strCATBranch, vers[0]);
                    }
                }

                try {
                if (catID > 0) {
                    Document.Category oCat = new Document.Category();
                        oCat.DB_Load(catID);

                        Base.DocDNFTerm docTerm = new Base.DocDNFTerm();
                        docTerm.AddDocClause(Base.DOCATTRIB.ID_CAT, Base.Comparation.C_EQUAL, catID);

                        Base.DNFFilter vfilter = new Base.DNFFilter();
                        // All clauses go into one term, which is added to the value filter once.
                        // The document filter added below limits results to catID.
                        Base.DNFFilterTerm cTerm = new Base.DNFFilterTerm(new Base.CatListGUID());
                        Base.FilterClauseGUID cFilter = null;

                        Document.MultiDocArray oDocArray = null;

                    // The three arrays are read by the same index, so aCmpMethod and aObjVal must
                    // hold at least as many items as aRefPropGUID. A shorter one throws, and the
                    // caller gets an empty list. Each aCmpMethod item is cast straight to
                    // Base.Comparation.
                    for (int i = 0; i <= aRefPropGUID.Length - 1; i++) {
                            cFilter = new Base.FilterClauseGUID(Convert.ToString(aRefPropGUID.GetValue(i)), (Base.Comparation)(aCmpMethod.GetValue(i)), Convert.ToString(aObjVal.GetValue(i)));
                        // oDocArray is only created inside this loop. An empty aRefPropGUID leaves
                        // it null, so the filter access below throws and the method returns an
                        // empty list rather than every document of the category.
                        oDocArray = new Document.MultiDocArray(true);
                            cTerm.Add(cFilter);
                        }


                        vfilter.Add(cTerm);

                        oDocArray.Filter.ValFilter = vfilter;
                    oDocArray.Filter.DocFilter.Add(docTerm);
                        oDocArray.onFilterChanged();

                        IDictionaryEnumerator idicEnumT = oDocArray.DocbyID.GetEnumerator();
                        arrObjT = new ArrayList();

                        while (idicEnumT.MoveNext()) {
                        arrObjT.Add(idicEnumT.Value);
                        }
                    }
                    else
                    {
                        return new ArrayList();
                    }
                }
                catch (Exception)
                {
                    return new ArrayList();
                }
            }
            //' Does not exit docs
            catch (Exception)
            {
                return new ArrayList();
            }

            // Every path that reaches here has assigned arrObjT, so failures give an empty list
            // rather than null.
            return arrObjT;
        }
        /// <summary>
        /// Get Filtered Standard Document
        /// </summary>
        /// <param name="strCatGUID"></param>
        /// <param name="strPartVersion"></param>
        /// <param name="aRefPropGUID"></param>
        /// <param name="aCmpMethod"></param>
        /// <param name="aObjVal"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static ArrayList GetFilteredSTDdocument_byCatGUID(string strCatGUID, string strPartVersion, Array aRefPropGUID, Array aCmpMethod, Array aObjVal) {
            ArrayList arrObjT = null;
            try {
                Common.SmapVersion ver = null;
                int catID = -1;
                if (!(locConnectToDB()))
                    throw new Exception();

                //' Check if is for a specific version
                //' OR if it's for latest version
                try {
                    // Any failure here leaves catID at -1, including an unparseable version or an
                    // empty ID array, and the method then returns an empty list. Unlike
                    // GetFilteredSTDdocument, this method has no fallback to another version.
                    if (Strings.Len(strPartVersion) > 0) {
                        ver = new Common.SmapVersion(strPartVersion);
                        catID = Base.DB.DBCat.GetCatID_byGUIDver(strCatGUID, ver.ToInteger());
                    }
                    else
                    {
                        ver = new Common.SmapVersion();
                        catID = Base.DB.DBCat.GetIDsByGUID(strCatGUID)[0];
                    }
                }
                catch (Exception)
                {
                }

                try {
                    if (catID > 0) {
                        Document.Category oCat = new Document.Category();
                        oCat.DB_Load(catID);

                        Base.DocDNFTerm docTerm = new Base.DocDNFTerm();
                        docTerm.AddDocClause(Base.DOCATTRIB.ID_CAT, Base.Comparation.C_EQUAL, catID);

                        Base.DNFFilter vfilter = new Base.DNFFilter();
                        Base.DNFFilterTerm cTerm = new Base.DNFFilterTerm(new Base.CatListGUID());
                        Base.FilterClauseGUID cFilter = null;

                        Document.MultiDocArray oDocArray = null;

                        // The three arrays are read by the same index. An empty aRefPropGUID
                        // leaves oDocArray null, and a shorter aCmpMethod or aObjVal throws;
                        // either way the method returns an empty list.
                        for (int i = 0; i <= aRefPropGUID.Length - 1; i++) {
                            cFilter = new Base.FilterClauseGUID(Convert.ToString(aRefPropGUID.GetValue(i)), (Base.Comparation)(aCmpMethod.GetValue(i)), Convert.ToString(aObjVal.GetValue(i)));
                            oDocArray = new Document.MultiDocArray(true);
                            cTerm.Add(cFilter);
                        }


                        vfilter.Add(cTerm);

                        oDocArray.Filter.ValFilter = vfilter;
                        oDocArray.Filter.DocFilter.Add(docTerm);
                        oDocArray.onFilterChanged();

                        IDictionaryEnumerator idicEnumT = oDocArray.DocbyID.GetEnumerator();
                        arrObjT = new ArrayList();

                        while (idicEnumT.MoveNext()) {
                            arrObjT.Add(idicEnumT.Value);
                        }
                    }
                    else
                    {
                        return new ArrayList();
                    }
                }
                catch (Exception)
                {
                    return new ArrayList();
                }
            }
            //' Does not exit docs
            catch (Exception)
            {
                return new ArrayList();
            }

            return arrObjT;
        }
        /// <summary>
        /// Get one filtered standard Document by Category GUID and Part Name
        /// </summary>
        /// <param name="strCatGUID"></param>
        /// <param name="strPartVersion"></param>
        /// <param name="sPartName"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static Document.StdDocument GetFilteredSTDdocument_byCatGUIDPartName(string strCatGUID, string strPartVersion, string sPartName) {
            try {
                Common.SmapVersion ver = null;
                int catID = -1;
                if (!(locConnectToDB()))
                    throw new Exception();

                //' Check if is for a specific version
                //' OR if it's for latest version
                try {
                    // Any failure here leaves catID at -1, so the method returns null.
                    if (Strings.Len(strPartVersion) > 0) {
                        ver = new Common.SmapVersion(strPartVersion);
                        catID = Base.DB.DBCat.GetCatID_byGUIDver(strCatGUID, ver.ToInteger());
                    }
                    else
                    {
                        ver = new Common.SmapVersion();
                        catID = Base.DB.DBCat.GetIDsByGUID(strCatGUID)[0];
                    }
                }
                catch (Exception)
                {
                }

                //' We Got some documents
                try {
                    if (catID > 0) {
                        Document.Category oCat = new Document.Category();
                        oCat.DB_Load(catID);

                        // The first document whose PartName matches case-insensitively is
                        // returned. If nothing matches, control falls through to the null at the
                        // end.
                        foreach (DictionaryEntry oDoc in oCat.DocbyID) {
                            if (string.Compare(((Document.StdDocument)(oDoc.Value)).PartName, sPartName, true) == 0) {
                                return (Document.StdDocument)oDoc.Value;
                            }
                        }
                    }
                    else
                        return null;
                }
                catch (Exception)
                {
                    return null;
                }
            }
            catch (Exception)
            {
            }

            return null;
        }
        /// <summary>
        /// Function gets a sortedlist (collection) of StdDocuments using for a Category
        /// </summary>
        /// <param name="strCatGUID">Category GUID</param>
        /// <param name="strPartVersion">Partversion</param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static SortedList<int, Document.StdDocument> GetFilteredSTDdocuments_byCat(string strCatGUID, string strPartVersion) {
            SortedList<int, Document.StdDocument> sortDocs = new SortedList<int, Document.StdDocument>();

            try {
                Common.SmapVersion ver = null;
                int catID = -1;
                if (!(locConnectToDB()))
                    throw new Exception();

                //' Check if is for a specific version
                //' OR if it's for latest version
                try {
                    if (Strings.Len(strPartVersion) > 0) {
                        ver = new Common.SmapVersion(strPartVersion);
                        catID = Base.DB.DBCat.GetCatID_byGUIDver(strCatGUID, ver.ToInteger());
                    }
                    else
                    {
                        ver = new Common.SmapVersion();
                        catID = Base.DB.DBCat.GetIDsByGUID(strCatGUID)[0];
                    }
                }
                catch (Exception)
                {
                }

                //' We Got some documents
                try {
                    if (catID > 0) {
                        Document.Category oCat = new Document.Category();
                        oCat.DB_Load(catID);

                        foreach (DictionaryEntry oDoc in oCat.DocbyID) {
                            // Keys are converted to int, and SortedList.Add throws on a duplicate
                            // key. The catch then returns the documents added so far, so a partial
                            // list is possible. Entries are ordered by ascending key.
                            sortDocs.Add(Convert.ToInt32(oDoc.Key), (Document.StdDocument)oDoc.Value);
                        }
                    }
                    // This is also returned when catID is not positive, giving an empty list. This
                    // method never returns null.
                    return sortDocs;
                }
                catch (Exception)
                {
                    return sortDocs;
                }
            }
            catch (Exception)
            {
                return sortDocs;
            }
        }
        /// <summary>
        /// Locl function - Returns a std doc filename
        /// </summary>
        /// <param name="Guid">Standard Document GUID</param>
        /// <param name="Version">Standard Document Version</param>
        /// <returns></returns>
        /// <remarks></remarks>
        protected static string locGetSTDCatSpecByGuidVer(object Guid, object Version, ref string sPartName, ref string sPartFullFileName, ref string sCatPath) {
            try {
                Document.Category oCat = new Document.Category();
            Document.StdDocument oSTD = null;

                oSTD = locGetStdDocByGUIDVer(Guid, Version);
                // A null document from the lookup throws here, and the catch returns an empty
                // string.
                if (oSTD.ID > 0) {
                    sPartName = oSTD.PartName;
                    sPartFullFileName = oSTD.FilePath;

                    oCat.DB_Load_Cat(oSTD.ID_Cat);
                    sCatPath = oCat.Branch;

                    return oCat.Specification;
                }
                else
                    return "";
            }
            catch {
                return "";
            }
        }
        /// <summary>
        /// Locl function - Returns a std doc filename
        /// </summary>
        /// <param name="Guid">Standard Document GUID</param>
        /// <param name="Version">Standard Document Version</param>
        /// <returns></returns>
        /// <remarks></remarks>
        protected static bool locGetSTDDocPropsByGuidVer(object Guid, object Version, ref string sPartName, ref string sPartFullFileName, ref string sCatPath) {
            try {
                Document.Category oCat = new Document.Category();

                Document.StdDocument oSTD = null;
                oSTD = locGetStdDocByGUIDVer(Guid, Version);
                // A null document from the lookup throws here, and the method ends up returning
                // false.
                if (oSTD.ID > 0) {
                    sPartName = oSTD.PartName;
                    sPartFullFileName = oSTD.FilePath;

                    oCat.DB_Load_Cat(oSTD.ID_Cat);
                    sCatPath = oCat.Branch;

                    return true;
                }
                else
                    return false;
            }
            catch { }

            // Reached only after an exception, giving false.
            return default;
        }
        /// <summary>
        /// Locl function - Returns a std doc fullfilename
        /// </summary>
        /// <param name="Guid">Standard Document GUID</param>
        /// <param name="Version">Standard Document Version</param>
        /// <returns></returns>
        /// <remarks></remarks>
        protected static string locGetSTDDocFullFileNameByGuidVer(object Guid, object Version)
        {
            Document.StdDocument oSTD = null;

            try
            {
                oSTD = locGetStdDocByGUIDVer(Guid, Version);

                if (((oSTD == null)))
                    return "";
                else
                    return oSTD.FilePath;
            }
            catch
            {
                return "";
            }
            finally
            {
                oSTD = null;
            }
        }
        /// <summary>
        /// Locl function - Returns a standard STD document based on the GUID and Version
        /// </summary>
        /// <param name="Guid">GUID of the Standard Document</param>
        /// <param name="Version">Version of the Standard Document</param>
        /// <remarks></remarks>
        protected static Document.StdDocument locGetStdDocByGUIDVer(object Guid, object Version) {
            int[] _arrVer = null;
            int lngID = 0;
            string strGuid = "";
            string strVers = "";

            // A null Guid returns null without touching the database.
            if (((Guid != null))) {
                // System.Guid values are formatted with "N", 32 hex digits without hyphens or
                // braces. String GUIDs are passed on unchanged. Any other type leaves strGuid
                // empty.
                if (Guid.GetType() == typeof(System.Guid))
                    strGuid = ((System.Guid)Guid).ToString("N");
                else if (Guid.GetType() == typeof(String))
                    strGuid = ((string)Guid);

                // Version is dereferenced outside the try below, so a null Version with a non-null
                // Guid throws to the caller; the public wrappers catch it. A type other than
                // Version, string or int leaves strVers empty, which takes the fallback path.
                if (Version.GetType() == typeof(System.Version))
                    strVers = ((System.Version)Version).ToString();
                else if (Version.GetType() == typeof(String))
                    strVers = ((string)Version).ToString();
                else if (Version.GetType() == typeof(Int32))
                    strVers = ((int)Version).ToString();

                try {
                    try {
                        // This lookup sets UseDB itself instead of going through locConnectToDB.
                        // On failure it shows a message and returns null, whether or not xDbOk was
                        // already set.
                        Document.DBCache.UseDB = true;
                    }
                    catch (Exception excpt) {
                        IMsgBox oMsg = MsgBox.Create();
                        oMsg.Show(excpt.Message, MessageBoxIcon.Exclamation, Base.Branding.AppName);
                        return null;
                    }

                    try {
                        Common.SmapVersion ver = null;

                        if (Strings.Len(strVers) > 0) {
                            ver = new Common.SmapVersion(strVers);
                            lngID = Base.DB.DBDoc.Get_DocID_By_GUIDVer(strGuid, ver);
                        }
                        else
                            throw new Exception();
                    }
                    catch (Exception) {
                        // This runs for an empty version string and for any lookup failure,
                        // including a version SmapVersion cannot parse. The first document ID
                        // stored for the GUID is then used. If there are no IDs, lngID stays 0 and
                        // the method returns null.
                        _arrVer = Base.DB.DBDoc.Get_DocIDs_By_GUID(strGuid);
                        if (_arrVer.Length > 0)
                            lngID = _arrVer[0];
                    }

                    if (lngID > 0) {
                        return new Document.StdDocument(lngID);

                    }
                }
                catch (Exception) { }
            }

            return default;
        }
        /// <summary>
        /// Locl function - Get category guid by branch name and version
        /// </summary>
        /// <param name="sBranch">Branch</param>
        /// <returns></returns>
        /// <remarks></remarks>
        protected static string GetCatGuidByBranchAndDBLang(string sBranch) {
            try {
                int[] _ids = null;
                _ids = Base.DB.DBCat.GetCatIDs_bybranchver(sBranch);

                // Only the first ID from the branch lookup is used, and it must be positive.
                if (_ids.Length > 0 && _ids[0] > 0) {
                    // Get Category
                    Document.Category oCat = new Document.Category();
                    oCat.DB_Load_Cat(_ids[0]);

                    return oCat.GUIDVer.GUID;
                }
                else
                    return "";
            }
            catch (Exception) {
                return "";
            }
        }
        /// <summary>
        /// Connect to Guid DB
        /// </summary>
        /// <param name="oDBGuid"></param>
        /// <param name="bKeepConnection"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static string ConnectToGuidDB(ref GUIDS.DataGuide oDBGuid, bool bKeepConnection = true) {
            // Passing false forces a fresh connection. The caller's object is disposed, and the
            // ref variable is cleared before a new one is made.
            if (!bKeepConnection) {
                if (oDBGuid != null)
                    oDBGuid.Dispose();
                oDBGuid = null;
            }

            // If construction fails, oDBGuid stays null, so the next call tries again. The return
            // value is a localized status text, not a success flag; oDBGuid tells whether a
            // connection exists.
            if (oDBGuid == null) {
                try {
                    oDBGuid = new GUIDS.DataGuide();
                    return Base.LocalLRS.GetStr("strUsingGDB") + " (" + oDBGuid.ToString() + ")";
                }
                catch (Exception exp) {
                    return Base.LocalLRS.GetStr("lp.ErrConnectingToGuidDB");
                }
            }
            else {
                return Base.LocalLRS.GetStr("strUsingGDB") + " (" + oDBGuid.ToString() + ")";
            }
        }

        #endregion

    }
}
