using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using SolidEdge.Assembly.Interop;
using SolidEdge.Part.Interop;
using SolidEdge.Framework.Interop;
using AlleVia.Common.Streams;


namespace AlleVia.SMAP.Base.Unicad
{
  public partial class SolidEdge
  {

    #region ... PropertiesToPropMan ...

    /// <summary>
    /// Fills pm from an open document or occurrence; for an occurrence its document is used.
    /// </summary>
    public bool ReadAllPropsToPropMan(ref Base.I_PropMan pm, object oDocOrOcc, bool bOnlySupported)
    {
      if (oDocOrOcc == null)
        return false;

      PropertySets oAllPropSets = null;
      object vDoc = null;
      bool bScreenUpdate = false;
      string strLogMessage = "";
      try
      {
        AlleVia.Common.Streams.CAD_ID eCadID;
        AlleVia.Common.Streams.FILE_ID eFileID;
        List<CADProperty> clsPropList = new List<CADProperty>();
        string sFileExt;

        vDoc = SEObjectFunctions.GetObjectDocument(oDocOrOcc);
        bScreenUpdate = oApp.ScreenUpdating;
        sFileExt = GetDocumentExtension(vDoc);

        if (!locDocPropertyReadSupport1(vDoc, ref strLogMessage, ref oAllPropSets, oDocOrOcc is Occurrence))
          return false;

        //Store the STD props
        clsPropList = locGetAllStdProperties(oAllPropSets);
        //store the custom properties
        clsPropList.AddRange(locGetAllCustomProperties(oAllPropSets));

        if (clsPropList == null)
          return false;
        foreach (var item in clsPropList)
        {
          // PropClass 300 is standard, 350 CAD and 400 custom; other classes are ignored.
          switch ((short)item.PropClass)
          {
            case 300:
              eFileID = (FILE_ID)item.EnumNumber;
              pm.NewStd(eFileID, (string)item.Value);
              break;
            case 350:
              eCadID = (CAD_ID)item.EnumNumber;
              // CAD property 1 is not taken over for DFT, ASM and SMP files.
              if (!(item.EnumNumber == 1 && (sFileExt == "DFT" || sFileExt == "ASM" || sFileExt == "SMP")))
              {
                pm.NewCad(eCadID, (string)item.Value);
              }
              break;
            case 400:
              if ((!String.IsNullOrEmpty(item.Name)) && (item.Value != null))
                pm.NewCustom(item.Name, (string)item.Value);
              break;
          }
        }

        if (bOnlySupported == false)
        {
          //PropMan should now be complete. Let's check if we also need to fill the format-data.
          try
          {
            pm.Format = locGetStdProperty(oAllPropSets, 3, 3);

          }
          catch (Exception)
          {
            pm.Format = "";
          }
        }

        return true;
      }
      catch (Exception)
      {
        return false;
      }
      finally
      {
        // Runs even on early return, so screen updating and the log message are always restored
        // and written.
        locDocPropertyReadSupport2(vDoc, bScreenUpdate, strLogMessage);
        if (oAllPropSets != null)
          AlleVia.SMAP.Base.General.ReleaseComObject(oAllPropSets);
      }
    }

    #endregion

    #region ... PropertyToPropMan ...


    /// <summary>
    /// A missing Custom set or property is ignored; the delete then does nothing.
    /// </summary>
    private void locDelCustomProperty(PropertySets oPropSets, string PropertyName)
    {
      Properties oProps = null;
      global::SolidEdge.Framework.Interop.Property oProp = null;
      try
      {
        oProps = oPropSets.Item("Custom");
        oProp = oProps.Item(PropertyName);
        oProp.Delete();
        return;
      }
      catch (Exception)
      {
        return; 
      }
      finally
      {
        if (oProps != null)
          AlleVia.SMAP.Base.General.ReleaseComObject(oProps);
        if (oProp != null)
          AlleVia.SMAP.Base.General.ReleaseComObject(oProp);
      }
    }

    #endregion

    #region ... "directly" read & write file properties ...

