/*
 * Reads, computes and writes Solid Edge physical (mass) properties, collects thread descriptions,
 * applies family members, and sets locale, status, material and document and revision numbers.
 * Each public g_ method finds its document with oUnicad.GetDocumentCOMObjectByFullName and then
 * works on the Solid Edge interop objects directly or through oUnicad. The physical-property
 * wrappers turn null double[] arguments into empty arrays and pass them by ref as Array to the
 * private loc helpers. They then cast the results back to double[]. Many COM calls sit in try
 * blocks that swallow the exception, so a failure shows up as null, false or unchanged values
 * rather than an exception.
 */
using AlleVia.Common.Streams;
using SolidEdge.Part.Interop;
using AlleVia.SMAP.Base.Unicad;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Win32;
using AlleVia.SMAP.Base;


namespace AlleVia.SMAP.Base.Cad
{
    public partial class SolidEdge : BaseCad
    {
        /// <summary>
        /// Writes caller-supplied physical properties to the document at path through
        /// locPutUserPhProps; if no document matches the path, nothing is written.
        /// </summary>
        public override void g_PutUserPhProps(double Volume, double Area, double Mass, double[] CenterOfGravity, double[] CenterOfVolume, double[] GlobalMomentsofInertia, double[] PrincipalMomentsofInertia, double[] PrincipalAxes, double[] RadiiOfGyration, string path)
        {
            var oDoc = oUnicad.GetDocumentCOMObjectByFullName(path);
            if (oDoc != null)
            {
                // A null array becomes an empty double[] so the helper always receives a real
                // Array; an array that was passed in is handed over as-is, not copied.
                Array aCenterOfGravity = CenterOfGravity == null ? (new double[0]) : CenterOfGravity;
                Array aCenterOfVolume = CenterOfVolume == null ? (new double[0]) : CenterOfVolume;
                Array aGlobalMomentsofInertia = GlobalMomentsofInertia == null ? (new double[0]) : GlobalMomentsofInertia;
                Array aPrincipalAxes = PrincipalAxes == null ? (new double[0]) : PrincipalAxes;
                Array aPrincipalMomentsofInertia = PrincipalMomentsofInertia == null ? (new double[0]) : PrincipalMomentsofInertia;
                Array aRadiiOfGyration = RadiiOfGyration == null ? (new double[0]) : RadiiOfGyration;
                locPutUserPhProps(oDoc, Volume, Area, Mass, aCenterOfGravity, aCenterOfVolume, aGlobalMomentsofInertia, aPrincipalMomentsofInertia, aPrincipalAxes, aRadiiOfGyration);
            }
        }
        /// <summary>
        /// Fills the ref outputs with freshly computed physical properties for model IndexModel of
        /// the document at path; with no matching document every ref argument keeps the value the
        /// caller passed.
        /// </summary>
        public override void g_ComputePhProps(int IndexModel, double Density, double Accuracy, ref double Volume, ref double Area, ref double Mass, ref double[] CenterOfGravity, ref double[] CenterOfVolume, ref double[] GlobalMomentsofInertia, ref double[] PrincipalMomentsofInertia, ref double[] PrincipalAxes, ref double[] RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status, string path)
        {
            var oDoc = oUnicad.GetDocumentCOMObjectByFullName(path);
            if (oDoc != null)
            {
                Array aCenterOfGravity = CenterOfGravity == null ? (new double[0]) : CenterOfGravity;
                Array aCenterOfVolume = CenterOfVolume == null ? (new double[0]) : CenterOfVolume;
                Array aGlobalMomentsofInertia = GlobalMomentsofInertia == null ? (new double[0]) : GlobalMomentsofInertia;
                Array aPrincipalAxes = PrincipalAxes == null ? (new double[0]) : PrincipalAxes;
                Array aPrincipalMomentsofInertia = PrincipalMomentsofInertia == null ? (new double[0]) : PrincipalMomentsofInertia;
                Array aRadiiOfGyration = RadiiOfGyration == null ? (new double[0]) : RadiiOfGyration;

                // The arrays go by ref as Array because the COM methods may replace them with new
                // result arrays; the lines after this read whichever array came back.
                locComputePhProps(oDoc, IndexModel, Density, Accuracy, ref Volume, ref Area, ref Mass, ref aCenterOfGravity, ref aCenterOfVolume, ref aGlobalMomentsofInertia, ref aPrincipalMomentsofInertia, ref aPrincipalAxes, ref aRadiiOfGyration, ref RelativeAccuracyAchieved, ref Status);
                // Casts each returned Array back to double[] so the caller's ref parameters point
                // at the results, not at the empty placeholders made above.
                CenterOfGravity = (double[])aCenterOfGravity;
                CenterOfVolume = (double[])aCenterOfVolume;
                GlobalMomentsofInertia = (double[])aGlobalMomentsofInertia;
                PrincipalAxes = (double[])aPrincipalAxes;
                PrincipalMomentsofInertia = (double[])aPrincipalMomentsofInertia;
                RadiiOfGyration = (double[])aRadiiOfGyration;
            }
        }

