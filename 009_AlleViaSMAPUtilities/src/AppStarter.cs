/*
 * Starts a desktop application in a fixed order: splash screen, single-instance lock, optional CAD
 * version check, license acquisition, expiry notice, settings and database checks, then the
 * application's Init and Run, with teardown afterwards. I_App supplies the application-specific
 * parts, such as its name, main form and whether it needs CAD or a database. A concrete AppStarter
 * subclass supplies the I_App instance and the license acquisition. The splash screen and the
 * license client are static, so every AppStarter instance shares them. BugLogMan sends logged
 * exceptions to a bug-report dialog and falls back to the base message logger if that dialog
 * fails.
 */
using System;
using System.Reflection;
using System.Drawing;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.Base.Cad;
using AlleVia.SMAP.Document;
using System.Windows.Forms;
using AlleVia.Common;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Base.Controls;
using System.Diagnostics;


namespace AlleVia.SMAP.Utilities
{
    /// <summary>
    /// An app launcher interface - used in conjunction with AppStarter
    /// </summary>
    public interface I_App: IDisposable
    {
        /// <summary>
        /// Application name;
        /// </summary>
        string AppName
        {
            get;
        }

        /// <summary>
        /// Main Form
        /// </summary>
        Form MainForm
        {
            get;
        }

        /// <summary>
        /// Does the Application require a database connection?
        /// </summary>
        bool UseDB
        {
            get;
        }

        /// <summary>
        /// Does the application require access to the Cad system?
        /// </summary>
        bool UseCAD
        {
            get;
        }

        /// <summary>
        /// Does the application require prepayed licensing for starting additional CAD sessions (Edge Only)
        /// </summary>
        bool bEdgeSessions
        {
            get;
        }

        
        /// <summary>
        /// Application initialization - all classes, objects, intances, and data 
        /// required for proper start up should be initialized.
        /// </summary>
        void Init();

        /// <summary>
        /// Runs the application - takes control until done...
        /// 
        /// The call needs to take control until the app closes and should dispose f the main form.
        /// </summary>
        void Run();
    }

    /// <summary>
    /// Common part of the AppStarter mechanism.
    /// Starts Application - error handling, logging, yadda yadda
    /// </summary>
    public abstract class AppStarter: LogBase,IDisposable
    {
        /// <summary>
        /// Set by ShowSplash and cleared by CloseSplash; it stays null when the splash is
        /// suppressed.
        /// </summary>
        internal static SplashScreen Splash;
        /// <summary>
        /// Static, so each AppStarter constructor replaces the client, and Dispose on any instance
        /// releases it and sets it to null for all.
        /// </summary>
        protected static LicenseClient m_lic;

        /// <summary>
        /// Value name looked up by ExternCheck under the project's user settings first, then its
        /// machine settings.
        /// </summary>
        private const string PROJ_LAUNCHER_KEY = "Launcher"; //String for TC Integration        

        /// <summary>
        /// Start reads this several times (Init, Run, the UseCAD checks and Dispose in the finally
        /// block), so a getter that built a new object on each read would initialise one instance
        /// and dispose another.
        /// </summary>
        public abstract I_App app
        {
            get;
        }

        /// <summary>
        /// Gets the application license
        /// </summary>
        /// <returns>true if lic acquired and app should run, false otherwise.</returns>
        protected abstract bool GetLicense();

        public static void ShowSplash(string[] args =null, Bitmap splashBackground = null)
        {
            // Only an exact, case-sensitive "/nosplash" argument turns the splash off, apart from
            // the branding rule below; Start calls this with no arguments, so there only the
            // branding setting can suppress it.
            bool bNoSplash = false;

            if (args != null)
            {
                for (int i = 0; i < args.Length; i++)
                {
                    if (args[i] == "/nosplash")
                    {
                        bNoSplash = true;
                        break;
                    }
                }
            }

            //Special case Siemens-ACME
            //Do not show splash when arguments are given or the special setting is on.
            if (Branding.BrandingType == BRANDING_TYPE.SiemensACME)
            {
                // Under this branding any argument at all suppresses the splash, for example a
                // file path passed on the command line.
                if ((args != null && args.Length > 0) || BaseSettings.SiemensACME)
                {
                    bNoSplash = true;
                }
            }

            if (!bNoSplash)
            {
                string strTitle = null;

                try
                {
                    // The "as" cast yields null when the entry assembly has no title attribute,
                    // and reading Title then throws, so the catch below supplies the fallback
                    // title.
                    strTitle = (Attribute.GetCustomAttribute(Assembly.GetEntryAssembly(), typeof(AssemblyTitleAttribute), false) as AssemblyTitleAttribute).Title;
                }
                catch (Exception)
                {
                    strTitle = "Solid Edge Standard Parts";
                }

                // A bitmap passed by the caller takes precedence through the ?? below; otherwise
                // the background is chosen by the current branding.
                Bitmap splashSource = Branding.BrandingType == BRANDING_TYPE.SolidEdgeCommunity ? Resources.PartsManagement_Splash_Background : Resources.Siemens_Splash_Background;
                Splash = new SplashScreen(splashBackground ?? splashSource, strTitle, BRANDING_TYPE.SolidEdgeCommunity);
                Splash.Show();
            }
        }