    /// <summary>
    /// Get all known standard properties (without familytable properties)
    /// </summary>
    public List<CADProperty> GetAllStandardProperties(string sFileName)
    {
      SEFileProperties oStdProps = new SEFileProperties();
      try
      {
        // A null sFileName throws here and the catch returns null.
        if (sFileName.Length > 0)
        {
          oStdProps.OpenPropertySetsForReading(sFileName);
          return oStdProps.GetAllStdProperties();
        }
        else
          return null;
      }
      catch (Exception)
      {
        return null;
      }
      finally
      {
        if (oStdProps != null)
          oStdProps.Close();
      }
    }

    /// <summary>
    /// Get one defined property of a file. Familytable properties are not handled by this fuction.
    /// </summary>
    public string GetProperty(string sFileName, object PropertyName, bool DownloadForRead = true)
    {
      SEFileProperties oStdProps = new SEFileProperties();
      try
      {
        if (sFileName.Length > 0)
        {
          oStdProps.OpenPropertySetsForReading(sFileName, DownloadForRead);
          return oStdProps.GetProperty(PropertyName);
        }
        else
          return "";
      }
      catch (Exception)
      {
        return "";
      }
      finally
      {
        if (oStdProps != null)
          oStdProps.Close();
      }
    }

    /// <summary>
    /// Get all properties (Std, CAD, Custom) from file
    /// </summary>
    public List<CADProperty> GetAllProperties(string sFileName)
    {
      List<CADProperty> allProps = null;
      SEFileProperties oUcProps = new SEFileProperties();
      try
      {
        allProps = new List<CADProperty>();
        if (sFileName.Length > 0)
        {
          oUcProps.OpenPropertySetsForReading(sFileName);
          allProps = oUcProps.GetAllStdProperties();
          allProps.AddRange(oUcProps.GetAllCustomProperties());
        }
        return allProps;
      }
      catch (Exception)
      {
        return null;
      }
      finally
      {
        if (oUcProps != null)
          oUcProps.Close();
      }
    }

    /// <summary>
    /// Get all custom properties from file
    /// </summary>
    public List<CADProperty> GetAllCustomProperties(string sFileName)
    {
      List<CADProperty> allProps = null;
      SEFileProperties oUcProps = new SEFileProperties();
      try
      {
        allProps = new List<CADProperty>();
        if (sFileName.Length > 0)
        {
          oUcProps.OpenPropertySetsForReading(sFileName);
          return oUcProps.GetAllCustomProperties();
        }
        return allProps;
      }
      catch (Exception)
      {
        return null;
      }
      finally
      {
        if (oUcProps != null)
          oUcProps.Close();
      }
    }

    /// <summary>
    /// Set std or custom properties "directly" -> not via propman for many common file mass editings
    /// </summary>
    public bool SetProperty(string sFileName, object PropertyName, object Value, bool DownloadForEdit = true)
    {
      bool bRet = false;
      SEFileProperties oStdProps = new SEFileProperties();
      try
      {
        if (sFileName.Length > 0)
        {
          oStdProps.OpenPropertySetsForWriting(sFileName, DownloadForEdit);
          // The file is only written when the value actually differs; an unchanged value returns
          // false and is not saved.
          if (oStdProps.GetProperty(PropertyName) != Convert.ToString(Value))
          {
            bRet= oStdProps.SetProperty(PropertyName, Value);
            if (bRet)
            {
              oStdProps.Save();
            }
            return bRet;
          }
          return bRet;
        }
        return false;
      }
      catch (Exception)
      {
        return false;
      }
      finally
      {
        if (oStdProps != null)
          oStdProps.Close();
        // Upload runs even when nothing was written or an error occurred.
        if (DownloadForEdit == true)
          AlleVia.SMAP.Base.FileServer.UploadAfterEdit(sFileName);
      }
    }

    /// <summary>
    /// Records the locale id as the document's creation locale (ExtendedSummaryInformation,
    /// property 9): in the file when a name is given, else in the active document.
    /// </summary>
    public bool SetLocale(string sFileName, int ID)
    {
      PropertySets oPropSets = null;
      try
      {
        if (string.IsNullOrEmpty(sFileName))
          oPropSets = (PropertySets)((SolidEdgeDocument)ActiveDocument).Properties;
        else
        {
          oPropSets = (PropertySets)Interaction.CreateObject("SolidEdge.FileProperties", "");
          ((dynamic)oPropSets).Open(sFileName, false);
        }
        locSetStdProperty(oPropSets, "ExtendedSummaryInformation", 9, ID);
        oPropSets.Save();
        return true;
      }
      catch (Exception)
      {
        return false;
      }
      finally
      {
        if (oPropSets != null) AlleVia.SMAP.Base.General.ReleaseComObject(oPropSets);
      }
    }