        /// <summary>
        /// Reads the physical properties already stored on the document instead of computing them,
        /// following the same null-to-empty and cast-back steps as g_ComputePhProps.
        /// </summary>
        public override void g_GetPhProps(int IndexModel, ref double Density, ref double Accuracy, ref double Volume, ref double Area, ref double Mass, ref double[] CenterOfGravity, ref double[] CenterOfVolume, ref double[] GlobalMomentsofInertia, double[] PrincipalMomentsofInertia, ref double[] PrincipalAxes, ref double[] RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status, string path)
        {
            var oDoc = oUnicad.GetDocumentCOMObjectByFullName(path);
            if (oDoc != null)
            {
                Array aCenterOfGravity = CenterOfGravity == null ? (new double[0]) : CenterOfGravity;
                Array aCenterOfVolume = CenterOfVolume == null ? (new double[0]) : CenterOfVolume;
                Array aGlobalMomentsofInertia = GlobalMomentsofInertia == null ? (new double[0]) : GlobalMomentsofInertia;
                Array aPrincipalAxes = PrincipalAxes == null ? (new double[0]) : PrincipalAxes;
                Array aPrincipalMomentsofInertia = PrincipalMomentsofInertia == null ? (new double[0]) : PrincipalMomentsofInertia;
                Array aRadiiOfGyration = RadiiOfGyration == null ? (new double[0]) : RadiiOfGyration;
                locGetPhProps(oDoc, IndexModel, ref Density, ref Accuracy, ref Volume, ref Area, ref Mass, ref aCenterOfGravity, ref aCenterOfVolume, ref aGlobalMomentsofInertia, aPrincipalMomentsofInertia, ref aPrincipalAxes, ref aRadiiOfGyration, ref RelativeAccuracyAchieved, ref Status);
                CenterOfGravity = (double[])aCenterOfGravity;
                CenterOfVolume = (double[])aCenterOfVolume;
                GlobalMomentsofInertia = (double[])aGlobalMomentsofInertia;
                PrincipalAxes = (double[])aPrincipalAxes;
                PrincipalMomentsofInertia = (double[])aPrincipalMomentsofInertia;
                RadiiOfGyration = (double[])aRadiiOfGyration;
            }
        }

        /// <summary>
        /// Returns a map from each thread feature name, with spaces turned into underscores, to its
        /// thread description. Before recording a thread it also sets ThreadDataByDescription from
        /// that description. A document that is not a PartDocument, including a path with no open
        /// document, gives null. An exception gives the entries gathered so far.
        /// </summary>
        public override Dictionary<string, string> g_AutoThreader(string path)
        {
            object oThreadsColl = null;
            object oThread = null;
            object oHoleData = null;
            Dictionary<string, string> dic = new Dictionary<string, string>();
            try
            {
                object os = oUnicad.GetDocumentCOMObjectByFullName(path);
                if (os is PartDocument)
                {
                    // Only the first model of the part is searched; Models.Item is 1-based.
                    oThreadsColl = ((Model)((Models)((PartDocument)os).Models).Item(1)).Threads;

                    // Count is read again on every pass, and items are taken from 1 to Count
                    // because the collection is 1-based.
                    for (int i = 1; i <= ((Threads)oThreadsColl).Count; i++)
                    {
                        oThread = ((Threads)oThreadsColl).Item(i);
                        oHoleData = ((Thread)oThread).HoleData;
                        ((HoleData)oHoleData).ThreadDataByDescription =  ((HoleData)oHoleData).ThreadDescription;
                        // Two threads whose names match after the replacement make Add throw; the
                        // catch below then ends the loop and the entries gathered so far are
                        // returned.
                        dic.Add(((Thread)oThread).Name.Replace(' ', '_'), ((HoleData)oHoleData).ThreadDescription);
                        // Each thread and its hole data are released on every pass so that no COM
                        // references pile up across the loop.
                        if (oThread != null)
                        {
                            General.ReleaseComObject(oThread, false);
                        }
                        if (oHoleData != null)
                        {
                            General.ReleaseComObject(oHoleData, false);
                        }
                    }
                }
                else
                {
                    return null;
                }
            }
            catch (Exception) { }
            return dic;
        }

