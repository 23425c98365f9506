/*
 * Lists files under a folder by wrapping FileServer.RecurseTree. One overload fills a
 * StringDictionary and the other a VB Collection, and both first turn a space-separated filter
 * string into a collection of patterns. Neither overload throws: each returns an empty string on
 * success or a localized error message naming the folder, so callers check the returned text.
 */
using AlleVia.SMAP.Base;
using Microsoft.VisualBasic;
using System;
using System.Collections.Specialized;

namespace AlleVia.SMAP.Utilities.Importing
{
    class FileLoader
    {
        /// <summary>
        /// Splits on single spaces, trims each entry and skips empty ones, so "*.a  *.b" yields two
        /// patterns. A null filter, or any entry equal to "*", returns null instead of a
        /// collection.
        /// </summary>
        private static Collection Return_Filter_Coll(string filter)
        {
            if (filter == null)
            {
                return null;
            }

            Collection newCol = new Collection();
            string[] filterarr;
            int i;

            filterarr = filter.Split(' ');

            for (i = 0; i <= filterarr.GetUpperBound(0); i++)
            {
                if (Strings.Trim(filterarr[i]) == "*")
                {
                    return null;
                }

                if (!string.IsNullOrEmpty(filterarr[i].Trim()))
                {
                    newCol.Add(filterarr[i].Trim());
                }
            }

            return newCol;
        }

        public static string RecurseTree(string strPath, bool bWithFullPath, bool bIncludeSubdir, ref StringDictionary sdResultFiles, string sDocFilter = null)
        {
            try
            {
                FileServer.RecurseTree(strPath, bWithFullPath, bIncludeSubdir, ref sdResultFiles, Return_Filter_Coll(sDocFilter));
                return "";
            }
            catch (Exception)
            {
                return String.Format(LocalLRS.GetStr("dbaCannotReadFolder"), strPath);
            }
        }

        public static string RecurseTree(string strPath, bool bWithFullPath, bool bIncludeSubdir, ref Collection clResultFiles, string sDocFilter = null)
        {
            try
            {
                FileServer.RecurseTree(strPath, bWithFullPath, bIncludeSubdir, ref clResultFiles, Return_Filter_Coll(sDocFilter));
                return "";
            }
            catch (Exception)
            {
                return String.Format(LocalLRS.GetStr("dbaCannotReadFolder"), strPath);
            }
        }
    }
}