    /// <summary>
    /// Del one custom properties (which really is there)
    /// </summary>
    public void DelCustomProperty(string sFileName, string PropertyName)
    {
      SEFileProperties oStdProps = new SEFileProperties();
      try
      {
        if (sFileName.Length > 0)
        {
          oStdProps.OpenPropertySetsForWriting(sFileName);
          // An empty value counts as missing, so a custom property whose value is empty is not
          // deleted.
          if (oStdProps.GetProperty(PropertyName).Length == 0)//Property doesn't exist -> return
          {
            return;
          }
          oStdProps.DelCustomProperty(PropertyName);
          oStdProps.Save();
        }
        return;
      }
      catch (Exception)
      {
        return;
      }
      finally
      {
        if (oStdProps != null)
          oStdProps.Close();
        // Uploads unconditionally, including when nothing was changed.
        AlleVia.SMAP.Base.FileServer.UploadAfterEdit(sFileName);
      }
    }


    /// <summary>
    /// Save a complete format of a I_PropMan into a file.
    /// If the file does not contain the prop, it is added. 
    /// </summary>
    public bool WritePropManToFile(string sFileName, Base.I_PropMan oPropMan, bool bOverWrite)
    {
      AlleVia.Common.Streams.FILE_ID eStd = (AlleVia.Common.Streams.FILE_ID)0;
      string sVal = null;
      SEFileProperties oUcProps = new SEFileProperties();

      try
      {
        if (!oUcProps.OpenPropertySetsForWriting(sFileName))
        {
          return false;
        }

        //Standard src_props can't be deleted, so just overwrite what is there.
        for (int i = 1; i <= 8; i++)
        {
          eStd = (AlleVia.Common.Streams.FILE_ID)i;
          try
          {
            sVal = oPropMan.GetStd(eStd);
            if (sVal != null)
            {
              oUcProps.SetProperty(eStd, sVal);
            }
          }
          catch
          {
          }
        }

        AlleVia.Common.Streams.CAD_ID eCAD = AlleVia.Common.Streams.CAD_ID.CID_NONE;
        // CAD IDs run from 1 up to one below GetCadIDMaximum.
        for (int i = 1; i <= GetCadIDMaximum() - 1; i++)
        {
          eCAD = (AlleVia.Common.Streams.CAD_ID)i;
          try
          {
            sVal = oPropMan.GetCad(eCAD);
            if (sVal != null)
            {
              oUcProps.SetProperty(eCAD, sVal);
            }
          }
          catch
          {
          }
        }


        string teststring1 = "";

        //dictionary for storing names of properties with uppercase letters for faster comparison later
        Dictionary<string, byte> dic_all_propnames_in_oPropMan = new Dictionary<string, byte>();


        foreach (PropValTwin pvt in (System.Collections.IEnumerable)oPropMan)
        {
          if (oPropMan.GetPropDef(pvt.Id_prop).SmapType == PROP_CLASS.CUSTOM)
          {
            // Dictionary.Add throws on a custom name that repeats ignoring case, which aborts the
            // whole write and returns false before saving.
            dic_all_propnames_in_oPropMan.Add(pvt.Name.ToUpper(), 0);
            teststring1 = oUcProps.GetProperty(pvt.Name);
            if (String.IsNullOrEmpty(teststring1))
            {
              //src_prop doesn't exist -> write it
              oUcProps.SetProperty(pvt.Name, pvt.strVal);
            }
            else if (teststring1 != pvt.strVal)
            {
              oUcProps.SetProperty(pvt.Name, pvt.strVal);
            }
          }
        }

        // With bOverWrite, custom properties absent from oPropMan are removed; names are compared
        // ignoring case.
        if (bOverWrite == true)
        {
          //Delete all custom properties, because these are missing in the new prop_UC
          foreach (var item in oUcProps.GetAllCustomProperties())
          {
            // ** Does this src_prop also exist in the new oPropMan? If not, delete it.
            if (!dic_all_propnames_in_oPropMan.ContainsKey(item.Name.ToUpper()))
            {
              //src_prop does not exist in the new (valid for this document) list of props any longer. Delete 
              oUcProps.DelCustomProperty(item.Name);
            }
          }
        }

        if (oPropMan.Format != null)
        {
          oUcProps.SetProperty(UNICAD_SPECIAL_PROPS.UNICAD_FORMAT, oPropMan.Format);
        }

        //Save (ok, maybe the document isn't always altered, but try it)
        oUcProps.Save();
        return true;
      }
      catch (Exception)
      {
        return false;
      }
      finally
      {
        if (oUcProps != null)
        {
          oUcProps.Close();
          // Upload happens even when opening for writing failed.
          AlleVia.SMAP.Base.FileServer.UploadAfterEdit(sFileName);
        }
      }
    }

