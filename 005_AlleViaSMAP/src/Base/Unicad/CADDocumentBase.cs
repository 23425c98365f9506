/*
 * Holds the state and behaviour shared by CAD document wrappers; most members forward to the
 * CADSlave with the wrapped CAD object as the first argument. Coordinate systems are kept as XML
 * text under the stream name "CSSTREAM". LoadCSStream deserializes that text and rewraps each
 * entry as CADCoordinateSystem, WriteCSCollectionToStream replaces the list in memory, and
 * SaveCSStream serializes it back and can push positions into geometric coordinate systems.
 * Several writing calls set xDirty. The property readers can translate names through
 * PDMCad.Properties, and GetAllProperties and GetAllCustomProperties drop entries that CADMaster
 * treats as forbidden.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base.Streams;
using System.Xml;

namespace AlleVia.SMAP.Base.Unicad
{
    public abstract class CADDocumentBase : CADObjectBase
    {
        #region protected members

        /// <summary>
        /// Filled lazily by the CSStream getter. It stays null while no stream text is stored, so
        /// each read of the getter tries loading again.
        /// </summary>
        protected AlleVia.SMAP.Base.Streams.CSStream xCSStream;
        protected CADCoordinateSystems xCoordinateSystems;
        /// <summary>
        /// Set to true by occurrence placement, SetProperty, WriteCSCollectionToStream and
        /// SaveCSStream; subclasses expose it through the abstract Dirty property.
        /// </summary>
        protected bool xDirty;

        protected string xFullName = "";

        protected CADSelectSet xSelectSet;

        /// <summary>
        /// Created on first access by VirtualCharacteristics.
        /// </summary>
        protected CADVirtualCharacteristics xVirtualChar;

        #endregion

        #region public abstract members

        public abstract bool RefPlanesVisible { set; }

        public abstract System.Drawing.Size WindowSize { get; set; }

        public abstract System.Drawing.Point WindowPosition { get; set; }

        public abstract short WindowState { get; set; }

        public abstract bool Dirty { get; set; }

        public abstract bool ActivateWindow();
        public abstract bool Save(bool bWarnings = false);
        public abstract bool SaveAs(string NewName, bool bWarnings = false);
        public abstract bool SaveCopyAs(string NewName, bool bWarnings = false);

        #endregion

        #region internal members

        /// <summary>
        /// The master is assigned before CADSlave is read from it. The select set and coordinate
        /// systems receive this document as their owner.
        /// </summary>
        internal CADDocumentBase(CADMaster CADMaster, object CADObject) : base(CADMaster, CADObject)
        {
            xCADObject = CADObject;
            xCADMaster = CADMaster;
            xCADSlave = xCADMaster.CADSlave;
            xCoordinateSystems = new CADCoordinateSystems(this);
            xSelectSet = new CADSelectSet(this);
        }

        #endregion

        #region public members

        /// <summary>
        /// Queried from the slave on every read with nothing cached. Exceptions propagate, which is
        /// why IsValid wraps this call.
        /// </summary>
        public override string Name
        {
          
            get
            {
                return xCADSlave.GetDocumentName(xCADObject);
            }
        }

        /// <summary>
        /// Any exception from the slave becomes an empty string.
        /// </summary>
        public string FullName
        {
            get
            {
                try
                {
                    return (CADSlave.GetDocumentFullName(xCADObject));
                }
                catch (Exception)
                {
                    return "";
                }
            }
        }

        public CADCoordinateSystems CoordinateSystems
        {
            get
            {
                return xCoordinateSystems;
            }
        }

        /// <summary>
        /// The getter loads the stream on first read; when no text is stored it returns null. The
        /// setter bypasses loading entirely.
        /// </summary>
        public AlleVia.SMAP.Base.Streams.CSStream CSStream
        {
            get
            {
                if ((xCSStream == null))
                {
                    LoadCSStream();
                }
                return xCSStream;
            }
            set {  xCSStream = value; }
        }

        /// <summary>
        /// False when there is no CAD object, when the name is empty, or when reading the name
        /// throws.
        /// </summary>
        public bool IsValid
        {
            get
            {
                try
                {

                    if ((xCADObject == null))
                    {
                        return false;
                    }
                    if ((Name.Length == 0))
                    {
                        return false;
                    }
                    return true;
                }
                catch (Exception)
                {
                    return false;
                }
            }
        }

        public virtual CADSelectSet SelectSet
        {
            get { return (xSelectSet); }
        }

        /// <summary>
        /// Counted live by the slave, independent of the xSelectSet wrapper.
        /// </summary>
        public int SelectSetCount
        {
            get { return (CADSlave.SelectSetCount(xCADObject)); }
        }

        public bool SelectSetClear()
        {
            return (xCADSlave.SelectSetClear(xCADObject));
        }

        public virtual CADVirtualCharacteristics VirtualCharacteristics
        {
            get
            {
                if (xVirtualChar == null)
                    xVirtualChar = new CADVirtualCharacteristics(this);
                return (xVirtualChar);
            }

        }

        public virtual void DeleteUndo()
        {
            CADSlave.DeleteDocumentUndo(CADObject);
        }


        public int GetDynamicAttributesCount(string sAttributeSet)
        {
            return (CADSlave.GetDynamicAttributesCount(CADObject, sAttributeSet));
        }


        public List<string> GetDynamicAttributeSetsNames(string sPattern)
        {
            return (CADSlave.GetDynamicAttributesNames(CADObject, sPattern));
        }


        public CADDynamicAttributes GetDynamicAttributes(string sAttributeSet)
        {
            return (CADSlave.GetDynamicAttributes(CADObject, sAttributeSet));
        }

        public void DeleteDynamicAttribute(string sAttributeSet, string sAttribute = "")
        {
            CADSlave.DeleteDynamicAttribute(CADObject, sAttributeSet, sAttribute);
        }


        public bool SetDynamicAttribute(string sAttributeSet, string sAttribute, UNICAD_ATTRIBUTE_TYPE ValueType, object Value)
        {
            return (CADSlave.SetDynamicAttribute(CADObject, sAttributeSet, sAttribute, ValueType, Value));
        }

        public bool GetDynamicAttribute(string sAttributeSet, string sAttribute, ref UNICAD_ATTRIBUTE_TYPE ValueType, ref object Value)
        {
            return (CADSlave.GetDynamicAttribute(CADObject, sAttributeSet, sAttribute, ref ValueType, ref Value));
        }

        public void OpenDynamicAttributes()
        {
            CADSlave.OpenDynamicAttributes(CADObject);
        }


        public bool CloseDynamicAttributes(bool bWriteChanges)
        {
            return (CADSlave.CloseDynamicAttributes(CADObject, bWriteChanges));

        }

        /// <summary>
        /// Does nothing at this level; subclasses override it.
        /// </summary>
        public virtual void Close(bool bWarnings = true)
        {

        }

        /// <summary>
        /// Drops the cached stream first, so it is cleared even if removing the stored "CSSTREAM"
        /// property throws; that exception is swallowed.
        /// </summary>
        public void DeleteCSStream()
        {
            try
            {
                xCSStream = null;
                xCADSlave.DelCustomProperty(xCADObject, "CSSTREAM");
            }
            catch (Exception)
            {
            }
        }

        public ArrayList GetAllFaceStyleNames()
        {
            return (xCADSlave.GetDocumentFaceStyleNames(xCADObject));
        }

        /// <summary>
        /// Only changes memory; SaveCSStream persists the result. Reading CSStream may load the
        /// stored stream, and if none exists an empty one with an empty name is created. The list
        /// is then replaced with the given systems keyed by FullName. A duplicate FullName makes
        /// Collection.Add throw, which returns false with the earlier entries kept. xDirty is set
        /// even on failure.
        /// </summary>
        public bool WriteCSCollectionToStream(ref Collection Coordinates)
        {
            var bResult = false;
            CADCoordinateSystem cadCS = null;

            try
            {
                if ((CSStream == null))
                    xCSStream = new AlleVia.SMAP.Base.Streams.CSStream("");

                xCSStream.CSystems = new Collection();

                foreach (var element in Coordinates)
                {
                    // An element that is not a CADCoordinateSystem makes this cast throw, and the
                    // method returns false.
                    cadCS = (CADCoordinateSystem)element;
                    xCSStream.CSystems.Add(cadCS, cadCS.FullName, null, null);
                }

                bResult = true;
            }
            catch
            {
                bResult = false;
            }

            xDirty = true;

            cadCS = null;

            return (bResult);
        }

        /// <summary>
        /// Strings.Len treats null as 0, so missing or empty text returns false and leaves
        /// xCSStream untouched. Otherwise a stream named after FullName is deserialized, and each
        /// raw CS is replaced by a CADCoordinateSystem wrapper keyed by its FullName. Exceptions
        /// are swallowed and give false.
        /// </summary>
        public bool LoadCSStream()
        {
            bool bResult = false;
            string sRef;
            CADCoordinateSystem cadCS = null;
            Collection cBackup = new Collection();

            bResult = false;

            try
            {
                sRef = xCADSlave.LoadStreamText(xCADObject, "CSSTREAM");
                if ((Strings.Len(sRef) > 0))
                {
                    xCSStream = new AlleVia.SMAP.Base.Streams.CSStream(FullName);
                    xCSStream.XMLDeserialization(ref sRef);
                    foreach (var element in xCSStream.CSystems)
                    {
                        cadCS = new Unicad.CADCoordinateSystem((CS)element, this);
                        cBackup.Add(cadCS, cadCS.FullName, null, null);
                    }
                    xCSStream.CSystems = cBackup;
                    bResult = true;
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                cadCS = null;
                cBackup = null;
            }

            return (bResult);
        }

        /// <summary>
        /// Uses the xCSStream field directly, so nothing is loaded here; with no stream the
        /// exception is caught and false is returned. The XML text is written under "CSSTREAM".
        /// </summary>
        public bool SaveCSStream(bool bSetAllGeometrical = false)
        {
            var bResult = false;
            XmlDocument xsDoc = null;
            CS cS = null;
            int lIndex = 0;

            bResult = false;
            try
            {
                xsDoc = xCSStream.XMLSerialization();
                bResult = xCADSlave.SaveStreamText(xCADObject, xsDoc.OuterXml, "CSSTREAM");

                // For each system, the geometric coordinate system of the same name is updated
                // first; if that fails, one is created and its index is stored on the CS. An index
                // of 0 stops the loop with a false result. For example, with three systems where
                // the second update fails and creation returns 7, Index becomes 7 and the loop
                // continues. The final result reflects the last system processed.
                if (bSetAllGeometrical)
                {
                    foreach (var element in xCSStream.CSystems)
                    {
                        cS = (CS)element;
                        Position newLocaton = cS.Position;
                        bResult = xCADSlave.SetGeomCSCoordinates(xCADObject, cS.FullName, 0, newLocaton.X, newLocaton.Y, newLocaton.Z, newLocaton.Rx, newLocaton.Ry, newLocaton.Rz);
                        if (!bResult)
                        {
                            lIndex = Convert.ToInt32(xCADSlave.CreateGeomCS(xCADObject, cS.FullName, newLocaton.X, newLocaton.Y, newLocaton.Z, newLocaton.Rx, newLocaton.Ry, newLocaton.Rz));
                            if (lIndex == 0)
                                break;
                            cS.Index = lIndex;
                            bResult = true;
                        }
                    }
                }

            }
            catch
            {
            }

            cS = null;

            // Set whether or not saving succeeded.
            xDirty = true;

            return (bResult);
        }

        public string GetProperty(object PropertyName)
        {
            return (this.CADSlave.GetProperty(xCADObject, PropertyName));
        }

        /// <summary>
        /// The document is marked dirty regardless of the slave's result.
        /// </summary>
        public bool SetProperty(object PropertyName, string sValue)
        {
            var bResult = this.CADSlave.SetProperty(xCADObject, PropertyName, sValue);

            xDirty = true;
            return bResult;
        }

        public bool WritePropManToProperties(I_PropMan oPropMan, bool bOverwrite)
        {
            return CADSlave.WritePropManToDoc(CADObject, oPropMan, bOverwrite);
        }

        public void DelProperty(string PropertyName)
        {
            xCADSlave.DelCustomProperty(xCADObject, PropertyName);
        }

        /// <summary>
        /// Translation rewrites Name in place from EnumNumber for STANDARD and CAD classes and
        /// leaves other classes as they are. Forbidden entries are not filtered here, and any
        /// exception returns null.
        /// </summary>
        public List<CADProperty> GetAllStandardProperties(bool bTranslate = true)
        {
            List<CADProperty> HTs = null;
            CADProperty cProp;

            try
            {
                HTs = xCADSlave.GetAllStandardProperties(xCADObject);
                if (bTranslate)
                {
                    for (int i = 0; i <= HTs.Count - 1; i++)
                    {
                        cProp = HTs[i];
                        // PropClass is narrowed to short before the enum conversion.
                        switch ((PROP_CLASS)(short)cProp.PropClass)
                        {
                            case PROP_CLASS.STANDARD:
                                cProp.Name = PDMCad.Properties.GetStdName((FILE_ID)cProp.EnumNumber);
                                break;
                            case PROP_CLASS.CAD:
                                cProp.Name = PDMCad.Properties.GetCadName((CAD_ID)cProp.EnumNumber);
                                break;
                        }

                    }
                }

                return (HTs);
            }
            catch (Exception)
            {
                return (null);
            }

        }


        /// <summary>
        /// The master removes forbidden entries from the same list in place. There is no try block,
        /// so slave exceptions reach the caller.
        /// </summary>
        public List<CADProperty> GetAllCustomProperties()
        {
            var propertyList = xCADSlave.GetAllCustomProperties(xCADObject);
            CADMaster.DeleteForbiddenCustomPropertiesFromList(propertyList);
            return (propertyList);
        }

        /// <summary>
        /// CUSTOM names are kept untouched. Forbidden entries are removed after translation, and
        /// any exception returns null.
        /// </summary>
        public List<CADProperty> GetAllProperties(bool bTranslate = true)
        {
            List<CADProperty> HTs = null;
            CADProperty cProp;

            try
            {
                HTs = xCADSlave.GetAllProperties(xCADObject);
                if (bTranslate)
                {
                    for (int i = 0; i <= HTs.Count - 1; i++)
                    {
                        cProp = HTs[i];
                        switch ((PROP_CLASS)(short)cProp.PropClass)
                        {
                            case PROP_CLASS.CUSTOM:
                                break;

                            case PROP_CLASS.CAD:
                                cProp.Name = PDMCad.Properties.GetCadName((CAD_ID)cProp.EnumNumber);
                                break;
                            case PROP_CLASS.STANDARD:
                                cProp.Name = PDMCad.Properties.GetStdName((FILE_ID)cProp.EnumNumber);
                                break;
                        }

                    }
                }
                CADMaster.DeleteForbiddenCustomPropertiesFromList(HTs);
                
                return (HTs);
            }
            catch (Exception)
            {
                return (null);
            }

        }

        public CADVariable GetVariable(string sVariableName)
        {
            return (CADSlave.GetVariable(CADObject, sVariableName));
        }

        /// <summary>
        /// Value and unit must be separated by exactly one space. "12.5 mm" splits into "12.5" and
        /// "mm". "12.5" alone, "1 2 mm", or two spaces (which produce an empty element) give false
        /// without calling the slave.
        /// </summary>
        public bool SetVariable(string sVariableName, string sValueWithUnit)
        {
            string[] sTmp;
            sTmp = Strings.Split(sValueWithUnit, " ", -1, CompareMethod.Binary);
            if (sTmp.Length == 2)
                return (CADSlave.SetVariable(CADObject, sVariableName, sTmp[0], sTmp[1]));
            else
                return (false);
        }

        /// <summary>
        /// An empty unit is rejected without calling the slave.
        /// </summary>
        public bool SetVariable(string sVariableName, string sValue, string sUnit)
        {
            if (sUnit.Length > 0)
                return (CADSlave.SetVariable(CADObject, sVariableName, sValue, sUnit));
            else
                return (false);
        }

        /// <summary>
        /// Any exception from the query becomes null.
        /// </summary>
        public Collection GetVariablesByQuery(string sQuery, bool bNoDimensions = true)
        {
            try
            {
                return CADSlave.GetVariablesByQuery(xCADObject, sQuery, bNoDimensions);
            }
            catch (Exception)
            {
                return (null);
            }
        }

        public void SetStatus(int status)
        {
            CADSlave.SetStatus(CADObject, status);
        }
        #endregion

    }
}
