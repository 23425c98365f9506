/*
 * Runs a Solid Edge command and blocks the caller until it finishes, polling with short sleeps
 * while pumping the Windows message queue. RunSynchronizedCommand arms shared fields
 * (WaitForCmdID, bCatchCmdEvent, bCmdEvRaised, xbSEConnected) that the AfterCommandRun and
 * BeforeApplicationQuit handlers set while the loop runs. The loop ends on a matching command
 * event, an application quit or a timeout. Helper methods probe the connection and search for
 * windows by caption and class.
 */
using System;
using System.Threading;
using System.Windows.Forms;
using SolidEdge.Part.Interop;
using SolidEdge.Framework.Interop;
using Application = System.Windows.Forms.Application;
using Thread = System.Threading.Thread;
namespace AlleVia.SMAP.Base.Unicad
{
    public class SolidEdgeCommands
    {
        private SolidEdge xSlave;
        /// <summary>
        /// Cleared by BeforeAppQuitHandler; the wait loop checks it so it stops at once when the
        /// application quits.
        /// </summary>
        private bool xbSEConnected = true;
        private int WaitForCmdID ;
        private bool bCmdEvRaised ;
        private bool bCatchCmdEvent;
        /// <summary>
        /// Default wait is 200 steps of 100 ms, about 20 s, followed by a 200 ms pause after a
        /// successful command.
        /// </summary>
        public const int DEF_N_WAIT_STEP = 200;
        public const int DEF_MS_WAIT_STEP = 100;
        public const int DEF_MS_WAIT_AFTER = 200;
        private readonly string[] aLng = new string[LocalLRS.LangSum + 1];

        public SolidEdgeCommands(SolidEdge oSESlave)
        {
            xSlave = oSESlave;
            xSlave.AfterCommandRun += AfterCommandHandler;
        }

        /// <summary>
        /// Returns the number of wait steps taken when the command's after-run event arrives. It
        /// returns -1 on timeout while still connected, and -2 when the application quit during the
        /// wait.
        /// </summary>
        public int RunSynchronizedCommand(int CommandID, bool PLACEtoASM, int nWaitStep = DEF_N_WAIT_STEP, int msWaitStep= DEF_MS_WAIT_STEP, int msWaitAfter = DEF_MS_WAIT_AFTER)
        {
            int RunSynchronizedCommandRet = default;
            int i = default;
            int ASMDropAdjust = default;
            bool bCheckChange = default;
            //Also include timeout in case the SE-session is killed by the user.

            bCheckChange = (PLACEtoASM | (nWaitStep < 0));
            // Reset before the command starts so an event from an earlier run is not taken as this
            // one's.
            bCmdEvRaised = false;
            if (IsSEConnected())
            {
                xbSEConnected = true;
                // Subscribed for this run only and removed after the loop. Removing a new delegate
                // instance works because delegates compare by target and method.
                xSlave.BeforeApplicationQuit += new BeforeApplicationQuitEventHandler(BeforeAppQuitHandler);
                WaitForCmdID = CommandID;
                bCatchCmdEvent = true;
                i = 0;
                // Occurrence count before the command, used to tell when a placement has changed
                // the assembly; it stays 0 when the active document is not an assembly.
                if (xSlave.GetDocumentType(xSlave.ActiveDocument) == UNICAD_OBJECT_TYPE.UOT_ASSEMBLY)
                    ASMDropAdjust = xSlave.ASM_GetDocumentOccurrencesCount(xSlave.ActiveDocument);
                xSlave.StartCommand(CommandID);
                while (xbSEConnected & (bCmdEvRaised == false) & (bCheckChange | (i < Math.Abs(nWaitStep))))
                {
                    i++;
                    Thread.Sleep(msWaitStep);
                    // Processes pending window messages between sleeps so the application's events
                    // and the UI keep being handled during the wait.
                    Application.DoEvents();
                    if (bCheckChange & PLACEtoASM && xSlave.GetDocumentType(xSlave.ActiveDocument) == UNICAD_OBJECT_TYPE.UOT_ASSEMBLY)
                    {
                        if (ASMDropAdjust == xSlave.ASM_GetDocumentOccurrencesCount(xSlave.ActiveDocument))
                            Application.DoEvents();
                        else
                            bCheckChange = false;
                    }
                    else
                        bCheckChange = false;
                }
                bCatchCmdEvent = false;
            }
            // The extra pause is applied only after a successful command.
            if ((bCmdEvRaised == true) & msWaitAfter > 0)
                General.Delay(msWaitAfter);
            xSlave.BeforeApplicationQuit -= new BeforeApplicationQuitEventHandler(BeforeAppQuitHandler);
            // Example: an event arriving during the seventh step returns 7.
            RunSynchronizedCommandRet = Convert.ToInt32(bCmdEvRaised == true ? i : (object)(xbSEConnected ? -1 : -2));
            return RunSynchronizedCommandRet;
        }