    /// <summary>
    /// Load all file props into I_PropMan.
    /// </summary>
    public bool ReadAllPropsToPropMan(ref Base.I_PropMan pm, string sFile, bool bOnlySupported)
    {

      SEFileProperties oUcProps = new SEFileProperties();
      try
      {
        AlleVia.Common.Streams.CAD_ID eCadID;
        AlleVia.Common.Streams.FILE_ID eFileID;

        // Extension is read before the empty-name check; a null sFile throws here and returns
        // false.
        string sFileExtension = AlleVia.SMAP.Base.FileServer.GetExtensionName(sFile).ToUpper();

        List<CADProperty> clsPropList = new List<CADProperty>();

        if (string.IsNullOrEmpty(sFile))
          return false;

        if (!oUcProps.OpenPropertySetsForReading(sFile))
          return false;

        //Store the STD props
        clsPropList = oUcProps.GetAllStdProperties();
        //store the custom properties
        clsPropList.AddRange(oUcProps.GetAllCustomProperties());

        // A file with no properties at all counts as a failed read.
        if (clsPropList == null || clsPropList.Count == 0)
          return false;
        foreach (var item in clsPropList)
        {
          switch ((short)item.PropClass)
          {
            case 300:
              eFileID = (FILE_ID)item.EnumNumber;
              pm.NewStd(eFileID, (string)item.Value);
              break;
            case 350:
              eCadID = (CAD_ID)item.EnumNumber;
              if (!(item.EnumNumber == 1 && (sFileExtension == "DFT" || sFileExtension == "ASM" || sFileExtension == "SMP")))
              {
                pm.NewCad(eCadID, (string)item.Value);
              }
              break;
            case 400:
              if ((!String.IsNullOrEmpty(item.Name)) && (item.Value != null))
                pm.NewCustom(item.Name, (string)item.Value);
              break;
          }
        }

        if (bOnlySupported == false)
        {
          //PropMan should now be complete. Let's check if we also need to fill the format-data.
          try
          {
            pm.Format = oUcProps.GetProperty(UNICAD_SPECIAL_PROPS.UNICAD_FORMAT);
          }
          catch (Exception)
          {
            pm.Format = "";
          }
        }

        return true;
      }
      catch (Exception)
      {
        return false;
      }
      finally
      {
        if (oUcProps != null)
          oUcProps.Close();
      }
    }

    #endregion

    #region ... file analysing ...



    /// <summary>
    /// Get a file name without Family Table number. If the file named is handed over,
    /// which is not a FT-member, the file name is just returned including the path. 
    /// </summary>
    public string GetFileNameWithoutFamily(string sFileName)
    {
      // Treats the text after the last dot as the extension; a "!" there marks a family member.
      // E.g. "a.par!2" gives "a.par". With no dot the whole name is searched.
      if (sFileName == null)
        return "";

      //Will be 0 if not existing
      int iFamilyStart = 0;
      int iDot = 0;

      iDot = Strings.InStrRev(sFileName, ".");

      iFamilyStart = Strings.InStr(1, Strings.Right(sFileName, Strings.Len(sFileName) - iDot), "!");
      if (iFamilyStart == 0) //Is no FT file
      {
        //return the file name unchanged
        return sFileName;
      }
      else //Is a part of a FT -> extract part file name
        return Strings.Left(sFileName, iDot) + Strings.Mid(sFileName, iDot + 1, iFamilyStart - 1);
    }

    #endregion
  }
}
