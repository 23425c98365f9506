/*
 * Maps a file's attribute names to file properties through tce and returns a Hashtable from each
 * name to a PROP_ID built from its result row.
 */
using System;
using System.Collections;
using SolidEdge.Framework.Interop;


namespace AlleVia.Base
{
    public partial class TeamCenterFileMan : ManagedFileMan
    {
        protected Hashtable GetMFKMap(string[] propNames, string strFile)
        {
            Hashtable map = new Hashtable();
            // A null name list skips the call and returns an empty map.
            if (propNames != null)
            {
                object fileProps = null;
                object[] aPropNames = new object[propNames.Length];
                for (int j = 0; j <= propNames.Length - 1; j++)
                {
                    aPropNames[j] = propNames[j];
                }

                Array propArray = aPropNames;
                this.tce.MapMFKAttributtesToFileProperties(strFile, ref propArray, ref fileProps);

                // Row i is keyed by propNames[i], so rows pair with names by position; its columns
                // 2, 1, 0 feed PROP_ID in that order, and a repeated name makes Add throw.
                for (int i = 0; i <= ((dynamic)fileProps).GetLength(0) - 1; i++)
                    map.Add(propNames[i], new PROP_ID(Convert.ToString(((dynamic)fileProps)[i, 2]), Convert.ToString(((dynamic)fileProps)[i, 1]), Convert.ToString(((dynamic)fileProps)[i, 0])));
            }

            return map;
        }
    }
}
