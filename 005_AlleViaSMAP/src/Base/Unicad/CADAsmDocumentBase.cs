/*
 * Wraps an assembly document's CAD object and forwards assembly work to the CADSlave taken from
 * CADMaster. Raw occurrence objects returned by the slave are wrapped as CADOccurrence through
 * CADMaster.ASM_GetOccurrence. Placing an occurrence marks the document dirty and raises
 * CADMaster.OnPlace, and each save variant clears dirty objects through
 * CADMaster.ASM_CleanAllDirtyObjects. The traversals walk the Occurrences collection with 1-based
 * indices up to RealCount and recurse into children, while the path methods climb the Parent chain
 * toward the root.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace AlleVia.SMAP.Base.Unicad
{
    public abstract class CADAsmDocumentBase : CADDocumentBase
    {
        #region Private/Protected Members

        /// <summary>
        /// Child occurrences of this document, created in the constructor and bound to it. The
        /// traversals below index it from 1 to RealCount.
        /// </summary>
        protected CADSubOccurrences xOccurrences;

        /// <summary>
        /// The base constructor already sets the CAD object, master, slave and coordinate systems;
        /// this one repeats those assignments, resets xKey to empty and builds the occurrence
        /// collection. The xCoordinateSystems instance created by the base is replaced here by a
        /// new one.
        /// </summary>
        internal CADAsmDocumentBase(CADMaster CADMaster, object CADObject) : base(CADMaster, CADObject)
        {
            xCADObject = CADObject;
            xKey = "";
            xCADMaster = CADMaster;
            // The slave is read from the master, so xCADMaster must be assigned first.
            xCADSlave = xCADMaster.CADSlave;
            xOccurrences = new CADSubOccurrences(this);
            xCoordinateSystems = new CADCoordinateSystems(this);
        }

        #endregion

        #region Public Members
        public CADSubOccurrences Occurrences
        {
            get { return (xOccurrences); }
        }

        /// <summary>
        /// With the default true only changed components are updated; the slave's result is
        /// returned unchanged.
        /// </summary>
        public bool UpdateAll(bool UpdateOnlyChanged = true)
        {
            return (xCADSlave.ASM_UpdateAll(xCADObject, UpdateOnlyChanged));
        }

        /// <summary>
        /// ErrCode is filled by the slave. Null is returned when the slave yields no object and
        /// when any exception occurs, so callers should check both the return value and ErrCode.
        /// </summary>
        public CADOccurrence AddOccurrence(string OccFileName, bool PreferOpenedDocForPlace, ref UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
        {
            object newOccurrence = null;
            CADOccurrence occObject = null;
            try
            {
                newOccurrence = (CADSlave.ASM_AddOccurrence(xCADObject, OccFileName, PreferOpenedDocForPlace, ref ErrCode));
                if (newOccurrence != null)
                {
                    // Records the unsaved change; Save, SaveAs and SaveCopyAs later clear it
                    // through CADMaster.
                    xDirty = true;
                    occObject = CADMaster.ASM_GetOccurrence(this, newOccurrence);
                    // Listeners get the wrapper, not the raw object, so wrapping has to happen
                    // before this call.
                    xCADMaster.OnPlace(occObject);
                    return occObject;
                }
                return (null);
            }
            catch (Exception)
            {
                return (null);
            }
        }


        /// <summary>
        /// Same flow as AddOccurrence, with the placement (X, Y, Z) and rotations (RX, RY, RZ)
        /// passed to the slave unchanged.
        /// </summary>
        public CADOccurrence AddOccurrenceToPosition(string OccFileName, double X, double Y, double Z, double RX, double RY, double RZ, bool PreferOpenedDocForPlace, ref UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
        {
            object newOccurrence = null;
            CADOccurrence occObject = null;
            try
            {
                newOccurrence = (CADSlave.ASM_AddOccurrenceToPosition(xCADObject, OccFileName, X, Y, Z, RX, RY, RZ, PreferOpenedDocForPlace, ref ErrCode));
                if (newOccurrence != null)
                {
                    xDirty = true;
                    occObject = CADMaster.ASM_GetOccurrence(this, newOccurrence);
                    xCADMaster.OnPlace(occObject);
                    return occObject;
                }
                return (null);
            }
            catch (Exception)
            {
                return (null);
            }
        }

        /// <summary>
        /// Touches each child through the indexer and calls Application.DoEvents once per child to
        /// keep the UI responsive. Children are recursed into only when bScanLower is true. The
        /// result is that of the last recursive call, so it is false when bScanLower is false or
        /// there are no children.
        /// </summary>
        public bool ScanWholeLevel(bool bScanLower = false)
        {
            bool bRes = false;
            CADOccurrence cadChild = null;
            int I = 0;
            int lTotalOccs = 0;

            // The upper bound is read once here, and the loop does not re-read it.
            lTotalOccs = Occurrences.RealCount;
            for (I = 1; I <= lTotalOccs; I++)
            {
                Application.DoEvents();
                cadChild = Occurrences[I];
                if ((bScanLower && cadChild != null))
                {
                    bRes = cadChild.ScanWholeLevel(bScanLower);
                }
            }

            cadChild = null;

            return (bRes);
        }

        public bool ContainsAssembly()
        {
            return (xCADSlave.ASM_ContainsAssembly(xCADObject));
        }

        public bool ContainsPart(object oDoc)
        {
            return (xCADSlave.ASM_ContainsPart(xCADObject));
        }

        /// <summary>
        /// Collects the CAD object of this document and then of each ancestor, so index 0 is this
        /// document and the last entry is the root. An ancestor that is not a CADAsmDocumentBase
        /// fails the cast, and the catch turns that into null.
        /// </summary>
        public List<object> GetObjectPath()
        {
            List<object> cPath = null;
            CADAsmDocumentBase cRoot = null;
            try
            {
                cPath = new List<object>();
                for (cRoot = this; cRoot != null; cRoot = (CADAsmDocumentBase)cRoot.Parent)
                {
                    cPath.Add( cRoot.CADObject);
                }
            }
            catch
            {
                return (null);
            }

            return (cPath);
        }

        /// <summary>
        /// Builds a '|'-separated path by prepending each ancestor's Name. For example, this "Bolt"
        /// under "Sub" under "Top" gives "Top|Sub|Bolt". aaa ends as the topmost ancestor; any
        /// exception yields "".
        /// </summary>
        public string GetObjectStringPath(bool GetFullStructure = false)
        {
            try
            {
                CADObjectBase cUp = null;
                string sPath = "";

                sPath = Name;
                cUp = Parent;

                object aaa = null;
                while ((cUp != null))
                {
                    sPath = cUp.Name + "|" + sPath;
                    aaa = cUp;
                    cUp = cUp.Parent;
                }

                // Keeps only the text after the last '|', which is this object's own name, then
                // prepends each slave element in list order, so the last element ends up first.
                // For example, "Top|Sub|Bolt" with ["A","B"] becomes "B|A|Bolt". With no '|',
                // LastIndexOf gives -1, so Substring(0) keeps the whole string.
                if (GetFullStructure)
                {
                    // Asks the slave for the path above the topmost wrapped ancestor's CAD object.
                    List<string> sPathUp = xCADSlave.ASM_GetDocumentStringPath(((CADObjectBase)aaa).CADObject);
                    if (sPathUp.Count > 0)
                    {
                        sPath = sPath.Substring(sPath.LastIndexOf("|") + 1);
                        foreach (string element in sPathUp)
                        {
                            sPath = element + "|" + sPath;
                        }
                    }
                }

                return (sPath);
            }
            catch
            {
                return ("");
            }
        }

        public bool CheckRelations3D()
        {
            return (xCADSlave.ASM_CheckRelations(xCADObject));
        }
        /// <summary>
        /// Dirty objects are cleaned whether or not the slave reports success; the slave's result
        /// is returned.
        /// </summary>
        public override bool Save(bool bWarnings = false)
        {
            bool bRes = CADSlave.SaveDocument(xCADObject, bWarnings);
            xCADMaster.ASM_CleanAllDirtyObjects(this);
            return bRes;
        }

        public override bool SaveAs(string NewName, bool bWarnings = false)
        {
            // Clears the stored xName field before saving. Document names are read from the slave
            // by Name, not from this field.
            xName = "";
            bool bRes = CADSlave.SaveDocumentAs(xCADObject, NewName, bWarnings);
            xCADMaster.ASM_CleanAllDirtyObjects(this);
            return bRes;
        }

        public override bool SaveCopyAs(string NewName, bool bWarnings = false)
        {
            xName = "";
            bool bRes = CADSlave.SaveCopyAs(xCADObject, NewName, bWarnings);
            xCADMaster.ASM_CleanAllDirtyObjects(this);
            return bRes;
        }

        /// <summary>
        /// Wraps every raw occurrence with an empty key string. A null array from the slave gives
        /// an empty list, so the result is never null.
        /// </summary>
        public List<CADOccurrence> GetAllOccurrences()
        {
            object[] COMOccs = CADSlave.ASM_GetAllOccurrences(CADObject);
            var outOccList = new List<CADOccurrence>();
            if (COMOccs == null)
                return outOccList;
            for (int I = 0; I <= COMOccs.Length - 1; I++)
            {
                outOccList.Add(CADMaster.ASM_GetOccurrence(this, COMOccs[I], ""));
            }
            return (outOccList);
        }

        /// <summary>
        /// Appends to the caller's list. A part occurrence adds itself; otherwise the method
        /// recurses into each assembly child and adds every other child directly. bReturnCOMObjects
        /// selects raw CAD objects instead of wrappers. For example, Top holding Sub (P1, P2)
        /// followed by P3 yields P1, P2, P3.
        /// </summary>
        public void GetAllLowestParts(ref ArrayList cParts, bool bReturnCOMObjects = false)
        {
            CADOccurrence cChild = null;

            if (Type == UNICAD_OBJECT_TYPE.OCCURRENCE && ((CADOccurrence)this).OccurrenceType == UNICAD_CAD_OCC_TYPE.UNICAD_OC_PART)
            {
                if (bReturnCOMObjects)
                {
                    cParts.Add(CADObject);
                }
                else
                {
                    cParts.Add(this);
                }
            }
            else
            {
                for (int i = 1; i <= Occurrences.RealCount; i++)
                {
                    cChild = Occurrences[i];
                    // Only assembly occurrences are descended into; any other occurrence type is
                    // treated as a leaf and added.
                    if (cChild.OccurrenceType == UNICAD_CAD_OCC_TYPE.UNICAD_OC_ASSEMBLY)
                    {
                        cChild.GetAllLowestParts(ref cParts, bReturnCOMObjects);
                    }
                    else
                    {
                        if (bReturnCOMObjects)
                        {
                            cParts.Add(cChild.CADObject);
                        }
                        else
                        {
                            cParts.Add(cChild);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Write-only; the value goes straight to the slave with no local copy.
        /// </summary>
        public override bool RefPlanesVisible { set => xCADSlave.ASM_SetRefrencePlanesVisibility(xCADObject, value); }


        #endregion

}


}
