/*
 * Applies a material to a Solid Edge document and reads material property values, choosing by the
 * installed major version. Above 106, the "Materials" library calls are used, and a material is
 * applied only if its name matches a library entry regardless of case; otherwise, the older
 * MatTable calls are used.
 */
using SolidEdge.Framework.Interop;
using System;
using System.Collections;
using System.Runtime.InteropServices;


namespace AlleVia
{
    public class SolidEdgeSupport
    {

        private static string library = "Materials";
        private static int versionMajor = 0;
        private static int CADVersionMajor()
        {
            try
            {
                // Cached after the first successful parse of the leading version segment (for
                // example "107.2" gives 107); on any failure it stays 0, so the older path is
                // taken and the lookup is tried again next call.
                if (versionMajor == 0 && int.TryParse(new global::SolidEdge.InstallData.Interop.SEInstallDataClass().GetVersion().Split('.')[0], out int sVersion))
                   versionMajor = sVersion;
            }
            catch (Exception)
            { }
            return versionMajor;
        }

        private static Hashtable GetMaterialNames(MatTable seMatTable)
        {
            Hashtable mats = new System.Collections.Hashtable();
            try
            {
                seMatTable.GetMaterialListFromLibrary( library, out int _, out object MaterialsNames);
                if (MaterialsNames != null)
                {
                    // Upper-cased keys give case-insensitive lookup; two names differing only in
                    // case make Add throw, so null is returned and nothing is applied.
                    foreach (dynamic row in (object[])MaterialsNames)
                        mats.Add(row.ToUpperInvariant(), row);
                }
            }
            catch (Exception)
            { return null; }
            return mats;
        }

        public static void ApplyMaterial(MatTable matTab, object oDoc, string sMaterial)
        {
            if (CADVersionMajor() > 106)
            {
                Hashtable mats = GetMaterialNames(matTab);
                if (mats != null && mats.ContainsKey(sMaterial.ToUpperInvariant())) 
                    ((dynamic)matTab).ApplyMaterialToDoc(oDoc, sMaterial, library);
            }
            else
            {
                matTab.ApplyMaterial(oDoc, sMaterial);
            }
        }
        public static object GetMaterialPropValue(MatTable oMatTable, string sMaterial, MatTablePropIndex index)
        {
            object propValue = null;
            if (CADVersionMajor() > 106)
            {
                // Unlike ApplyMaterial, no name check is done before this library call.
                oMatTable.GetMaterialPropValueFromLibrary(sMaterial, library, index, ref propValue);
            }
            else
            {
                oMatTable.GetMatPropValue(sMaterial, index, ref propValue);
            }
            return propValue;
        }
    }
}
