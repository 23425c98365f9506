/*
 * Wraps a late-bound COM property-sets object so callers can open a CAD file's properties, read
 * and write standard, extra and custom properties, delete custom ones, save and close. One of the
 * two Open methods creates the object and records the file path. GetProperty, SetProperty, the
 * bulk getters and the delete methods then reach property sets through that object, and Save and
 * Close act on it last. Enum keys are translated by GetStandartPropParam into a set selector and a
 * property ID, while string keys go to the "Custom" set. Failures come back as empty strings, null
 * lists or false rather than as exceptions.
 */
using AlleVia.Common.Streams;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
namespace AlleVia.SMAP.Base.Unicad
{
    public class SEFileProperties
    {
        /// <summary>
        /// Path actually opened, which is the downloaded local path when a download was requested.
        /// GetProperty and SetProperty check its extension for "MechanicalModeling" properties, and
        /// Close resets it to empty.
        /// </summary>
        string sFilePath = "";

        /// <summary>
        /// Late-bound COM object created by the Open methods. It is null before opening and after
        /// Close, and every other member reaches property sets through it.
        /// </summary>
        dynamic oPropSets;
        /// <summary>
        /// Writes pending changes through the COM object; SetProperty and the delete methods never
        /// call this themselves. Does nothing when no property sets are open.
        /// </summary>
        public void Save()
        {
            if (oPropSets!=null)
                oPropSets.Save();
        }

        public void Close()
        {
            if (oPropSets != null)
            {
                try
                {
                    // Reads Count inside a try that swallows any failure, so an unusable COM
                    // object still reaches the release and reset below.
                    int iSize = oPropSets.Count;
                }
                catch (Exception)
                {

                }

                General.ReleaseComObject( oPropSets);
                oPropSets = null;
                sFilePath = "";
            }

        }

        /// <summary>
        /// Maps a FILE_ID, CAD_ID or UNICAD_SPECIAL_PROPS value to a property set (index or name)
        /// and a property ID. Values of other types, or enum members without a case, leave both ref
        /// arguments unchanged, so callers must pass initialised defaults.
        /// </summary>
        public static void GetStandartPropParam(dynamic PropertyType, ref string sParam1, ref int Param2)
        {

            // Dispatches on the runtime type of the boxed enum, so an int or a string with the
            // same value matches no branch.
            if (PropertyType.GetType().Equals(typeof(FILE_ID)))
            {
                switch ((FILE_ID)PropertyType)
                {
                    case FILE_ID.siFileName:
                        // A numeric string selects a property set by index through
                        // Information.IsNumeric in the callers; a non-numeric string selects a set
                        // by name.
                        sParam1 = "0";
                        Param2 = 4;
                        break;

                    case FILE_ID.siFileSummArchitectName:
                        sParam1 = "2";
                        Param2 = 2;
                        break;
    
                    case FILE_ID.AUTHOR:
                        sParam1 = "0";
                        Param2 = 6;
                        break;

                    case FILE_ID.siFileSummCreatorName:
                        sParam1 = "2";
                        Param2 = 15;
                        break;

                    case FILE_ID.siFileSummKeywords:
                        sParam1 = "0";
                        Param2 = 5;
                        break;
                    case FILE_ID.siFileSummProducer:
                        sParam1 = "2";
                        Param2 = 14;
                        break;

                    case FILE_ID.siFileSummSubject:
                        sParam1 = "0";
                        Param2 = 3;
                        break;
             
                    case FILE_ID.siFileSummTitle:
                        sParam1 = "0";
                        Param2 = 2;
                        break;

                }
            }
            else if (PropertyType.GetType().Equals(typeof(CAD_ID)))
            {
                switch ((CAD_ID)PropertyType)
                {
                    case CAD_ID.siCADCertifiedModelingName:
                        // Callers act on this set only when sFilePath ends in PAR, PSM or PWD; for
                        // other files the read returns "" and the write reports success without
                        // writing.
                        sParam1 = "MechanicalModeling";
                        Param2 = 3;
                        break;
                    case CAD_ID.CID_PART_NUM1:
                        sParam1 = "ProjectInformation";
                        Param2 = 2;
                        break;

                    case CAD_ID.siCADBillOfMaterialsDescription:
                        sParam1 = "ProjectInformation";
                        Param2 = 4;
                        break;
                    case CAD_ID.siCADSummaryInformationComments:
                        sParam1 = "ProjectInformation";
                        Param2 = 3;
                        break;

                }

            }
            else if (PropertyType.GetType().Equals(typeof(UNICAD_SPECIAL_PROPS)))
            {
                switch ((UNICAD_SPECIAL_PROPS)PropertyType)
                {
                    case UNICAD_SPECIAL_PROPS.siCabinetColor:
                        sParam1 = "1";
                        Param2 = 7;
                        break;
                    case UNICAD_SPECIAL_PROPS.siCustomerPartNumber:
                        sParam1 = "2";
                        Param2 = 3;
                        break;

                    case UNICAD_SPECIAL_PROPS.siPartApprovalDate:
                        sParam1 = "1";
                        Param2 = 9;
                        break;

                    case UNICAD_SPECIAL_PROPS.siSpecialPartInstructions:
                        sParam1 = "1";
                        Param2 = 14;
                        break;

                }
            }


        }


