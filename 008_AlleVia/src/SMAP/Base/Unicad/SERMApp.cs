/*
 * Reads and repairs the links of CAD documents through the Revision Manager interop.
 * rmGetLinkedDocuments copies one kind of link (all, error or missing) into a list of FileItem
 * objects, and rmGetInterPart only tests whether any error links exist. rmPutMainLinks opens a
 * file with alerts turned off and repoints first its missing links, then its error links, using a
 * table that maps file names to new paths. Each method swallows its exceptions and returns null,
 * false or nothing, so callers cannot see why a call failed.
 */
using System;
using System.Collections.Generic;
using AlleVia.SMAP.Base;
using SolidEdge.RevisionManager.Interop;
using Microsoft.VisualBasic;

namespace AlleVia.SMAP.Base.Unicad
{
    public class SERMApp
    {
        /// <summary>
        /// Returns one FileItem per link of the chosen kind, in collection order. It returns null
        /// when any automation call throws, so callers must tell null (failure) apart from an empty
        /// list (no links).
        /// </summary>
        public static List<object> rmGetLinkedDocuments(Document oDocument, REVMAN_LinkType rmLinkTypeOption = REVMAN_LinkType.rmLinkAll)
        {
            LinkedDocuments linkedDocuments = null;
            try
            {
                // Each REVMAN_LinkType value is mapped to the matching LinkTypeConstants index. A
                // value outside the three cases leaves linkedDocuments null, and the method then
                // returns an empty list.
                switch (rmLinkTypeOption)
                {
                    case REVMAN_LinkType.rmLinkAll:
                        linkedDocuments = (LinkedDocuments)((IDocAuto)oDocument).LinkedDocuments[LinkTypeConstants.rmLinkTypeAll];
                        break;
                    case REVMAN_LinkType.rmLinkError:
                        linkedDocuments = (LinkedDocuments)((IDocAuto)oDocument).LinkedDocuments[LinkTypeConstants.rmLinkTypeError];
                        break;
                    case REVMAN_LinkType.rmLinkMissing:
                        linkedDocuments = (LinkedDocuments)((IDocAuto)oDocument).LinkedDocuments[LinkTypeConstants.rmLinkTypeMissing];
                        break;
                }
                List<object> list = new List<object>();
                if (linkedDocuments != null)
                {
                    // The link collection is read by index from 1 to Count inclusive.
                    for (int i = 1; i <= ((ILinkedDocsAuto)linkedDocuments).Count; ++i)
                    {
                        // rmDoc holds the link object itself next to its two path strings, and
                        // both strings are read from that same object.
                        var item = new FileItem
                        {
                            AbsolutePath = Convert.ToString(((IDocAuto)((ILinkedDocsAuto)linkedDocuments)[i]).AbsolutePath),
                            FullName = Convert.ToString(((IDocAuto)((ILinkedDocsAuto)linkedDocuments)[i]).FullName),
                            rmDoc = ((ILinkedDocsAuto)linkedDocuments)[i]
                        };
                        list.Add(item);
                    }
                }
                return list;
            }
            catch (Exception) { return null; }
        }

        /// <summary>
        /// Returns true only when the document has at least one error link. It returns false both
        /// when there are none and when the query throws, so a failed query reads the same as a
        /// clean document.
        /// </summary>
        public static bool rmGetInterPart(Document oDocument)
        {
            try
            {
                if (((ILinkedDocsAuto)((LinkedDocuments)((IDocAuto)oDocument).LinkedDocuments[LinkTypeConstants.rmLinkTypeError])).Count > 0)
                {
                    return true;
                }
                else return false;
            }
            catch (Exception) { return false; }
        }