        /// <summary>
        /// Applies the family member named sName to the part or sheet-metal document at Path and
        /// then deletes every member from the family table. If the document is of neither type,
        /// oFella stays null. The call on it then throws, and the catch swallows the exception.
        /// </summary>
        public override void g_SetFamilyMember(string sName, string Path)
        {
            global::SolidEdge.Part.Interop.FamilyMembers oFella = null;
            global::SolidEdge.Part.Interop.FamilyMember oMember = null;

            try
            {
                object os = oUnicad.GetDocumentCOMObjectByFullName(Path);
                if (os == null)
                {
                    return;
                }
                else if (os is PartDocument)
                {
                    oFella =  ((PartDocument)os).FamilyMembers;
                }
                else if(os is SheetMetalDocument)
                {
                    oFella = ((SheetMetalDocument)os).FamilyMembers;
                }
                // The named member is applied before the loop, so the document keeps that member's
                // configuration after the table is emptied.
                oFella.Item(sName).Apply();

                // Deletion runs from Count down to 1 so that removing an item does not shift the
                // indexes still to be visited. For example, with 3 members the loop deletes items
                // 3, 2 and 1.
                for (int i = oFella.Count; i >= 1; i--)
                {
                    oMember = oFella.Item(i);
                    oMember.Delete();                        
                    if (oMember != null)
                    {
                        General.ReleaseComObject(oMember, false);
                    }                        
                }
            }
            catch (Exception) { }
            finally
            {
                // The collection reference is released in finally, so it is freed even when Apply
                // or Delete throws.
                if (oFella != null)
                {
                    General.ReleaseComObject(oFella, false);
                }
            }
        }

        /// <summary>
        /// Convert.ToInt32 throws OverflowException for an ID outside the int range, and that
        /// exception is not caught here.
        /// </summary>
        public override void g_SetLocale(long ID, string Path)
        {
            oUnicad.SetLocale(Path, Convert.ToInt32(ID)); 
        }

        /// <summary>
        /// Chooses a material name and applies it to the document at path. It first reads the
        /// material value from the si.pm value list. If that value is empty, the one from
        /// GetCad(CAD_ID.MATERIAL) is used instead. If the value was found, it is also stored with
        /// SetCad. Returns false when no material is found or anything throws.
        /// </summary>
        public override bool g_ApplyMaterial(string path, SMAPInfo si, I_PropMan pm)
        {
            try
            {
                // -1 marks the lookup as failed, so a throwing GetIDByName just skips reading the
                // value.
                int matID = -1;
                try
                {
                    matID = si.pm.GetIDByName(LocalLRS.GetMulStr("strMaterial"), LocalLRS.Lang);
                }
                catch
                {

                }
                string mat = null;
                if (matID >= 0)
                {
                    try
                    {
                        mat = si.pm.strVal(matID, 0);
                    }
                    catch
                    {
                    }
                }
                if (string.IsNullOrEmpty(mat))
                {
                    mat = pm.GetCad(CAD_ID.MATERIAL);
                }
                else
                {
                    // Stores a found value with SetCad so that the later GetCad(CAD_ID.MATERIAL)
                    // call returns the same material.
                    pm.SetCad(CAD_ID.MATERIAL, mat);
                }

                if (!string.IsNullOrEmpty(mat))
                {
                    // Reuses the batch method with a single entry; the material goes into the
                    // third tuple slot, which g_ApplyMaterials passes to SetDocumentMaterial.
                    return g_ApplyMaterials(new List<(string path, string title, string Material)>() { (path, "", mat) });
                }
            }
            catch (Exception)
            {
            }
            return false;
        }

