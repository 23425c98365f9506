/*
 * Drives a Revision Manager automation instance to list and rewrite the links a Solid Edge file
 * holds, and exposes the application's managed mode. REV_StartRMApp and REV_StopRMApp create and
 * quit the instance held in _seRevMan, and REV_GetMainLinks and REV_SaveLink open files through
 * it. REV_GetMainLinks returns derived links as plain paths and update-reference links with a
 * leading '*'. REV_SaveLink reads that same '*' to choose which link list its index addresses.
 * Both retry once after restarting the instance when a call throws.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using SolidEdge.RevisionManager.Interop;
using SolidEdge.Framework.Interop;

namespace AlleVia.SMAP.Base.Unicad
{
  public partial class SolidEdge
  {
    /// <summary>
    /// Starts and stops the RevisionManager process that is required for the
    /// next command calls.
    /// </summary>
    #region ... REV_... direct calls ...

    public void REV_StartRMApp()
    {
      // Any failure to quit or create is swallowed, so callers only notice it when a later call
      // through _seRevMan fails.
      try
      {
        // Stop previously opend instance
        REV_StopRMApp();
        createNewRevisionManager();
      }
      catch (Exception)
      {
      }
    }

    public void REV_StopRMApp()
    {
      quitRevisionManager();
    }

    /// <summary>
    /// Returns linked file names keyed by their upper-case form, or null when the lookup fails and
    /// no retry is left. bRelativeLinkCheck is only ever ANDed, so the caller must pass true to
    /// learn whether every link's full name matches its absolute path.
    /// </summary>
    public Collection REV_GetMainLinks(string sFileName, bool bRestartRM, bool bAbsolutePath, 
                                          bool bRestartOnException, ref bool bDamagedLinksFound, 
                                          ref bool bRelativeLinkCheck)
    {
      Collection cItem = null;
      global::SolidEdge.RevisionManager.Interop.Document oDoc = null;
      LinkedDocuments oLinkedDocs = null;
      global::SolidEdge.RevisionManager.Interop.Document oLink = null;

      try
      {
        cItem = new Collection();

        // With bRestartRM, an instance is started only if none is held, and it is quit again
        // before returning; otherwise the running instance is used.
        if (bRestartRM == true)
        {
          if (_seRevMan == null)
          {
            REV_StartRMApp();
          }
        }
        else
        {
          //If the rmApp is not present there should have been a taskkill before
          REV_TestRM();
        }

        // Normal links
        oDoc = _seRevMan.Open(sFileName);
        oLinkedDocs = oDoc.get_LinkedDocuments((int)LinkTypeConstants.igDerivedLink);
        if (oLinkedDocs != null)
        {
          string sLink = "";
          int itemidx = 1;
          // Linked document lists are 1-based, so the loop runs from 1 to Count inclusive.
          for (itemidx = 1; itemidx <= oLinkedDocs.Count; itemidx++)
          {
            try
            {
              oLink = oLinkedDocs.get_Item(itemidx);

              if (bAbsolutePath == false)
              {
                // Family table suffixes are stripped before comparing, e.g. C:\x\p.par!3 becomes
                // C:\x\p.par, so the members of one family count as one file.
                sLink = GetFileNameWithoutFamily(oLink.FullName);
                bRelativeLinkCheck = bRelativeLinkCheck && (string.Compare(sLink, GetFileNameWithoutFamily(oLink.AbsolutePath), true) == 0);
              }
              else
              {
                sLink = GetFileNameWithoutFamily(oLink.AbsolutePath);
                if(string.IsNullOrEmpty(sLink) == true)
                {
                  //If RevManager does not know the RefFile we get a blank absolute path. So we take
                  //the Fullname as fallback
                  sLink = GetFileNameWithoutFamily(oLink.FullName);
                }
                else
                {
                  bRelativeLinkCheck = bRelativeLinkCheck && (string.Compare(sLink, GetFileNameWithoutFamily(oLink.FullName), true) == 0);
                }
              }
              // GetFileNameWithoutFamily returns an empty string for an empty path, so a blank
              // name marks the link set as damaged.
              if (string.IsNullOrEmpty(sLink) == true)
              {
                bDamagedLinksFound = true;
              }
              // Adding a key that is already present throws, and the per-item catch skips it, so
              // each file is listed once regardless of letter case.
              cItem.Add(sLink, Strings.UCase(sLink), null, null);

            }
            catch (System.Exception)
            {
            }
            finally
            {
              if (oLink != null)
                Base.General.ReleaseComObject(oLink);
              oLink = null;
            }
          }
        }

        if (oDoc != null)
          Base.General.ReleaseComObject(oDoc);
        oDoc = null;
        if (oLinkedDocs != null)
          Base.General.ReleaseComObject(oLinkedDocs);
        oLinkedDocs = null;

        // Insert links (Inactive & Refreshed)
        oDoc = _seRevMan.Open(sFileName);
        oLinkedDocs = oDoc.get_LinkedDocuments((int)LinkTypeConstants.igUpdateReferencesLink);
        if (oLinkedDocs != null)
        {
          string sLink = "";
          int itemidx = 1;
          for (itemidx = 1; itemidx <= oLinkedDocs.Count; itemidx++)
          {
            try
            {
              oLink = oLinkedDocs.get_Item(itemidx);
              if (bAbsolutePath == false)
              {
                // The '*' prefix marks update-reference links; REV_SaveLink tests for it to pick
                // the same list.
                sLink = GetFileNameWithoutFamily("*" + oLink.FullName);

              }
              else
              {
                sLink = GetFileNameWithoutFamily("*" + oLink.AbsolutePath);
              }
              if (string.IsNullOrEmpty(sLink) == true)
              {
                bDamagedLinksFound = true;
              }
              else
              {
                cItem.Add(sLink, Strings.UCase(sLink), null, null);
              }
            }
            catch (System.Exception)
            {
            }
            finally
            {
              if (oLink != null)
                Base.General.ReleaseComObject(oLink);
            }
          }
        }

        if (bRestartRM == true)
          REV_StopRMApp();

        return cItem;
      }
      catch (System.Exception)
      {
        // The retry passes false for bRestartOnException, so a call makes at most one restart and
        // retry.
        if (bRestartOnException == true)
        {
          REV_StartRMApp();
          return REV_GetMainLinks(sFileName, bRestartRM, bAbsolutePath, false, ref bDamagedLinksFound, ref bRelativeLinkCheck);
        }
        else
          return null;
      }
      finally
      {
        if (oDoc != null)
          Base.General.ReleaseComObject(oDoc);
        if (oLinkedDocs != null)
          Base.General.ReleaseComObject(oLinkedDocs);
        if (oLink != null)
          Base.General.ReleaseComObject(oLink);
      }
    }
    #endregion

    /// <summary>
    /// Reads and sets the managed mode through the application's SolidEdgeTCE object, so oApp must
    /// already be connected.
    /// </summary>
    public bool ManagedMode
    {
      get
      {
        oApp.SolidEdgeTCE.GetTeamCenterMode(out bool res);
        return res;
      }
      set
      {
        oApp.SolidEdgeTCE.SetTeamCenterMode(value);
      }
    }

    /// <summary>
    /// Points link number iLink of sFileName at destinationName and saves all links. The link is
    /// only changed when its current full name matches linkName or destinationName; otherwise a
    /// warning is logged and false is returned.
    /// </summary>
    public bool REV_SaveLink(string sFileName, string linkName, int iLink, string destinationName, bool bRestartOnException = true)
    {
      global::SolidEdge.RevisionManager.Interop.Document oDoc = null;
      LinkedDocuments oLinkedDocs = null;
      bool bRet = false;
      try
      {
        REV_TestRM();

        oDoc = _seRevMan.Open(sFileName);
        // A leading '*', as REV_GetMainLinks produces for update-reference links, selects that
        // list and is then stripped, e.g. *C:\x\p.par becomes C:\x\p.par.
        if (Strings.Left(Convert.ToString(destinationName), 1) != "*")//If the destinationName doesn't start with a '*'
        {
          oLinkedDocs = oDoc.get_LinkedDocuments((int)LinkTypeConstants.igDerivedLink);
        }
        else
        {
          destinationName = Strings.Mid(Convert.ToString(destinationName), 2);
          oLinkedDocs = oDoc.get_LinkedDocuments((int)LinkTypeConstants.igUpdateReferencesLink);
        }

        global::SolidEdge.RevisionManager.Interop.Document oLink = oLinkedDocs.get_Item(iLink);
        string sOldName = oLink.FullName;
        if (FileServer.CompareFileNames(linkName, sOldName) || FileServer.CompareFileNames(destinationName, sOldName))
        {
          oLink.SetPath(destinationName);

          oDoc.SaveAllLinks();

          bRet = true;
        }
        else
        {
          Base.Log.LogWarning(sFileName, String.Format(
            LocalLRS.GetStr("strLogSEWriteLinkAll"), linkName, iLink, sOldName, destinationName));
        }
      }
      catch (System.Exception)
      {
        if (bRestartOnException == true)
        {
          REV_StartRMApp();
          bRet = REV_SaveLink(sFileName, linkName, iLink, destinationName, false);
        }
      }
      finally
      {
        if (oDoc != null)
          Base.General.ReleaseComObject(oDoc);
        if (oLinkedDocs != null)
          Base.General.ReleaseComObject(oLinkedDocs);
      }
      return bRet;
    }
  }
}