        /// <summary>
        /// hsNameTable maps a file name, in the form FileServer.GetFileName returns it, to a new
        /// path, and the value's ToString is passed to SetPath. An exact key match is tried first,
        /// then a case-insensitive scan of all keys. A link with no match keeps its old path.
        /// </summary>
        public static void rmPutMainLinks(Application oApp, string sFileName, System.Collections.Hashtable hsNameTable)
        {
            try
            {
                LinkedDocuments oMainDocs = null;
                int i = 0;

                // The alert setting is saved and alerts are switched off so that Open and SetPath
                // run without prompts. The saved value is written back at the end.
                int currentAlert = Convert.ToInt32(((IRMgrApp)oApp).DisplayAlerts);
                ((IRMgrApp)oApp).DisplayAlerts = Convert.ToInt32(false);

                // Get main model links
                oMainDocs = (LinkedDocuments)((IDocAuto)((Document)((IRMgrApp)oApp).Open(sFileName))).LinkedDocuments[LinkTypeConstants.rmLinkTypeMissing];
                // First pass: each missing link of the opened file.
                for (i = 1; i <= ((ILinkedDocsAuto)oMainDocs).Count; ++i)
                {
                    string fn = FileServer.GetFileName(((IDocAuto)(((ILinkedDocsAuto)oMainDocs)[i])).AbsolutePath);
                    // This inner catch swallows a failure on one link so that the remaining links
                    // are still processed.
                    try
                    {
                        // A Hashtable returns null for an absent key, so this check is the
                        // exact-match test. For example, fn "bracket.par" against the key
                        // "Bracket.par" fails here, and the UCase comparison below then finds it.
                        if (hsNameTable[fn] != null)
                            ((IDocAuto)(((ILinkedDocsAuto)oMainDocs)[i])).SetPath(hsNameTable[fn].ToString());
                        else
                        {
                            foreach (System.Collections.DictionaryEntry ne in hsNameTable)
                            {
                                if (Strings.UCase(Convert.ToString(ne.Key)).Equals(Strings.UCase(fn)))
                                {
                                    ((IDocAuto)(((ILinkedDocsAuto)oMainDocs)[i])).SetPath(hsNameTable[ne.Key].ToString());
                                    break;
                                }
                            }
                        }
                    }
                    catch { }
                }

                oMainDocs = null;
                // Second pass: the file is opened again to get its error links, and the same
                // exact-then-case-insensitive lookup is repeated for them.
                oMainDocs = (LinkedDocuments)((IDocAuto)((Document)((IRMgrApp)oApp).Open(sFileName))).LinkedDocuments[LinkTypeConstants.rmLinkTypeError];
                for (i = 1; i <= ((ILinkedDocsAuto)oMainDocs).Count; ++i)
                {
                    string fn = FileServer.GetFileName(((IDocAuto)(((ILinkedDocsAuto)oMainDocs)[i])).AbsolutePath);
                    try
                    {
                        if (hsNameTable[fn] != null)
                            ((IDocAuto)(((ILinkedDocsAuto)oMainDocs)[i])).SetPath(hsNameTable[fn].ToString());
                        else
                        {
                            foreach (System.Collections.DictionaryEntry ne in hsNameTable)
                            {
                                if (Strings.UCase(Convert.ToString(ne.Key)).Equals(Strings.UCase(fn)))
                                {
                                    ((IDocAuto)(((ILinkedDocsAuto)oMainDocs)[i])).SetPath(hsNameTable[ne.Key].ToString());
                                    break;
                                }
                            }
                        }
                    }
                    catch { }
                }
                oMainDocs = null;

                ((IRMgrApp)oApp).DisplayAlerts = currentAlert;
            }
            catch (Exception) { }
        }

        /// <summary>
        /// One link as returned by rmGetLinkedDocuments.
        /// </summary>
        public class FileItem
        {
            public string AbsolutePath;
            public string FullName;
            public object rmDoc;
        }
    }

    /// <summary>Which links of a document rmGetLinkedDocuments lists.</summary>
    public enum REVMAN_LinkType { rmLinkAll, rmLinkError, rmLinkMissing }
}