        public static void CloseSplash()
        {
            // Can be called when no splash exists; clearing the field afterwards makes repeated
            // calls do nothing.
            if (Splash != null)
            {
                Splash.Dispose();
            }

            Splash = null;
        }

        public static LicenseClient lic
        {
            get
            {
                return m_lic;
            }
        }

        public AppStarter()
        {            
            // Replaces the shared static client, so the most recently constructed starter's client
            // is the one that Start, lic and Dispose use.
            m_lic = new LicenseClient(false);
            lm = new BugLogMan();
        }


        public virtual bool Start()
        {
            // The three checks below return before the try block, so the finally teardown (splash
            // close, app dispose, license release) does not run for them.
            ShowSplash();

            if (app == null)
            {
                return false;
            }

            //Acquire Single instance...
            if (!Base.Utils.AcquireSingleInstance())
            {
                return false;
            }

            //Check CAD Version...
            if (app.UseCAD && !CheckCADVersion(true, false))
            {
                return false;
            }

            try
            {
                //Lic
                bool bHasLic = GetLicense();

                LicenseExpirationCheckAndNotify(m_lic);
                
                #region START CHECK

                // On failure StartCheck has already shown its message and released the license.
                if (!StartCheck(m_lic, app.UseCAD, app.UseDB, app.AppName))
                {
                    return false;
                }
                #endregion

                if (!bHasLic)
                {
                    return false;
                }

                //##################
                //### MAIN
                //#################
                app.Init();

                // Per the I_App contract, this blocks until the application closes.
                app.Run();
            }
            catch (MultiLangException ex)
            {
                Log(ex);
            }
            catch (Exception ex)
            {
                Log(ex);
            }
            finally
            {
                CloseSplash();

                // The CAD manager is disposed only for applications that declared they use CAD.
                if (app.UseCAD)
                {
                    CadServer.CADMan.Dispose();
                }

                // Errors from disposing the app are swallowed so that the license release below
                // still runs.
                try
                {
                    app.Dispose();
                }
                catch (Exception)
                {

                }

                //4.4.1.7 release any licenses when finished
                try
                {
                    lic.ReleaseLicense();
                }
                catch (Exception)
                {                    
                }


            }

            // Returns true after Run finishes and also after an exception was caught and logged;
            // false means the app was rejected before Init.
            return true;
        }
        //END of Start()

        public static bool CheckCADVersion(bool bCheckNoCAD, bool bSilent)
        {
            // bCheckNoCAD decides whether a missing CAD installation counts as failure (true) or
            // as supported (false), and bSilent suppresses all three message boxes.
            bool bCADSupported = false;

            if (Branding.BrandingType == BRANDING_TYPE.SiemensACME)
            {
                // When the special setting is on under this branding, the CAD query is skipped
                // entirely and the check passes.
                BaseSettings.LoadSiemensACMESettings();

                if (BaseSettings.SiemensACME)
                {
                    return true;
                }
            }

            bCADSupported = false;

            try
            {
                // Any result other than the three handled cases leaves the value false.
                switch (CadServer.CADMan.IsCADVersionSupported())
                {
                    case VersionSupport.Supported:
                        bCADSupported = true;
                        break;
                    case VersionSupport.NotSupported:
                        if (!bSilent)
                            ShowVerCadMessage();
                        break;
                    case VersionSupport.CADNotFound:
                        // Example: CAD not installed and bCheckNoCAD false gives true, which lets
                        // CAD-optional callers continue.
                        if (bCheckNoCAD)
                        {
                            if (!bSilent)
                                ShowNoCadMessage();
                        }
                        else
                        {
                            bCADSupported = true;
                        }
                        break;
                }
            }
            catch (Exception)
            {
                // An exception while querying the CAD manager yields false, with a server message
                // unless silent.
                if (!bSilent)
                {
                    ShowNoCADServerMessage();
                }
            }

            return bCADSupported;
        }