        /// <summary>
        /// Returns every entry of the "Custom" set in index order, or null if the set itself cannot
        /// be reached, for example when nothing is open.
        /// </summary>
        public List<CADProperty> GetAllCustomProperties()
        {
            dynamic propType = null;
            dynamic itemp = null;
            try
            {
                List<CADProperty> lstProperties = null;
                propType = oPropSets.Item("Custom");
                lstProperties = new List<CADProperty>();
                int iCount = propType.Count;
                // Walks indexes 0 to Count-1, so a set with Count 0 yields an empty list rather
                // than null.
                for (int i = 0; i <= iCount - 1; i++)
                {
                    try
                    {
                        itemp = propType.Item(i);
                        // EnumNumber keeps the raw loop index, so if item 2 of 5 fails and is
                        // skipped, the list holds numbers 0, 1, 3 and 4.
                        CADProperty oProperty = new CADProperty() { PropClass = (int)AlleVia.SMAP.Base.CAD_PropClass.CAD_PRCLS_USER, Name = itemp.Name, EnumNumber = i, Value = Convert.ToString(itemp.Value) };

                        lstProperties.Add(oProperty);

                    }
                    catch (Exception)
                    {
                        // The finally block still runs on continue, so the item reference is
                        // released before the next index.
                        continue;
                    }
                    finally
                    {
                        General.ReleaseComObject( itemp);
                    }
                }
                return lstProperties;

            }
            catch
            {
                return null;
            }
            finally
            {
                General.ReleaseComObject(propType);

            }
        }

        /// <summary>
        /// Builds the fixed standard and extra lists by casting loop counters to the enums and
        /// reading each value through GetProperty. Name stays empty and EnumNumber carries the enum
        /// value.
        /// </summary>
        public List<CADProperty> GetAllStdProperties()
        {

            List<CADProperty> lstProperties = null;
            CADProperty oProperty = null;



            try
            {
                lstProperties = new List<CADProperty>();
                // Reads FILE_ID values 1 to 8. A value with no case in GetStandartPropParam leaves
                // the set name empty, and GetProperty then returns "" for it unless the lookup
                // succeeds.
                for (int i = 1; i <= 8; i++)
                {
                    oProperty = new CADProperty() { Name = "", PropClass = (int)AlleVia.SMAP.Base.CAD_PropClass.CAD_PRCLS_STANDART, EnumNumber = i, Value = (string)GetProperty((FILE_ID)i) };
                    lstProperties.Add(oProperty);
                }
                // Reads CAD_ID values from 1 up to SolidEdge.CAD_ID_MAX - 1, so CAD_ID_MAX itself
                // is excluded.
                for (int i = 1; i <= SolidEdge.CAD_ID_MAX - 1; i++)
                {
                    oProperty = new CADProperty() { Name = "", PropClass = (int)AlleVia.SMAP.Base.CAD_PropClass.CAD_PRCLS_EXTRA, EnumNumber = i, Value = (string)GetProperty((CAD_ID)i) };
                    lstProperties.Add(oProperty);
                }
            }
            catch (Exception)
            {
                // GetProperty catches its own errors and returns "", so this branch is reached
                // only when something outside that call throws.
                return null;
            }


            return lstProperties;


        }