        /// <summary>
        /// Acts only while a run is waiting. A command with another ID sets the flag back to false
        /// rather than leaving it unchanged.
        /// </summary>
        private void AfterCommandHandler(int CommandID)
        {
            if (bCatchCmdEvent)
                bCmdEvRaised = (WaitForCmdID == CommandID ? true : false);
        }

        private void BeforeAppQuitHandler()
        {
            xbSEConnected = false;
        }

        /// <summary>
        /// Reading CADAppVisible is a probe: any exception means the application cannot be reached.
        /// </summary>
        private bool IsSEConnected()
        {
            try
            {
                bool result = xSlave.CADAppVisible;
                return true;
            }
            catch
            {
                return false;
            }
        }

        private void LoadPlacingArray()
        {
            if (String.IsNullOrEmpty(aLng[1]))
            {
                aLng[1] = "Relazion {0}";
                aLng[2] = "Creating Relationship {0}";
            }
        }
        //     * \brief Returns state of relationship creating
        //     *          
        //     * \returns True if need waiting
        private bool isPlacing()
        {

            // Returns true as soon as a 'jbutton' window with one of the listed captions is found
            // under a top window titled 'Solid Edge'. A lookup that throws is tried once more, and
            // any other outcome gives false.
            try
            {
                string[] sButtons = null;
                string sSE;
                IntPtr hBtn;
                sButtons = new string[]{"IDB_PFIRP", "IDB_PFFAC", "IDB_PSECP", "IDB_PSFAC"};
                hBtn = System.IntPtr.Zero;
                sSE = "Solid Edge";
                for (int i = 0; i <= sButtons.Length - 1; i++)
                {
                    try
                    {
                        Application.DoEvents();
                        if (SearchWindow(sButtons[i], "jbutton", 0, 0, 0, 0, sSE, "") != System.IntPtr.Zero)
                            return true;
                    }
                    catch
                    {
                        try
                        {
                            if (SearchWindow(sButtons[i], "jbutton", 0, 0, 0, 0, sSE, "") != System.IntPtr.Zero)
                                return true;
                        }
                        catch
                        {
                            // ignored
                        }
                    }
                }
               

                return false;
            }
            catch (Exception e)
            {
                return false;
            }
        }


        /// <summary>
        /// Wraps Utils.SearchWindow, which takes its strings by ref. The parameters here are local
        /// copies, so callers never see changes, and any exception yields IntPtr.Zero.
        /// </summary>
        private IntPtr SearchWindow(string strWindowCaption, string strWindowClass, int nWindowX, int nWindowY, int nWindowW, int nWindowH, string strTopWindowText, string strTopWindowClass)
        {
            //Search for a window and bring it to the front
            //Input values: strWindowCaption => search string param NULL => All window captions will match
            //              strWindowClas  => search string param NULL => All window class names will match
            //              nWindowX       => search string param -1   => Don't care
            //              nWindowY       => search string param -1   => Don't care
            //              nWindowW       => search string param -1   => Don't care
            //              nWindowH       => search string param -1   => Don't care
            //              strTopWindowText => search string param NULL => All window captions will match
            //              strTopWindowClass => search string param NULL => All class names will match
            try
            {
                return AlleVia.SMAP.Base.Utils.SearchWindow(ref strWindowCaption, ref strWindowClass, nWindowX, nWindowY, nWindowW, nWindowH, ref strTopWindowText, ref strTopWindowClass);
            }
            catch (Exception e)
            {
                return System.IntPtr.Zero;
            }
        }

    }

}