        private static void ShowVerCadMessage()
        {
            MsgBox.Create().Show(LocalLRS.GetStr("strUnsupCADVersion"),
                              MessageBoxIcon.Exclamation,
                              Branding.AppName);
        }

        private static void ShowNoCadMessage()
        {
            MsgBox.Create().Show(LocalLRS.GetStr("strNoCADVersion"),
                              MessageBoxIcon.Exclamation,
                              Branding.AppName);
        }

        private static void ShowNoCADServerMessage()
        {
            MsgBox.Create().Show(LocalLRS.GetStr("strNoCADServer"),
                                         MessageBoxIcon.Exclamation,
                                         Branding.AppName);
        }

        public static void LicenseExpirationCheckAndNotify(LicenseClient lc, string AppName = null, bool topmost = false)
        {
            try
            {
                // Starts at Int32.MaxValue so that when neither limit is set the notice is never
                // shown.
                int nDaysLeft = Int32.MaxValue;

                // A negative DurationLeft is ignored, while a non-negative one becomes the
                // starting bound.
                if (lc.DurationLeft >= 0)
                {
                    nDaysLeft = lc.DurationLeft;
                }

                if (lc.Expiration != DateTime.MinValue)
                {
                    // Takes the smaller bound, counted in whole calendar days. Example:
                    // DurationLeft 30 and expiry 20 days from today give 20, which is outside the
                    // window, while DurationLeft -1 and expiry in 10 days give 10, which shows the
                    // notice.
                    nDaysLeft = Math.Min((lc.Expiration - DateTime.Now.Date).Days, nDaysLeft);
                }

                // The notice appears only from 14 days down to 0 inclusive; an already expired
                // license (negative days) falls to the else branch.
                if (nDaysLeft <= 14 && nDaysLeft >= 0)
                {
                    //Skippable notification
                    MsgBox.Create().ShowSkippable(
                                    LicProductToSkipMsgEnumMapper(lc.Product),
                                    string.Format(LocalLRS.GetStr("licenseExpirationNotification"), nDaysLeft),
                                    AppName,
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Exclamation,
                                    MessageBoxDefaultButton.Button1,
                                    MessageBoxOptions.DefaultDesktopOnly,
                                    helpLink: null,
                                    topmost: topmost);
                }
                else
                {
                    // Outside the window the product's skip state is reset, which is done through
                    // the same product mapping used for the notice.
                    MsgBox.MsgBoxFactoryInstance.MsgSkipUnSet(LicProductToSkipMsgEnumMapper(lc.Product));
                }
            }
            catch (Exception)
            {
                //For any reason the mesage does not need to be displayed - eat it!
            }
        }

        /// <summary>
        /// Only three products have their own skippable message; every other product maps to none.
        /// </summary>
        private static SkippableMsg LicProductToSkipMsgEnumMapper(LIC_PRODUCTS prod)
        {
            switch (prod)
            {
                case LIC_PRODUCTS.base_bom_Edge:
                    return SkippableMsg.LicSkipMsg_base_bom_Edge;

                case LIC_PRODUCTS.base_pm_Siemens:
                    return SkippableMsg.LicSkipMsg_base_pm_Siemens;

                case LIC_PRODUCTS.base_StdParts_Siemens:
                    return SkippableMsg.LicSkipMsg_base_StdParts_Siemens;
                
                default:
                    return SkippableMsg.none;
            }
        }