        /// <summary>
        /// A string key is looked up by name in "Custom". Any other key is mapped through
        /// GetStandartPropParam and read by property ID. A missing property or any failure,
        /// including a null key, yields "".
        /// </summary>
        public string GetProperty(dynamic PropertyName)
        {
            string sParam1 = "";
            int iParam2 = 0;

            dynamic PropSet = null;
            dynamic prop = null;

            try
            {

                if (PropertyName.GetType().Equals(typeof(string)))
                {
                    PropSet = oPropSets.Item("Custom");
                    prop = PropSet.Item(Convert.ToString(PropertyName));
                }
                else
                {
                    GetStandartPropParam(PropertyName, ref sParam1, ref iParam2);
                    // The extension test has no leading dot, so "part.par" and "XPAR" both pass,
                    // while "part.asm" returns "" without touching the COM object.
                    if (sParam1 == "MechanicalModeling")
                        if ((!sFilePath.ToUpper().EndsWith("PAR")) && (!sFilePath.ToUpper().EndsWith("PSM"))
                        && (!sFilePath.ToUpper().EndsWith("PWD")))
                            return "";

                    if (Information.IsNumeric(sParam1))
                    {
                        PropSet = oPropSets.Item(Convert.ToInt32(sParam1));
                        prop = PropSet.PropertyByID(Convert.ToInt32(iParam2));
                    }
                    else
                    {
                        PropSet = oPropSets.Item(sParam1);
                        prop = PropSet.PropertyByID(Convert.ToInt32(iParam2));
                    }
                }
                if (prop != null)
                    return Convert.ToString(prop.Value);
                return "";

            }
            catch
            {
                return "";
            }
            finally
            {
                // prop is released before PropSet. Both may still be null when an earlier step
                // failed.
                General.ReleaseComObject( prop);
                General.ReleaseComObject( PropSet);
            }





        }

        /// <summary>
        /// Creates a new COM object, optionally swaps the path for a downloaded local copy, and
        /// opens it. It returns false for an empty path, but the newly created object stays
        /// assigned until Close.
        /// </summary>
        public bool OpenPropertySetsForReading(string sFile,bool DownloadForRead=true)
        {
            try
            {
                oPropSets = Microsoft.VisualBasic.Interaction.CreateObject("SolidEdge.FileProperties", "");
                if (sFile.Length > 0)
                {
                    if (DownloadForRead)
                        sFile = FileServer.DownloadForRead(sFile);
                    sFilePath = sFile;
                    // For assembly files, member names are queried first. When a positive count is
                    // reported, the name at array index 1 is appended after "!" so that member is
                    // opened instead of the plain file.
                    if (sFile.ToUpper().EndsWith(".ASM"))
                    {
                        int NumOfMembers=0;
                        Array Members= Array.CreateInstance(typeof(string), 1);
                        oPropSets.GetFamilyOfAssemblyMemberNames(sFile, NumOfMembers, Members);
                        if(NumOfMembers>0)
                            sFile += "!" + Members.GetValue(1)?.ToString();
                    }


                    // This flag is the only difference from the Open call in
                    // OpenPropertySetsForWriting, which passes false.
                    oPropSets.Open(sFile,  true);
                    return true;
                }

                return false;
            }
            catch (Exception)
            {
                // Close releases the object created above and clears sFilePath, so a failed open
                // leaves the instance closed. A null sFile also ends here.
                Close();
                return false;
            }

        }