        /// <summary>
        /// Sets a material on each listed document and returns true only if the CAD application was
        /// reached and every SetDocumentMaterial call succeeded. It attaches to a running
        /// application first. If that fails, it creates one and closes it again at the end.
        /// Documents that are not open are handled by path; open documents are handled through
        /// their COM object with screen updating, events and alerts switched off.
        /// </summary>
        public override bool g_ApplyMaterials(List<(string sPath, string sMaterialName, string sMaterialTable)> PathsAndMaterialDefs)
        {
            var bSuccess = oUnicad.ConnectToCADApplication(true);
            var bAppCreated = false;

            if (!bSuccess)
            {
                bSuccess = oUnicad.CreateCADApplication(false);
                // Remembers that this call created the application, so finally closes only an
                // instance it started and leaves one the user already had running.
                bAppCreated = bSuccess;
            }

            if (bSuccess)
            {
                // The three application settings are saved here and restored in finally, so
                // switching them off for open documents does not outlast the call.
                bool bScreenUpdating = oUnicad.CADAppScreenUpdating;
                bool bEventsHandling = oUnicad.EventsHandling;
                bool bDisplayAlerts = oUnicad.CADAppDisplayAlerts;

                try
                {
                    foreach (var spec in PathsAndMaterialDefs)
                    {
                        var oDoc = oUnicad.GetDocumentCOMObjectByFullName(spec.sPath);
                        if (oDoc == null)
                        {
                            //No open doc, use the path version
                            bSuccess &= oUnicad.SetDocumentMaterial(spec.sPath, "", spec.sMaterialTable, true);
                        }
                        else
                        {
                            //Doc is open, set material on doc
                            oUnicad.CADAppScreenUpdating = false;
                            // Event handling and alerts are switched off together with screen
                            // updating, so that no prompt or event handler can interrupt the
                            // material change on an open document.
                            oUnicad.EventsHandling = false;
                            oUnicad.CADAppDisplayAlerts = false;
                            // With &= one failure makes the overall result false, but the loop
                            // still tries the remaining documents.
                            bSuccess &= oUnicad.SetDocumentMaterial(oDoc, "", spec.sMaterialTable, true);
                        }
                    }
                }
                catch
                {
                    // An exception marks the whole batch as failed even if earlier documents were
                    // already updated.
                    bSuccess = false;
                }
                finally
                {
                    oUnicad.CADAppScreenUpdating = bScreenUpdating;
                    oUnicad.EventsHandling = bEventsHandling;
                    oUnicad.CADAppDisplayAlerts = bDisplayAlerts;
                    if (bAppCreated)
                    {
                        oUnicad.CloseCADApplication(false);
                    }
                }
            }
            return bSuccess;
        }