        public static bool StartCheck(LicenseClient lic, bool bUseCad, bool bUseDB, string strAppName = null,
                                      LIC_PRODUCTS licProduct = LIC_PRODUCTS.UNDEF)
        {
            // The MDAC check comes first, so its failure is reported even when lic is null, while
            // a null lic alone returns false without any message.
            if (strAppName == null)
            {
                strAppName = Branding.AppName;
            }

            if (!RegServer.IsCorrectMDACVersion())
            {
                MsgBox.Create().Show(RegServer.GetMDACMessage(), MessageBoxIcon.Exclamation, strAppName);
                return false;
            }

            if (lic == null)
            {
                return false;
            }

            string strMessage = "";

            // Errors from the steps below are collected into strMessage instead of returning at
            // once, so all of them are shown together in one box.
            Settings.LOAD_SETTINGS_RESULT rv = Settings.LoadSettings(lic, false, licProduct);
            if (rv == Settings.LOAD_SETTINGS_RESULT.OK)
            {
                //start db cache...
                if (Settings.UseDatabase || !bUseDB)
                {
                    try
                    {
                        DBCache.UseDB = bUseDB;

                    }
                    catch (Exception e)
                    {
                        strMessage += e.Message + "\r\n";
                    }
                }
                else
                {
                    strMessage += LocalLRS.GetStr("strAppRequiresDB") + "\r\n";
                }

                //Init file management
                try
                {
                    // A managed file platform is set up only for Teamcenter; other platforms need
                    // no step here.
                    if (Settings.TargetPlatform == Settings.ETargetPlatform.Teamcenter)
                    {
                        FileServer.InitManagedPlatform(new AlleVia.Base.TeamCenterFileMan());
                    }
                }
                catch (Exception e)
                {
                    strMessage += e.Message + "\r\n";
                }


            }
            else if (lic.Status == LicenseClient.LIC_CLIENT_STATUS.NoServiceSelectedError)
            {
                // When settings fail to load, the missing-server case gets its own message; any
                // other result indexes the message table by the enum's integer value.
                strMessage = LocalLRS.GetStr("strErrorNoServerSelected");
            }
            else
            {
                strMessage = Settings.LRS_LOAD_SETTINGS_MSGS[(int)rv];
            }
            
            //Setting for the default UOM when Inch.
            AlleVia.Common.Streams.PipingStream.SetDefaultLengthUnit(General.DefaultInchUnit);

            //Eventually
            if (!String.IsNullOrEmpty(strMessage))
            {
                MsgBox.Create().Show(strMessage, strAppName,
                                     MessageBoxButtons.OK, MessageBoxIcon.Error,
                                     MessageBoxDefaultButton.Button1, (MessageBoxOptions)0x40000, helpLink: null, topmost: true);
                try
                {
                    // On any failure a license acquired earlier is given back; errors during
                    // release are ignored so that false is still returned.
                    lic.ReleaseLicense();
                }
                catch { } 
                return false;
            }

            return true;
        }
        //END

        /// <summary>
        /// External Install Check
        /// </summary>
        /// <param name="projName"></param>
        /// <returns></returns>
        public static bool ExternCheck(string projName)
        {
            // The user-level value takes precedence, and the machine-level value is read only when
            // the user value is missing or empty.
            string strLauncher = RegServer.GetUserSetting(projName, PROJ_LAUNCHER_KEY, "");
            if (String.IsNullOrEmpty(strLauncher))
            {
                strLauncher = RegServer.GetMachineSetting(projName, PROJ_LAUNCHER_KEY, "");
            }

            if (!String.IsNullOrEmpty(strLauncher))
            {
                try
                {
                    //CALL EXTERNAL APP
                    Process.Start(strLauncher);
                    // True means only that Process.Start did not throw, not that the launched
                    // program succeeded.
                    return true;
                }
                catch (Exception)
                {
                    return false;
                }
            }

            // False when no launcher is configured for the project.
            return false;
        }
        //END External Install Check


        #region IDisposable Members

        public virtual void Dispose()
        {
            // Releases and clears the shared license, then releases the single-instance lock taken
            // in Start.
            if (m_lic != null)
            {
                try
                {
                    m_lic.ReleaseLicense();
                }
                catch (Exception)
                {

                }
                m_lic = null;
            }

            Base.Utils.ReleaseSingleInstance();
        }

        #endregion
    }

    public class BugLogMan : MessageLogMan
    {
        public BugLogMan()
            : base(true)
        {

        }

        public override void Log(Exception ex, LOG_MODE lmFilter = LOG_MODE.ALL)
        {
            try
            {
                // Shows the exception in a modal bug-report dialog with the application name and
                // version.
                frmBugMan bugmanform = new frmBugMan(ex, Branding.AppName, Application.ProductVersion);
                bugmanform.ShowDialog();
            }
            catch
            {
                // If the dialog cannot be created or shown, the base logger records the message
                // and the full exception text.
                base.Log(ex.Message, Microsoft.VisualBasic.MsgBoxStyle.Exclamation, LOG_MODE.ALL, ex.ToString());
            }
        }

        public override void Log(FilterLangException ex, LOG_MODE lmFilter = LOG_MODE.ALL)
        {
            // Casting to Exception routes this exception type to the bug-report overload above.
            Log(ex as Exception, lmFilter);
        }

        public override void Log(MultiLangException ex, LOG_MODE lmFilter = LOG_MODE.ALL)
        {
            // Casting to Exception routes this exception type to the bug-report overload, which is
            // how the MultiLangException caught in Start reaches the dialog if it is logged
            // through here.
            Log(ex as Exception, lmFilter);
        }
    }
}