        /// <summary>
        /// Mirrors OpenPropertySetsForReading, but downloads for edit and passes false to Open.
        /// Writes made afterwards persist only after Save.
        /// </summary>
        public bool OpenPropertySetsForWriting(string sFile,bool DownloadForEdit=true)
        {
            try
            {
                oPropSets = Microsoft.VisualBasic.Interaction.CreateObject("SolidEdge.FileProperties", "");
                if (sFile.Length > 0)
                {
                    if(DownloadForEdit)
                        sFile = FileServer.DownloadForEdit(sFile);
                    sFilePath = sFile;
                    if (sFile.ToUpper().EndsWith(".ASM"))
                    {
                        int NumOfMembers = 0;
                        Array Members = Array.CreateInstance(typeof(string), 1);
                        oPropSets.GetFamilyOfAssemblyMemberNames(sFile, NumOfMembers, Members);
                        if (NumOfMembers > 0)
                            sFile += "!" + Members.GetValue(1)?.ToString();
                    }

                    oPropSets.Open(sFile, false);
                    return true;
                }

                return false;
            }
            catch (Exception)
            {
                Close();
                return false;
            }
        }

              
        /// <summary>
        /// Returns true without touching the file when Value is null. String keys update an
        /// existing custom property or add a new one. Enum keys write by property ID and return
        /// false when that ID is not found.
        /// </summary>
        public bool SetProperty(dynamic PropertyName, dynamic Value)
        {
            string sParam1 = "";
            int iParam2 = 0;

            dynamic PropSet = null;
            dynamic prop = null;
            if (Value == null)
                return true;
            try
            {


                if (PropertyName.GetType().Equals(typeof(string)))
                {
                    PropSet = oPropSets.Item("Custom");
                    // A failed lookup by name is swallowed so that prop stays null and the
                    // property is added below instead.
                    try
                    {
                        prop = PropSet.Item(Convert.ToString(PropertyName));
                    }
                    catch(Exception)
                    {
                    }

                    if (prop != null)
                        prop.Value = Value;
                    else
                        prop = PropSet.Add(Convert.ToString(PropertyName), Value);
                    // The object returned by Add is assigned to prop so that the finally block
                    // releases it.
                    return true;
                }


                GetStandartPropParam(PropertyName, ref sParam1, ref iParam2);
                // Same extension gate as GetProperty, but here a skipped write is reported as
                // success.
                if (sParam1 == "MechanicalModeling")
                    if ((!sFilePath.ToUpper().EndsWith("PAR")) && (!sFilePath.ToUpper().EndsWith("PSM"))
                    && (!sFilePath.ToUpper().EndsWith("PWD")))
                        return true;

                if (Information.IsNumeric(sParam1))
                {
                    PropSet = oPropSets.Item(Convert.ToInt32(sParam1));
                    prop = PropSet.PropertyByID(Convert.ToInt32(iParam2));
                }
                else
                {
                    PropSet = oPropSets.Item(sParam1);
                    prop = PropSet.PropertyByID(Convert.ToInt32(iParam2));
                }
                if (prop != null)
                {
                    prop.Value = Value;
                    return true;
                }
                return false;

            }
            catch
            {

                return false;
            }
            finally
            {
                General.ReleaseComObject( prop);
                General.ReleaseComObject( PropSet);
            }





        }

        /// <summary>
        /// Deletes the custom property at the given index. An out-of-range index or a closed object
        /// ends silently with no indication of failure.
        /// </summary>
        public void DelCustomProperty(int index)
        {
            dynamic PropSet = null;
            dynamic prop = null;
            try
            {
                PropSet = oPropSets.Item("Custom");
                prop = PropSet.Item(index);
                prop.Delete();
            }
            catch
            {
                return;
            }
            finally
            {
                General.ReleaseComObject( prop);
                General.ReleaseComObject( PropSet);
            }

        }


        /// <summary>
        /// Same as the index overload, but finds the property by name. A missing name is ignored
        /// without any error.
        /// </summary>
        public void DelCustomProperty(string PropertyName)
        {
            dynamic PropSet = null;
            dynamic prop = null;

            try
            {
                PropSet = oPropSets.Item("Custom");
                prop = PropSet.Item(Convert.ToString(PropertyName));
                prop.Delete();
            }
            catch
            {
                return;
            }
            finally
            {
                General.ReleaseComObject( prop);
                General.ReleaseComObject( PropSet);
            }
        }



    }





} //NameSpace
