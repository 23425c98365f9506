/*
 * Adapts the managed-file handler to a backend reached through tce. GetFieldMap turns a
 * two-dimensional names array into a UID_FIELD-keyed map. GetManagedPropNames uses MFK names from
 * the item type's attributes when mfk is set, falls back to three localized defaults, and then
 * appends MANAGED_CUSTOM_PROPS.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using AlleVia.SMAP.Base;
using Microsoft.VisualBasic;

namespace AlleVia
{
    namespace Base
    {
        public partial class TeamCenterFileMan : ManagedFileMan
        {
            protected override Hashtable GetFieldMap(string strPath)
            {
                object names = null;
                tce.GetStorageNameForProperties(strPath, ref names);
                var ht = new Hashtable();
                // Each row index becomes the UID_FIELD key, and PROP_ID takes the row's columns in
                // reverse order (2, 1, 0). For example, row 0 is stored under (UID_FIELD)0.
                for (int i = 0; i <= ((dynamic)names).GetLength(0) - 1; i++)
                    ht.Add((UID_FIELD)i, new PROP_ID(Convert.ToString(((dynamic)names)[i, 2]), Convert.ToString(((dynamic)names)[i, 1]), Convert.ToString(((dynamic)names)[i, 0])));
                names = null;
                return ht;
            }

            public override void PutItemTypeAsCustomProp(string fn, string it, string ctp, string ctr, string ctd)
            {
                tce.PutItemTypeAsCustomProp(fn, it);
            }

            protected string[] MFKNames(string itemType)
            {
                // Strings.Len also returns 0 for null, so both null and empty fall back to the
                // configured item type.
                if (Strings.Len(itemType) == 0)
                    itemType = Settings.ManagedItemType;
                object names = null;
                tce.GetMFKAttributesForGivenItemType(itemType, ref names);
                return (string[])names;
            }

            public override string[] GetManagedPropNames(string strFile, string itemType)
            {
                var res = new List<string>();
                if (mfk)
                {
                    foreach (PROP_ID i in GetMFKMap(MFKNames(itemType), strFile).Values)
                        res.Add(i.PropName);
                }
                // The defaults are used when mfk is off or the MFK map yielded no names.
                if (res.Count == 0)
                {
                    res.Add(LocalLRS.GetStr("strProjectName", "Project Name"));
                    res.Add(LocalLRS.GetStr("strDocumentNumber", "Document Number"));
                    res.Add(LocalLRS.GetStr("strRevisionNumber", "Revision Number"));
                }
                res.AddRange(MANAGED_CUSTOM_PROPS);
                return res.ToArray();
            }

            private object GetPropSet(object fprops, string psetName)
            {
                // "SolidEdge" is served from the "ProjectInformation" set, and any other name is
                // looked up as given.
                if (psetName == "SolidEdge")
                    return ((dynamic)fprops)["ProjectInformation"];
                else
                    return ((dynamic)fprops)[psetName];
            }
        }
    }
}