        /// <summary>
        /// Fills an empty document number with the next number from oUnicad and an empty revision
        /// number with the registry value StartingRevisionValue, which defaults to "A". This
        /// happens only when both options read below are true. Values that are already set are left
        /// alone. Returns true whenever both options are on, and false otherwise or on any
        /// exception.
        /// </summary>
        public override bool g_AssignDocNumRev(ref string docnum, ref string revnum)
        {
            try
            {
                bool useBiDm;

                oUnicad.Get_Set_UseBiDM_SEOption(true, out useBiDm);
                bool fnr;
                oUnicad.Get_Set_FileNamingRule(true, out fnr);
                // & evaluates both flags; a document number is assigned only when both are true.
                if (useBiDm & fnr)
                {
                    // Strings.Len returns 0 for null as well as for "", so a null docnum is also
                    // filled.
                    if (Strings.Len(docnum) == 0)
                    {
                        object oDocNumColl;
                        object numarray;
                        oUnicad.GetNextDocumentNumbers(1, out oDocNumColl, out numarray);
                        // One number is requested, so only the first array element is used; the
                        // cast throws if numarray is not an object[], and the catch below turns
                        // that into false.
                        object[] arrNum = (object[])numarray;
                        docnum = Convert.ToString(arrNum[0]);
                    }
                    if (Strings.Len(revnum) == 0)
                    {
                        // If the key is missing, OpenSubKey returns null and the revision falls
                        // back to "A", the same default used when the value is absent.
                        RegistryKey oRegKey = Registry.CurrentUser.OpenSubKey(Utils.SE_KEY + @"\Global\");
                        if (oRegKey != null)
                        {
                            revnum = Convert.ToString(oRegKey.GetValue("StartingRevisionValue", "A"));
                            oRegKey.Close();
                        }
                        else
                        {
                            revnum = "A";
                        }
                    }
                    return true;
                }
            }
            catch (Exception)
            {
            }
            return false;
        }

        public override void g_SetStatus(int igStatus, string path)
        {
            oUnicad.SetStatus(path, igStatus);
        }

        public override bool ManagedMode
        {
            get
            {
                return oUnicad.ManagedMode;
            }
            set
            {
                oUnicad.ManagedMode = value;
            }
        }

        /// <summary>
        /// Returns true only when the CAD application has at least one open document and the
        /// resolved document is a part, sheet-metal or weldment document whose
        /// PhysicalPropertiesStatus marks user-defined values. Any other document type, a failed
        /// lookup or an exception gives false.
        /// </summary>
        private bool locHasUserDefinedPhProps(object oDoc)
        {
            object oDocument = null;
            try
            {
                oDocument = SEObjectFunctions.GetObjectDocument(oDoc);
            }
            catch (Exception)
            {
            }
            if (oDocument != null)
            {
                try
                {
                    if (oUnicad.CADAppDocumentsCount > 0)
                    {
                        if (oDocument is PartDocument)
                        {
                            return ((PartDocument)oDocument).PhysicalPropertiesStatus == PhysicalPropertiesStatusConstants.igPhysicalPropertiesStatusUserDefinedValues;
                        }
                        else if (oDocument is SheetMetalDocument)
                        {
                            return ((SheetMetalDocument)oDocument).PhysicalPropertiesStatus == PhysicalPropertiesStatusConstants.igPhysicalPropertiesStatusUserDefinedValues;
                        }
                        else if (oDocument is WeldmentDocument)
                        {
                            return ((WeldmentDocument)oDocument).PhysicalPropertiesStatus == PhysicalPropertiesStatusConstants.igPhysicalPropertiesStatusUserDefinedValues;
                        }
                    }
                }
                catch (Exception)
                {
                }
            }
            return false;
        }

        /// <summary>
        /// Computes physical properties for model IndexModel of the document. If the document
        /// carries user-defined values, the stored values are read back instead, so a computation
        /// does not replace them. Weldments are computed through WeldmentModels, which takes an
        /// extra bead-density argument. Other documents go through Models with dynamic binding.
        /// </summary>
        private void locComputePhProps(object oDoc, int IndexModel, double Density, double Accuracy, ref double Volume, ref double Area, ref double Mass, ref Array aCenterOfGravity, ref Array aCenterOfVolume, ref Array aGlobalMomentsofInertia, ref Array aPrincipalMomentsofInertia, ref Array aPrincipalAxes, ref Array aRadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status, double BeadDensity = 0)
        {
            object oDocument = null;
            try
            {
                oDocument = SEObjectFunctions.GetObjectDocument(oDoc);
            }
            catch (Exception)
            {
            }
            if (oDocument != null)
            {
                // The document passed on is oDoc, not the resolved oDocument, because
                // locHasUserDefinedPhProps resolves it again itself.
                if (locHasUserDefinedPhProps(oDoc))
                {
                    locGetPhProps(oDoc, IndexModel, ref Density, ref Accuracy, ref Volume, ref Area, ref Mass, ref aCenterOfGravity, ref aCenterOfVolume, ref aGlobalMomentsofInertia, aPrincipalMomentsofInertia, ref aPrincipalAxes, ref aRadiiOfGyration, ref RelativeAccuracyAchieved, ref Status);
                }
                else
                {
                    try
                    {
                        // Without any open document in the CAD application, no computation is
                        // attempted and the ref outputs keep their incoming values.
                        if (oUnicad.CADAppDocumentsCount > 0)
                        {
                            global::SolidEdge.Part.Interop.WeldmentDocument WDoc = oDocument as global::SolidEdge.Part.Interop.WeldmentDocument;
                            if(WDoc != null)
                            {
                                double BDensity = 0;
                                WDoc.WeldmentModels.Item(IndexModel).ComputePhysicalProperties(Density, Accuracy, BDensity, ref Volume, ref Area, ref Mass, ref aCenterOfGravity, ref aCenterOfVolume, ref aGlobalMomentsofInertia, ref aPrincipalMomentsofInertia, ref aPrincipalAxes, ref aRadiiOfGyration, ref RelativeAccuracyAchieved, ref Status);
                                BeadDensity = BDensity;
                            }
                            else
                            {
                                ((dynamic)oDocument).Models.Item(IndexModel).ComputePhysicalProperties(Density, Accuracy, out Volume, out Area, out Mass, ref aCenterOfGravity, ref aCenterOfVolume, ref aGlobalMomentsofInertia, ref aPrincipalMomentsofInertia, ref aPrincipalAxes, ref aRadiiOfGyration, out RelativeAccuracyAchieved, out Status);
                            }
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Reads volume, area and mass only. An assembly document reports its totals through
        /// GetAssemblyPhysicalProperties. Any other document needs an IndexModel greater than 0,
        /// and the call is then passed on to the longer locGetPhProps overload. The default of -1
        /// therefore leaves non-assembly values unchanged.
        /// </summary>
        private void locGetPhProps(object oDoc, ref double Volume, ref double Area, ref double Mass, int IndexModel = -1)
        {
            object oDocument = null;
            try
            {
                oDocument = SEObjectFunctions.GetObjectDocument(oDoc);
            }
            catch (Exception)
            {
            }
            if (oDocument != null)
            {
                // These arrays and flags only satisfy the ref parameters of the calls below; their
                // contents are thrown away when the method returns.
                Array aCenterOfGravity = new double[0];
                Array aCenterOfVolume = new double[0];
                Array aGlobalMomentsofInertia = new double[0];
                Array aPrincipalAxes = new double[0];
                Array aPrincipalMomentsofInertia = new double[0];
                Array aRadiiOfGyration = new double[0];
                Array aAsmValues1 = new double[0];
                Array aAsmValues2 = new double[0];
                Array aAsmValues3 = new double[0];
                bool IsWeldment = false;
                bool IsComputed = false;
                try
                {
                    // As in the other helpers, nothing is read unless the CAD application has at
                    // least one open document.
                    if (oUnicad.CADAppDocumentsCount > 0)
                    {
                        if (oDocument is global::SolidEdge.Assembly.Interop.AssemblyDocument)
                        {
                            ((global::SolidEdge.Assembly.Interop.AssemblyDocument)oDocument).PhysicalProperties.GetAssemblyPhysicalProperties(ref Mass, ref Volume, ref Area, ref aCenterOfGravity, ref aGlobalMomentsofInertia, ref aPrincipalAxes, ref aPrincipalMomentsofInertia, ref aRadiiOfGyration, ref aAsmValues1, ref aAsmValues2, ref aAsmValues3, ref IsWeldment, ref IsComputed);
                        }
                        else if (IndexModel > 0)
                        {
                            // Density, accuracy and status outputs are local here, because callers
                            // of this overload only receive volume, area and mass.
                            double Density = 0;
                            double Accuracy = 0;
                            double RelativeAccuracyAchieved = 0;
                            int Status = 0;
                            locGetPhProps(oDoc, IndexModel, ref Density, ref Accuracy, ref Volume, ref Area, ref Mass, ref aCenterOfGravity, ref aCenterOfVolume, ref aGlobalMomentsofInertia, aPrincipalMomentsofInertia, ref aPrincipalAxes, ref aRadiiOfGyration, ref RelativeAccuracyAchieved, ref Status);
                        }
                    }
                }
                catch (Exception)
                {
                }
            }
        }
    }
}
