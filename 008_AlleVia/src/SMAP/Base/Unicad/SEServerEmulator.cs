/*
 * Acts as a COM event sink for the CAD application. It advises itself on connection points of the
 * application and of the active document, and passes selected callbacks on as .NET events with
 * simpler arguments, such as filtered file names or environment names. HookApplicationEvents is
 * called with the application object. Once HookDocumentEvents has been called,
 * AfterActiveDocumentChange moves the document hooks to each newly active document. Advise cookies
 * are kept in hashtables keyed by connection point, and UnHookEvents or Dispose walk those tables
 * to Unadvise. Most handlers swallow subscriber exceptions and end with GC.Collect. Interface
 * methods this class does not handle throw a COMException carrying E_NOTIMPL.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using SEApp = SolidEdge.Framework.Interop;
using SEAsm = SolidEdge.Assembly.Interop;
using AlleVia.SMAP.Base;
using Microsoft.VisualBasic;

namespace AlleVia.SMAP.Base.Unicad
{
    public class SEServerEmulator : SEApp.ISEApplicationEvents, SEApp.ISEDocumentEvents, SEApp.ISEAssemblyRecomputeEvents, SEApp.ISEAssemblyChangeEvents, SEApp.ISEFileUIEvents, IDisposable
    {
        /// <summary>
        /// The E_NOTIMPL HRESULT. When thrown inside a COMException, the COM caller receives this
        /// HRESULT.
        /// </summary>
        private const int E_NOTIMPL = unchecked((int)0x80004001);

        /// <summary>
        /// Maps each application-level IConnectionPoint to its Advise cookie. locHookAppEvents
        /// fills it and locUnhookAppEvents empties it.
        /// </summary>
        private System.Collections.Hashtable hAppConnectionPoints = new System.Collections.Hashtable();
        /// <summary>
        /// The same map for the current document's connection points. HookDocumentEvents empties it
        /// before refilling it, so it holds one document's hooks at a time.
        /// </summary>
        private System.Collections.Hashtable hDocConnectionPoints = new System.Collections.Hashtable();
        private readonly System.Collections.Hashtable hFileConnectionPoints = new System.Collections.Hashtable();
        /// <summary>
        /// Set after the first successful document hook, and never cleared here. From then on,
        /// every active-document change re-hooks the new document.
        /// </summary>
        private bool bDocEventsHooked;

        public delegate void evActDocSelectSetChangedEventHandler();
        public event evActDocSelectSetChangedEventHandler evActDocSelectSetChanged;

        public delegate void evAfterActiveDocumentChangeEventHandler();
        public event evAfterActiveDocumentChangeEventHandler evAfterActiveDocumentChange;

        public delegate void evAfterDocumentSaveEventHandler(string Filename);
        public event evAfterDocumentSaveEventHandler evAfterDocumentSave;

        public delegate void evAfterNewDocumentOpenEventHandler();
        public event evAfterNewDocumentOpenEventHandler evAfterNewDocumentOpen;

        public delegate void evAfterCommandRunEventHandler(int Id);
        public event evAfterCommandRunEventHandler evAfterCommandRun;

        public delegate void evAfterEnvironmentActivateEventHandler(string sEnvironment);
        public event evAfterEnvironmentActivateEventHandler evAfterEnvironmentActivate;

        public delegate void evAfterDocumentOpenEventHandler(string Filename);
        public event evAfterDocumentOpenEventHandler evAfterDocumentOpen;

        public delegate void evBeforeDocumentSaveEventHandler(string Filename);
        public event evBeforeDocumentSaveEventHandler evBeforeDocumentSave;

        public delegate void evBeforeDocumentCloseEventHandler(string Filename);
        public event evBeforeDocumentCloseEventHandler evBeforeDocumentClose;

        public delegate void evBeforeQuitEventHandler();
        public event evBeforeQuitEventHandler evBeforeQuit;

        /// <summary>
        /// Receives the filtered file name, the occurrence name (or "" for any other object), and
        /// the object type as an int.
        /// </summary>
        public delegate void evBeforeDeleteEventHandler(string Filename, string sObjName, int objType);
        public event evBeforeDeleteEventHandler evBeforeDelete;

        public delegate void evBeforeCommandRunEventHandler(int theCommandID);
        public event evBeforeCommandRunEventHandler evBeforeCommandRun;

        public delegate void evBeforeEnvironmentDeactivateEventHandler(string sEnvironment);
        public event evBeforeEnvironmentDeactivateEventHandler evBeforeEnvironmentDeactivate;

        public delegate void evBeforeWindowDeactivateEventHandler();
        public event evBeforeWindowDeactivateEventHandler evBeforeWindowDeactivate;

        /// <summary>
        /// Visible is true for a show change and false for a hide change.
        /// </summary>
        public delegate void evAfterComponentVisibilityChangedEventHandler(object oOcc, bool Visible);
        public event evAfterComponentVisibilityChangedEventHandler evAfterComponentVisibilityChanged;

        /// <summary>
        /// Subscribers may fill Filename and/or AppendToTitle. Leaving both null makes
        /// OnPlacePartUI answer E_NOTIMPL.
        /// </summary>
        public delegate void evOnPlacePartUIEventHandler(ref string Filename, ref string AppendToTitle);
        public event evOnPlacePartUIEventHandler evOnPlacePartUI;

        public delegate void evOnFileOpenUIEventHandler(ref string Filename, ref string AppendToTitle);
        public event evOnPlacePartUIEventHandler evOnFileOpenUI;

        /// <summary>
        /// Advises on two interfaces of the application object: application events and file-UI
        /// events. A null argument does nothing, and a non-null object that is not an
        /// SEApp.Application fails at the cast.
        /// </summary>
        public void HookApplicationEvents(object oCADApp)
        {
            if (oCADApp != null)
            {
                locHookAppEvents((SEApp.Application)oCADApp, typeof(SEApp.ISEApplicationEvents).GUID);
                locHookAppEvents((SEApp.Application)oCADApp, typeof(SEApp.ISEFileUIEvents).GUID );
            }
        }

        /// <summary>
        /// Unhooks the previous document first, so that events are advised for only one document at
        /// a time. A null document leaves nothing hooked and does not change bDocEventsHooked.
        /// Assembly recompute events are added only when the document is an assembly.
        /// </summary>
        public void HookDocumentEvents(object oDoc)
        {
            // Just in case it's already hooked
            this.locUnhookDocumentEvents();

            if (oDoc == null)
                return;
            this.locHookDocumentEvents(((SEApp.SolidEdgeDocument)oDoc).DocumentEvents, new Guid("{0EA0D1F1-A199-11D1-AECC-08003616CE02}"));
            if (oDoc is SEAsm.AssemblyDocument)
                this.locHookDocumentEvents(((SEAsm.AssemblyDocument)oDoc).AssemblyRecomputeEvents, new Guid("{F865F7BD-8D49-11D3-A3E6-0004AC969A5D}"));
            this.bDocEventsHooked = true;
        }

        /// <summary>
        /// Cuts a "!" suffix that follows the last dot. For "C:\a\b.asm!Default", i = 7, the text
        /// after the dot is "asm!Default" and j = 4, so the result is Left(s, 7) + Mid(s, 8, 3) =
        /// "C:\a\b.asm". With no "!" after the last dot, the name comes back unchanged.
        /// </summary>
        private string filterFN(string sFileName)
        {
            string filterFN = null;
            int i = 0;
            int j = 0;
            i = Strings.InStrRev(sFileName, ".", -1, Microsoft.VisualBasic.CompareMethod.Binary);
            j = Strings.InStr(1, Strings.Right(sFileName, Strings.Len(sFileName) - i), "!", Microsoft.VisualBasic.CompareMethod.Binary);
            if (j == 0)
            {
                filterFN = sFileName;
            }
            else
            {
                filterFN = Strings.Left(sFileName, i) + Strings.Mid(sFileName, i + 1, j - 1);
            }
            return filterFN;
        }
        /// <summary>
        /// Finds the connection point for eventGUID, advises this object on it, and records point
        /// -&gt; cookie. A null source reaches the else branch, while a non-null source without
        /// IConnectionPointContainer fails at the cast instead. Every exception is rethrown to the
        /// caller.
        /// </summary>
        private void locHookAppEvents(object source, Guid eventGUID)
        {
            try
            {
                System.Runtime.InteropServices.ComTypes.IConnectionPointContainer container = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)source;
                System.Runtime.InteropServices.ComTypes.IConnectionPoint point = null;

                if (container != null)
                {
                    container.FindConnectionPoint(ref eventGUID, out point);
                    if (point != null)
                    {
                        int cookie;
                        point.Advise(this, out cookie);
                        // A zero cookie is treated as a failed Advise, and nothing is recorded for
                        // it.
                        if (cookie != 0)
                        {
                            this.hAppConnectionPoints.Add(point, cookie);
                        }
                        else
                        {
                            throw new Exception("Advisory connection between the connection point and the caller's sink object failed.");
                        }
                    }
                }
                else
                {
                    throw new Exception("Source does not implement IConnectionPointContainer.");
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        /// <summary>
        /// Unadvises each stored application connection and then empties the table. An exception
        /// ends the loop before Clear runs and is swallowed.
        /// </summary>
        private void locUnhookAppEvents()
        {
            try
            {
                System.Collections.IDictionaryEnumerator enumerator = hAppConnectionPoints.GetEnumerator();

                while (enumerator.MoveNext())
                {
                    ((System.Runtime.InteropServices.ComTypes.IConnectionPoint)enumerator.Key).Unadvise((int)enumerator.Value);
                }
                hAppConnectionPoints.Clear();
            }
            catch { }
        }
        /// <summary>
        /// Works like locHookAppEvents but records into hDocConnectionPoints. Both catch blocks
        /// rethrow.
        /// </summary>
        private void locHookDocumentEvents(object source, Guid eventGUID)
        {
            try
            {
                System.Runtime.InteropServices.ComTypes.IConnectionPointContainer container = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)source;
                System.Runtime.InteropServices.ComTypes.IConnectionPoint point = null;

                if (container != null)
                {
                    container.FindConnectionPoint(ref eventGUID, out point);
                    if (point != null)
                    {
                        int cookie;
                        point.Advise(this, out cookie);
                        if (cookie != 0)
                        {
                            hDocConnectionPoints.Add(point, cookie);
                        }
                        else
                        {
                            throw new Exception("Advisory connection between the connection point and the caller's sink object failed.");
                        }
                    }
                }
                else
                {
                    throw new Exception("Source does not implement IConnectionPointContainer.");
                }
            }
            catch (COMException ex1)
            {
                throw ex1;
            }
            catch (Exception ex2)
            {
                throw ex2;
            }
        }
        /// <summary>
        /// A failed Unadvise, such as on a closed document, is skipped and the table is still
        /// cleared.
        /// </summary>
        private void locUnhookDocumentEvents()
        {
            try
            {
                System.Collections.IDictionaryEnumerator enumerator = hDocConnectionPoints.GetEnumerator();

                while (enumerator.MoveNext())
                {
                    try
                    {
                        ((System.Runtime.InteropServices.ComTypes.IConnectionPoint)enumerator.Key).Unadvise(Convert.ToInt32(enumerator.Value));
                    }
                    catch (Exception) { }
                }
                hDocConnectionPoints.Clear();
            }
            catch (COMException ex1)
            {
                throw ex1;
            }
            catch (Exception ex2)
            {
                throw ex2;
            }
        }

        #region Application Events
        /// <summary>
        /// The document hooks follow the active document only after HookDocumentEvents has run
        /// once. They are re-hooked before subscribers are notified, and a null theDocument just
        /// unhooks.
        /// </summary>
        public void AfterActiveDocumentChange(object theDocument)
        {
            if (this.bDocEventsHooked)
                this.HookDocumentEvents(theDocument);
            try {
                evAfterActiveDocumentChange?.Invoke();
            } catch (Exception) { }
            // Like most handlers here, this ends with a forced full collection, whether or not a
            // subscriber ran.
            GC.Collect();
        }

        public void AfterCommandRun(int theCommandID)
        {
            try
            {
                evAfterCommandRun?.Invoke(theCommandID);
            }
            catch (Exception) { }
            GC.Collect();
        }

        public void AfterDocumentOpen(object theDocument)
        {
            try
            {
                // Subscribers get the full name after filterFN has removed any "!" suffix.
                evAfterDocumentOpen?.Invoke(filterFN(((SEApp.SolidEdgeDocument)theDocument).FullName));
            } catch (Exception) { }
            GC.Collect();
        }

        public void AfterDocumentPrint(object theDocument, int hDC, ref double ModelToDC, ref int Rect)
        {
            GC.Collect();
        }

        public void AfterDocumentSave(object theDocument)
        {
            try
            {
                String sFileName = filterFN(((SEApp.SolidEdgeDocument)theDocument).FullName);
                String sExt = System.IO.Path.GetExtension(sFileName).Trim(new char[] { '.' });
                // The extension is matched by substring search in the filter string. For example,
                // "asm" or "psm" passes and "txt" does not. The comparison is made in lower case,
                // so "ASM" passes too.
                if ("(*.asm,*.dft,*.par,*.psm,*.pwd)|*.asm;*.dft;*.par;*.psm;*.pwd".Contains(sExt.ToLower()))
                    if (theDocument == ((SEApp.SolidEdgeDocument)theDocument).Application.ActiveDocument)
                        evAfterDocumentSave?.Invoke(sFileName);
            } catch (Exception) { }
            GC.Collect();
        }

        public void AfterEnvironmentActivate(object theEnvironment)
        {
            try
            {
                evAfterEnvironmentActivate?.Invoke(((SEApp.Environment)theEnvironment).Name);
            }
            catch (Exception) { }
            GC.Collect();
        }

        public void AfterNewDocumentOpen(object theDocument)
        {
            try
            {
                evAfterNewDocumentOpen?.Invoke();
            }
            catch (Exception) { }
            GC.Collect();
        }

        public void AfterNewWindow(object theWindow)
        {
            GC.Collect();
        }

        public void AfterWindowActivate(object theWindow)
        {
            GC.Collect();
        }

        public void BeforeCommandRun(int theCommandID)
        {
            try {
                evBeforeCommandRun?.Invoke(theCommandID);
            }
            catch (Exception)
            {
            }
            GC.Collect();
        }

        /// <summary>
        /// Unlike the save handlers, close is not limited to the active document. GC.Collect here
        /// runs only when the extension test passes.
        /// </summary>
        public void BeforeDocumentClose(object theDocument)
        {
            try {
                String sFileName = filterFN(((SEApp.SolidEdgeDocument)theDocument).FullName);
                String sExt = System.IO.Path.GetExtension(sFileName).Trim(new char[] { '.' });
                if ("(*.asm,*.dft,*.par,*.psm,*.pwd)|*.asm;*.dft;*.par;*.psm;*.pwd".Contains(sExt.ToLower()))
                {
                    if (evBeforeDocumentClose != null) evBeforeDocumentClose(sFileName);
                    GC.Collect();
                }
            }
            catch (Exception) { }
        }

        public void BeforeDocumentPrint(object theDocument, int hDC, ref double ModelToDC, ref int Rect)
        {
            GC.Collect();
        }

        /// <summary>
        /// Uses the same filtering as AfterDocumentSave: the name goes through filterFN, the
        /// extension is checked against the filter string, and the document must be the active one.
        /// </summary>
        public void BeforeDocumentSave(object theDocument)
        {
            try
            {
                String sFileName = filterFN(((SEApp.SolidEdgeDocument)theDocument).FullName);
                String sExt = System.IO.Path.GetExtension(sFileName).Trim(new char[] { '.' });
                if ("(*.asm,*.dft,*.par,*.psm,*.pwd)|*.asm;*.dft;*.par;*.psm;*.pwd".Contains(sExt.ToLower()))
                    if (theDocument == ((SEApp.SolidEdgeDocument)theDocument).Application.ActiveDocument)
                        evBeforeDocumentSave?.Invoke(sFileName);
            }
            catch (Exception) { }
            GC.Collect();
        }

        public void BeforeEnvironmentDeactivate(object theEnvironment)
        {
            try
            {
                evBeforeEnvironmentDeactivate?.Invoke(((SEApp.Environment)theEnvironment).Name);
            }
            catch (Exception) { }
            GC.Collect();
        }

        public void BeforeQuit()
        {
            try
            {
                evBeforeQuit?.Invoke();
            }
            catch (Exception) { }
            GC.Collect();
        }

        public void BeforeWindowDeactivate(object theWindow)
        {
            try
            {
                evBeforeWindowDeactivate?.Invoke();
            }
            catch (Exception) { }
            GC.Collect();
        }
        #endregion

        #region AssemblyRecompute Events
        /// <summary>
        /// The recompute callbacks other than BeforeDelete only force a collection.
        /// </summary>
        public void AfterAdd(object theDocument, object Object, SEApp.ObjectType Type)
        {
            GC.Collect();
        }

        public void AfterModify(object theDocument, object Object, SEApp.ObjectType Type, SEApp.seAssemblyEventConstants ModifyType)
        {
            GC.Collect();
        }

        public void AfterRecompute(object theDocument)
        {
            GC.Collect();
        }

        /// <summary>
        /// The name is read by casting to Occurrence, and any other object gets "". The invoke has
        /// no try, so a subscriber exception or a failed FullName cast reaches the COM caller.
        /// </summary>
        public void BeforeDelete(object theDocument, object oObject, SEApp.ObjectType objType)
        {
            String sObjName = null;
            try { sObjName = ((SEAsm.Occurrence)oObject).Name; }
            catch(Exception) { sObjName = ""; }
            evBeforeDelete?.Invoke(filterFN(((SEApp.SolidEdgeDocument)theDocument).FullName), sObjName, Convert.ToInt32(objType));
            GC.Collect();
        }

        public void BeforeRecompute(object theDocument)
        {
            GC.Collect();
        }
        #endregion

        #region FileUI Events
        public void AfterSave()
        {
            GC.Collect();
        }

        public void BeforeClose()
        {
            GC.Collect();
        }

        public void BeforeSave()
        {
            GC.Collect();
        }
        #endregion

        #region SelectSet Events
        public void SelectSetChanged(object SelectSet)
        {
            try
            {
                evActDocSelectSetChanged?.Invoke();
            }
            catch (Exception) { }
            GC.Collect();
        }

        public void AfterChange(object theDocument, object Object, SEApp.ObjectType Type, SEApp.seAssemblyChangeEventsConstants ChangeType)
        {
            // Hide is reported for any object, but Show only for occurrences. The bool passed on
            // is true for show and false for hide.
            if (Convert.ToInt32(ChangeType) == (int)SEApp.seAssemblyChangeEventsConstants.seAssemblyComponentHide ||
                (Convert.ToInt32(ChangeType) == (int)SEApp.seAssemblyChangeEventsConstants.seAssemblyComponentShow && Object is SEAsm.Occurrence)) 
            {
                evAfterComponentVisibilityChanged?.Invoke(Object, Convert.ToInt32(ChangeType) == (int)SEApp.seAssemblyChangeEventsConstants.seAssemblyComponentShow);
            }
        }

        /// <summary>
        /// Always answers E_NOTIMPL.
        /// </summary>
        public void BeforeChange(object theDocument, object Object, SEApp.ObjectType Type, SEApp.seAssemblyChangeEventsConstants ChangeType)
        {
            throw new COMException("Not implemented.", E_NOTIMPL);
        }
        #endregion

        #region ISEFileUIEvents Implementation

        /// <summary>
        /// The out values start as null and subscribers may set them. If both are still null
        /// afterwards, the method answers E_NOTIMPL instead of returning them.
        /// </summary>
        public void OnFileOpenUI(out string Filename, out string AppendToTitle)
        {
            Filename = null; AppendToTitle = null;
            evOnFileOpenUI?.Invoke(ref Filename, ref AppendToTitle);
            if (Filename == null && AppendToTitle == null)
            {
                throw new COMException("Not implemented.", E_NOTIMPL);
            }
        }

        /// <summary>
        /// The remaining file-UI callbacks always answer E_NOTIMPL.
        /// </summary>
        public void OnFileSaveAsUI(out string Filename, out string AppendToTitle)
        {
            throw new COMException("Not implemented.", E_NOTIMPL);
        }

        public void OnFileNewUI(out string Filename, out string AppendToTitle)
        {
            throw new COMException("Not implemented.", E_NOTIMPL);
        }

        public void OnFileSaveAsImageUI(out string Filename, out string AppendToTitle, ref int Width, ref int Height, ref SEApp.SeImageQualityType ImageQuality)
        {
            throw new COMException("Not implemented.", E_NOTIMPL);
        }

        public void OnPlacePartUI(out string Filename, out string AppendToTitle)
        {
            Filename = null; AppendToTitle = null;
            evOnPlacePartUI?.Invoke(ref Filename, ref AppendToTitle);
            if (Filename == null && AppendToTitle == null)
            {
                throw new COMException("Not implemented.", E_NOTIMPL);
            }
        }

        public void OnCreateInPlacePartUI(out string Filename, out string AppendToTitle, out string Template)
        {
            throw new COMException("Not implemented.", E_NOTIMPL);
        }
        #endregion ISEFileUIEvents Implementation

        /// <summary>
        /// Removes the application hooks first, then the document hooks. Dispose calls this.
        /// </summary>
        public void UnHookEvents()
        {
            locUnhookAppEvents();
            locUnhookDocumentEvents();
        }

        #region IDisposable Members

        public void Dispose()
        {
            UnHookEvents();
        }
        #endregion
    }
}
