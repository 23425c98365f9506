/*
 * Provides helpers shared by the Solid Edge adapter. They map environment names to
 * UNICAD_ENVIRONMENTS, attach to or start the application held in oApp, and save and restore
 * status-bar text. They also build assembly references and face-style indexes from document
 * objects. Most helpers catch their own exceptions and report failure as an empty string, null,
 * zero or false. The application helpers raise NoCADApplication when no instance can be obtained.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using SolidEdge.RevisionManager.Interop;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base;
using AlleVia.Common.Streams;

namespace AlleVia.SMAP.Base.Unicad
{
  public partial class SolidEdge
  {

    #region #### my Application level functions ####

    #region ... environment analysing functions ...

    private UNICAD_ENVIRONMENTS locGetEnviromentFromName(string sEnvName)
    {
      // Matching is case-insensitive through ToUpper, and DM-prefixed names map to the same
      // environment as the plain ones, e.g. "dmPart" gives ucPart. Unlisted names give ucUnknown;
      // a null name throws, since nothing here catches it.
      switch (sEnvName.ToUpper())
      {
        case "PART":
        case "DMPART":
          return UNICAD_ENVIRONMENTS.ucPart;
        case "PROFILE":
        case "PROFILEREVOLVED":
          return UNICAD_ENVIRONMENTS.ucProfile;
        case "LAYOUTINPART":
          return UNICAD_ENVIRONMENTS.ucLayoutInPart;
        case "ASSEMBLY":
        case "DMASSEMBLY":
          return UNICAD_ENVIRONMENTS.ucAssembly;
        case "DETAIL":
        case "DMDETAIL":
          return UNICAD_ENVIRONMENTS.ucDetail;
        case "SHEETMETAL":
        case "DMSHEETMETAL":
          return UNICAD_ENVIRONMENTS.ucSheetMetal;
        case "WELDMENT":
        case "DMWELDMENT":
          return UNICAD_ENVIRONMENTS.ucWeldment;
        case "TUBING":
          return UNICAD_ENVIRONMENTS.ucTubing;
        case "EXPLODE":
          return UNICAD_ENVIRONMENTS.ucExplode;
        case "STUDIO":
          return UNICAD_ENVIRONMENTS.ucStudio;
        case "MOTION":
          return UNICAD_ENVIRONMENTS.ucMotion;
        case "FRAME":
          return UNICAD_ENVIRONMENTS.ucFrameGenerator;
        default:
          return UNICAD_ENVIRONMENTS.ucUnknown;
      }
    }
    #endregion

    private UNICAD_ENVIRONMENTS locGetEnvironmentType(object oCOMEnvironment)
    {
      // Throws InvalidCastException if the object is not a Framework Environment.
      return locGetEnviromentFromName(((global::SolidEdge.Framework.Interop.Environment)oCOMEnvironment).Name);
    }

    /// <summary>
    /// Turns a reference key into a hex string with two digits per element, e.g. {10, 255} gives
    /// "0AFF". An empty array or any failure gives an empty string.
    /// </summary>
    private string locGetOccurrenceRefKey(Array aRefKey)
    {
      try
      {
        if (aRefKey.Length > 0)
        {
          System.Text.StringBuilder sb = new System.Text.StringBuilder(aRefKey.Length);
          string sHexVal = "";
          for (int iPos = 0; iPos <= aRefKey.Length - 1; iPos++)
          {
            sHexVal = Conversion.Hex(aRefKey.GetValue(iPos));
            if (sHexVal.Length == 1)
              sHexVal = "0" + sHexVal;
            sb.Append(sHexVal);
          }
          return sb.ToString();
        }
        else
          return "";
      }
      catch (Exception)
      {
        return "";
      }

    }


    /// <summary>
    /// Returns the decoded text only if it parses as XML; otherwise the input is returned
    /// unchanged.
    /// </summary>
    private string locGetDecodedXML(string sXML)
    {
      string decodedXML = null;
      decodedXML = Utils.DecodeText(sXML);
      // Create an XML document object.
      XmlDocument xmlDoc = new XmlDocument();
      try
      {
        // Load the XML document from the decoded text.
        xmlDoc.LoadXml(decodedXML);
        return decodedXML;
      }
      catch (Exception)
      {
        return sXML;
      }
    }

    private int locConvertColor(UNICAD_COLORS Color)
    {
      return (int)Color;
    }

    /// <summary>
    /// Appends the text of each status-bar part in order by making each part active in turn, then
    /// restores the previously active part. locPutSBContent can then write the texts back by
    /// position.
    /// </summary>
    private void locGetSBContent(ref Collection cText)
    {
      int i = 0;
      int iActivePart = 0;

      if(oApp!=null)
      {
        iActivePart = oApp.ActiveStatusBarPart;
        for(i = 1; i <= oApp.StatusBarPartCount;i++)
        {
          oApp.ActiveStatusBarPart = i;
          cText.Add(oApp.StatusBar, null, null, null);
        }
        oApp.ActiveStatusBarPart = iActivePart;
      }
    }


    private void locPutSBContent(Collection cText)
    {
      int i = 0;
      int iActivePart = 0;

      if (oApp != null)
      {
        iActivePart = oApp.ActiveStatusBarPart;
        // Collection items are 1-based, so item i goes back into part i.
        for (i = 1; i <= cText.Count;i++)
        {
          oApp.ActiveStatusBarPart = i;
          oApp.StatusBar = Convert.ToString(cText[i]);
        }
        oApp.ActiveStatusBarPart = iActivePart;
      }
    }

    /// <summary>
    /// Attaches to a running application only when oApp is empty; ErrEvent decides whether a
    /// failure raises NoCADApplication.
    /// </summary>
    private bool locGetApplication(bool ErrEvent = true)
    {
      bool bRetOK = false;
      try
      {
        if (oApp == null)
          oApp = (global::SolidEdge.Framework.Interop.Application)Interaction.GetObject(Class: "SolidEdge.Application");
        if (oApp == null)
        {
          bRetOK = false;
          if (ErrEvent)
          {
            NoCADApplication?.Invoke();
          }
        }
        else
        {
          bRetOK = true;
        }

      }
      catch (Exception)
      {
        bRetOK = false;
        if (ErrEvent)
        {
          NoCADApplication?.Invoke();
        }
      }
      return bRetOK;
    }

    /// <summary>
    /// Starts a new application when oApp is empty and makes it visible; unlike locGetApplication,
    /// every failure raises NoCADApplication.
    /// </summary>
    private bool locCreateApplication()
    {
      bool bRetOK = false;
      try
      {
        if (oApp == null)
        {
          oApp = (global::SolidEdge.Framework.Interop.Application)Microsoft.VisualBasic.Interaction.CreateObject("SolidEdge.Application");
        }
        if (oApp == null)
        {
          bRetOK = false;
          NoCADApplication?.Invoke();
        }
        else
        {
          oApp.Visible = true;
          bRetOK = true;
          bRetOK = true;
          return bRetOK;
        }
      }
      catch (Exception)
      {
        bRetOK = false;
        NoCADApplication?.Invoke();
      }
      return bRetOK;
    }

    /// <summary>
    /// cObjectPath holds the target object at 1, occurrences at 2 to Count-1 applied in that order,
    /// and the assembly document last. Each occurrence wraps the reference built so far, e.g. four
    /// items give CreateReference(item 3, CreateReference(item 2, item 1)). Fewer than three items
    /// gives null.
    /// </summary>
    private global::SolidEdge.Framework.Interop.Reference locCreateReferenceFromObjPath(Collection cObjectPath)
    {
      try
      {
        if (cObjectPath.Count <= 2)
          return null;

        object oRef = null;
        global::SolidEdge.Assembly.Interop.AssemblyDocument oAsmDoc = (global::SolidEdge.Assembly.Interop.AssemblyDocument)cObjectPath[cObjectPath.Count];
        if (cObjectPath.Count > 2)
          oRef = oAsmDoc.CreateReference((global::SolidEdge.Assembly.Interop.Occurrence)cObjectPath[2], cObjectPath[1]);

        for (int iPos = 3; iPos <= cObjectPath.Count - 1; iPos++)
        {
          // An occurrence that fails is skipped and the previous reference is kept.
          try
          {
            oRef = oAsmDoc.CreateReference((global::SolidEdge.Assembly.Interop.Occurrence)cObjectPath[iPos], oRef);
          }
          catch (Exception)
          {
          }
        }
        return (global::SolidEdge.Framework.Interop.Reference)oRef;
      }
      catch (Exception)
      {
        return null;
      }
    }

    /// <summary>
    /// Returns the 1-based index of the first style whose name equals sFaceName exactly, case
    /// included, e.g. styles A, B, C and name B give 2. A result of 0 means no match, no document
    /// or an error.
    /// </summary>
    private int locGetFaceStyleIndexFromName(object oDoc, string sFaceName)
    {
      int iRet = 0;
      global::SolidEdge.Framework.Interop.FaceStyle oFaceStyle = null;
      global::SolidEdge.Framework.Interop.FaceStyles oFaceStyles = null;
      int iIndex = 0;
      int i = 0;

      iRet = 0;
      try
      {
        if (oDoc != null)
        {
          oFaceStyles = SEObjectFunctions.GetDocumentFaceStyles(oDoc);
          iIndex = 1;
          for (i = 1; i <= oFaceStyles.Count; i++)
          {
            oFaceStyle = (global::SolidEdge.Framework.Interop.FaceStyle)oFaceStyles.Item(i);
            if (oFaceStyle.StyleName.Equals(sFaceName))
              break;
            iIndex++;
          }
          // If no style matches, iIndex ends at Count + 1 and 0 is returned.
          if (oFaceStyle != null && iIndex <= oFaceStyles.Count)
            iRet = iIndex;
        }
      }
      catch (Exception)
      {
      }
      return iRet;
    }

    #endregion
  }
}
