/*
 * Keeps one Revision Manager automation instance in _seRevMan, either by attaching to a running
 * instance or by creating a new one. It can also probe whether the instance still responds and
 * quit it. The rmApp getter combines these steps, so each read returns a responding instance or
 * recreates one.
 */
using System;
using Microsoft.VisualBasic;
using SolidEdge.RevisionManager.Interop;

namespace AlleVia.SMAP.Base.Unicad
{
  public partial class SolidEdge
  {
    private global::SolidEdge.RevisionManager.Interop.Application rmApp
    {
      get
      {
        // A null field first tries to attach to a running instance; if the probe then fails, a new
        // instance is created.
        if (_seRevMan == null)
          connectToRevisionManager();
        if (!isRevManAppValid())
          createNewRevisionManager();

        try
        {
          return _seRevMan;
        }
        catch (System.Exception)
        {
          return null;
        }
      }
      set { _seRevMan = value; }
    }

    /// <summary>
    /// Checks a RM application if valid
    /// </summary>
    private bool isRevManAppValid()
    {
      try
      {
        // Reading a property of a dead server, or of a null field, throws, and that is reported as
        // invalid.
        bool blnVisible = _seRevMan.Visible;
        return true;
      }
      catch (System.Exception)
      {
        return false;
      }
    }

    private bool connectToRevisionManager()
    {
      try
      {
        try
        {
          global::SolidEdge.RevisionManager.Interop.Application __rm = _seRevMan;
        }
        catch (System.Exception )
        {
          _seRevMan = null;
        }

        if (_seRevMan == null)
        {
          _seRevMan = (global::SolidEdge.RevisionManager.Interop.Application)Microsoft.VisualBasic.Interaction.GetObject(
            Class: "RevisionManager.Application");
        }

        // Reading rmApp here also probes the instance and may replace it with a new one.
        return rmApp != null;
      }
      catch (System.Exception)
      {
      }
      return false;
    }

    private bool createNewRevisionManager()
    {
      try
      {
        // If creation fails, the code attaches to a running instance instead.
        _seRevMan = (global::SolidEdge.RevisionManager.Interop.Application)Microsoft.VisualBasic.Interaction.CreateObject(
          "RevisionManager.Application");
      }
      catch (System.Exception)
      {
        try
        {
          _seRevMan = (global::SolidEdge.RevisionManager.Interop.Application)Microsoft.VisualBasic.Interaction.GetObject(
            Class: "RevisionManager.Application");
        }
        catch (System.Exception)
        {
        }
      }
      return null != _seRevMan;
    }

    private void quitRevisionManager()
    {
      try
      {
        if (_seRevMan != null)
        {
          // Quit runs before the release; if anything throws, the catch leaves _seRevMan set.
          _seRevMan.Quit();
          Base.General.ReleaseComObject(_seRevMan);

          // Force garbage collection
          System.GC.Collect();
          System.GC.Collect();
          System.GC.WaitForPendingFinalizers();

          _seRevMan = null;
        }
      }
      catch
      {
      }
    }
  }
}
