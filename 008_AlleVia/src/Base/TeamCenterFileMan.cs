/*
 * Connects a file-management layer to a running CAD application's Teamcenter interface and answers
 * identity queries through it: validating identifiers, filling defaults, assigning IDs and reading
 * the cache path. The application object, the TCE object, the launch flag and the version flags
 * are static, so every instance shares one connection. Init fills these lazily, and get_tce runs
 * Init again whenever the cached TCE object is null or a mode call on it throws. The mfk flag is
 * set when the server's major version is 10 or higher, and it switches Validate, FillDefaults,
 * ResolveUID and AssignItemID to item-type, pattern and multi-field-key handling. BeforeCall and
 * AfterCall bracket work with a nesting counter, so alerts are silenced once and restored only
 * when the outermost call ends.
 */
using SolidEdge.Framework.Interop;
using AlleVia.SMAP.Base;
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Windows.Forms;
using AlleVia.SMAP.Base.Controls;
using AlleVia.Common;
using Application = SolidEdge.Framework.Interop.Application;
using Utils = AlleVia.SMAP.Base.Utils;

namespace AlleVia.Base
{
    public partial class TeamCenterFileMan : ManagedFileMan
    {
        public TeamCenterFileMan()
        {
        }

        /// <summary>
        /// Nesting depth of BeforeCall/AfterCall pairs. Only going from 0 to 1 saves and silences
        /// alerts, and only dropping back to 0 restores them. This field belongs to each instance,
        /// while the application it acts on is static and shared.
        /// </summary>
        private int nDACount;
        protected static Application se_app;
        /// <summary>
        /// True when Init had to start the application instead of attaching to one. Init uses it to
        /// decide whether to log in, and the finalizer uses it to decide whether to quit.
        /// </summary>
        protected static bool bCreated;
        /// <summary>
        /// Cached TCE object shared by all instances. Null means the next get_tce runs Init again.
        /// </summary>
        private static SolidEdgeTCE m_tce;
        private static string tcVersion;
        private static int tcMajorVer;
        /// <summary>
        /// True once the reported major version is 10 or more. Until the version is read
        /// successfully it keeps its static default of false.
        /// </summary>
        protected static bool mfk;
        public const string URI_ROOT = "tc";
        /// <summary>
        /// Alert setting saved by the outermost BeforeCall and put back by the matching AfterCall.
        /// </summary>
        private bool bDA = true;

        protected override void BeforeCall()
        {
            try
            {
                // Nested calls only increment the counter, so the saved value is the user's
                // original setting and not the false value already in force.
                if (se_app != null & nDACount <= 0)
                {
                    bDA = se_app.DisplayAlerts;
                    se_app.DisplayAlerts = false;
                }
                nDACount++;
            }
            catch (Exception ex)
            {
                // If the application cannot be read, AfterCall will restore alerts to true.
                bDA = true;
            }
        }

        protected override void AfterCall()
        {
            try
            {
                // The counter is decremented before the check, so for three nested BeforeCalls
                // only the third AfterCall brings it to 0 and restores alerts. Any failure, for
                // example a null application, is swallowed.
                nDACount--;
                if (nDACount <= 0)
                {
                    se_app.DisplayAlerts = bDA;
                }
            }
            catch (Exception ex)
            {
            }
        }

       
        protected SolidEdgeTCE tce
        {
            get
            {
                // NO_CHECK only makes sure the object exists; it neither reads nor changes the
                // Teamcenter mode.
                return @get_tce(COM_CHECK.NO_CHECK);
            }
        }

        /// <summary>
        /// Loops until a TCE object is cached. At CHECK_CREATE and above it reads the mode. At
        /// CHECK_SET and above it also turns the mode on when it is off, if BeforeSetManagedMode
        /// agrees, and marks the window caption. An exception from Init propagates to the caller.
        /// </summary>
        protected SolidEdgeTCE get_tce(COM_CHECK nCheckMode)
        {
            bool tcMode = false;
            do
            {
                if (m_tce == null)
                {
                    Init();
                }

                if (m_tce != null)
                {
                    Utils.WaitFor("edge", 2500);
                    if (nCheckMode >= COM_CHECK.CHECK_CREATE)
                    {
                        try
                        {
                            m_tce.GetTeamCenterMode(out tcMode);
                            // This relies on CHECK_SET ordering at or above CHECK_CREATE, so
                            // CHECK_SET does both the read and the switch.
                            if (nCheckMode >= COM_CHECK.CHECK_SET & (!tcMode))
                            {
                                if (BeforeSetManagedMode())
                                {
                                    m_tce.SetTeamCenterMode(true);
                                    FixCadCaption(true);
                                }
                            }

                            return m_tce;
                        }
                        catch (Exception ex)
                        {
                            // Dropping the cached object makes the loop condition true, so
                            // continue runs Init again and reconnects before retrying the mode
                            // calls.
                            m_tce = null;
                            continue;
                        }
                    }

                    return m_tce;
                }
            }
            while (m_tce == null);

            return m_tce;
        }

        /// <summary>
        /// First probes the cached application and reconnects or launches it if needed, then
        /// obtains the TCE object and reads the server version. TCE failures clear m_tce and are
        /// raised as WebUploadException.
        /// </summary>
        public override void Init()
        {
            try
            {
                // Reading Visible serves as a liveness probe. A released or exited COM object, or
                // a null field, throws here and forces a new connection below.
                bool visible = se_app.Visible;
            }
            catch (Exception ex)
            {
                se_app = null;
            }

            if (se_app == null)
            {
                AlleVia.SMAP.Base.Cad.SolidEdge se = new AlleVia.SMAP.Base.Cad.SolidEdge();
                // bCreated records whether this process launched the application, which later
                // decides login and quitting.
                if (!se.IsConnected())
                {
                    bCreated = true;
                    se.Connect(false);
                }
                else
                {
                    bCreated = false;
                }

                // The running instance is the one the CAD layer is connected to (Mono finds no
                // running instance through GetObject).
                try
                {
                    se_app = (Application)se.oUnicad.CADAppCOMObject;
                }
                catch (Exception ex2)
                {
                    // If the connected instance yields no usable COM object, a new instance is
                    // launched and marked as created.
                    bCreated = true;
                    se.Connect(false);
                    se_app = (Application)se.oUnicad.CADAppCOMObject;
                }
            }

            if (m_tce == null)
            {
                // Saved so the finally block can restore the user's alert setting whether or not
                // the setup succeeds.
                bool displayAlerts = se_app.DisplayAlerts;
                try
                {
                    bool tcMode = false;
                    // For an instance this process started, alerts are turned on and Teamcenter
                    // mode is turned on temporarily so ValidateLogin can run with empty arguments.
                    // The mode is then switched back off if it was off before. An attached
                    // instance is used as it is, with alerts off.
                    if (bCreated)
                    {
                        se_app.DisplayAlerts = true;
                        m_tce = se_app.SolidEdgeTCE;
                        m_tce.GetTeamCenterMode(out tcMode);
                        if (!tcMode)
                        {
                            m_tce.SetTeamCenterMode(true);
                        }

                        m_tce.ValidateLogin("", "", "", "", "");
                        if (!tcMode)
                        {
                            m_tce.SetTeamCenterMode(tcMode);
                        }
                    }
                    else
                    {
                        se_app.DisplayAlerts = false;
                        m_tce = se_app.SolidEdgeTCE;
                    }

                    try
                    {
                        string s = null;
                        tcVersion = null;
                        m_tce.GetTeamcenterVersion(ref s, ref tcVersion);
                        // Drops the first two characters of the version string, parses the rest as
                        // a number and floors it to get the major version. mfk then holds exactly
                        // when that number is 10 or more.
                        tcMajorVer = Convert.ToInt32(Math.Floor(Convert.ToDouble(s.Substring(2))));
                        mfk = (tcMajorVer >= 10);
                    }
                    catch (Exception ex4)
                    {
                        // A version failure is only logged. tcMajorVer and mfk keep their earlier
                        // static values.
                        BaseFileMan.Log("TeamCenter:Exception [" + ex4.ToString() + "]", EventLogEntryType.Error, 2);
                    }
                }
                catch (Exception ex5)
                {
                    // Clearing m_tce makes the next access retry the whole setup instead of
                    // reusing a half-initialised object.
                    BaseFileMan.Log("TeamCenter:Exception [" + ex5.ToString() + "]", EventLogEntryType.Error, 2);
                    m_tce = null;
                    throw new WebUploadException("Teamcenter", ex5.Message, true);
                }
                finally
                {
                    se_app.DisplayAlerts = displayAlerts;
                }
            }
        }

        /// <summary>
        /// Quits only an instance this process launched that is still hidden, so a window the user
        /// can see stays open. Because the fields are static, any instance's finalizer acts on the
        /// shared application.
        /// </summary>
        ~TeamCenterFileMan()
        {
            if (bCreated & se_app != null)
            {
                try
                {
                    if (!se_app.Visible)
                    {
                        se_app.Quit();
                    }
                }
                catch (Exception ex)
                {
                    BaseFileMan.Log("TeamCenter:Exception [" + ex.ToString() + "]", EventLogEntryType.Error, 2);
                }
            }
        }

        protected override string CadCaption
        {
            get
            {
                return " - Teamcenter";
            }
        }

        public override string PathCaption
        {
            get
            {
                return "Teamcenter";
            }
        }

        /// <summary>
        /// Appends or strips the CadCaption suffix and does nothing if the caption is already in
        /// the wanted state. For example, "X" becomes "X - Teamcenter", a second call with true
        /// leaves it unchanged, and a call with false turns it back into "X". All errors are
        /// ignored.
        /// </summary>
        protected override void FixCadCaption(bool tc)
        {
            try
            {
                if (se_app != null)
                {
                    if (tc)
                    {
                        if (!se_app.Caption.EndsWith(CadCaption))
                        {
                            se_app.Caption += CadCaption;
                        }
                    }
                    else
                    {
                        if (se_app.Caption.EndsWith(CadCaption))
                        {
                            se_app.Caption = se_app.Caption.Substring(0, se_app.Caption.Length - CadCaption.Length);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }
        }

        public override string URI_SCHEME
        {
            get
            {
                return "tc://";
            }
        }

        /// <summary>
        /// Builds "prefix - Teamcenter [file name]", where the prefix is the UID joined with "/".
        /// If GetUID throws or yields an empty string, only "Teamcenter [file name]" is returned.
        /// </summary>
        public override string GetDisplayPath(UriPath up)
        {
            string prefix = "";
            try
            {
                prefix = GetUID(up).ToString("/", false);
            }
            catch (Exception ex)
            {
            }

            if (Microsoft.VisualBasic.Strings.Len(prefix) > 0)
            {
                prefix += " - ";
            }

            return prefix + "Teamcenter [" + GetFileName(up.ToString()) + "]";
        }

        public override bool ActiveMode
        {
            get
            {
                // Errors reading the mode are logged and reported as false, so a lost connection
                // reads as "not active".
                bool result;
                try
                {
                    bool tcMode = false;
                    get_tce(COM_CHECK.NO_CHECK).GetTeamCenterMode(out tcMode);
                    result = tcMode;
                }
                catch (Exception ex)
                {
                    BaseFileMan.Log("TeamCenter:Exception [" + ex.ToString() + "]", EventLogEntryType.Error, 2);
                    result = false;
                }

                return result;
            }
            // CHECK_CREATE makes sure the object exists without get_tce switching the mode on by
            // itself. The mode is then read back, and the caption changes only if the new mode
            // actually took effect.
            set
            {
                get_tce(COM_CHECK.CHECK_CREATE).SetTeamCenterMode(value);
                if (ActiveMode == value)
                {
                    FixCadCaption(value);
                }
            }
        }

        protected bool GetAllowLongerIDName()
        {
            // Each row of the array holds a preference name in column 0, and the call fills the
            // value into column 1. Only the first row's value is converted and returned.
            dynamic prefs = new object[2, 2];
            prefs[0, 0] = "TC_Allow_Longer_ID_Name";
            prefs[1, 0] = "SEEC_BOM_Synchronize";
            tce.GetSEECOrTCPreferenceValues(ref prefs);
            return Convert.ToBoolean(prefs[0, 1]);
        }

        protected override DialogResult ErrMsg(UID ui, string lrsMsg, MessageBoxButtons btns)
        {
            // Falls back to "#<key>" when no localized text exists, then puts "Teamcenter" into
            // placeholder {0} and appends the full UID text.
            string msg = LocalLRS.GetStr(lrsMsg, "#<" + lrsMsg + ">", Language.Default);
            msg = string.Format(msg, "Teamcenter") + "\r\n\r\n" + ui.ToString("/", true) + "\r\n";
            // In MultiGenMode, OK becomes OKCancel and YesNo becomes YesNoCancel, so the caller
            // can receive Cancel and an abort hint is shown. Other button sets are left unchanged.
            if (MultiGenMode)
            {
                switch (btns)
                {
                    case MessageBoxButtons.OK:
                        btns = MessageBoxButtons.OKCancel;
                        break;
                    case MessageBoxButtons.YesNo:
                        btns = MessageBoxButtons.YesNoCancel;
                        break;
                }

                msg = msg + "\r\n" + Singleton<LRS>.Instance["tcMultiGenAbort", "#<tcMultiGenAbort>"];
            }

            return MsgBox.Create().Show(msg, LogMan.strApp, btns, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, null, HelpNavigator.Index, true, null);
        }

        /// <summary>
        /// ItemID and RevID may be 128 characters when the server preference allows longer IDs,
        /// otherwise 32. ItemName is always 32. Any other field throws NotSupportedException. Each
        /// call queries the preference again.
        /// </summary>
        public override int GetMaxLength(UID_FIELD f)
        {
            switch (f)
            {
                case UID_FIELD.ItemID:
                case UID_FIELD.RevID:
                    {
                        bool allowLongerIDName = GetAllowLongerIDName();
                        int result;
                        if (allowLongerIDName)
                        {
                            result = 128;
                        }
                        else
                        {
                            result = 32;
                        }

                        return result;
                    }

                case UID_FIELD.ItemName:
                    return 32;
            }

            throw new NotSupportedException(f.ToString());
        }

        /// <summary>
        /// With mfk set, the server checks run first in this order: empty item type, unknown item
        /// type, item ID pattern, revision pattern. A failing server query is only logged and its
        /// check is skipped. The base validation runs next, and a complete result is then checked
        /// for multi-field keys.
        /// </summary>
        public override UID_VALID Validate(UID ui)
        {
            UID_VALID result;
            if (mfk)
            {
                if (string.IsNullOrEmpty(ui.ItemType))
                {
                    result = UID_VALID.UID_ITEM_TYPE_EMPTY;
                    return result;
                }

                try
                {
                    string itemTypesXml = "";
                    string defaultItemType = "";
                    tce.GetItemTypesInfo(ref itemTypesXml, ref defaultItemType);
                    // The server's default type is accepted without parsing the type list.
                    if (ui.ItemType != null && ui.ItemType != defaultItemType)
                    {
                        DataSet dataSet = new DataSet();
                        dataSet.ReadXml(new MemoryStream(Encoding.Default.GetBytes(itemTypesXml)));
                        // The type list XML is loaded into a DataSet and the "Value" table is
                        // filtered on Value_text. Single quotes are doubled so that a type such as
                        // a'b becomes the filter Value_text='a''b'.
                        if (dataSet.Tables["Value"].Select("Value_text='" + ui.ItemType.Replace("'", "''") + "'").Length == 0)
                        {
                            result = UID_VALID.UID_ITEM_TYPE_INVALID;
                            return result;
                        }
                    }
                }
                catch (Exception ex)
                {
                    BaseFileMan.Log("TeamCenter:Exception [" + ex.ToString() + "]", EventLogEntryType.Error, 2);
                }

                try
                {
                    object itemIdPatterns = null;
                    object revIdPatterns = null;
                    tce.GetItemIDAndRevisionPatterns(ui.ItemType, ref itemIdPatterns, ref revIdPatterns);
                    // A pattern is checked only when it is set and the server returned a list. An
                    // IndexOf result below 0 means the pattern is not in that list.
                    if (!string.IsNullOrEmpty(ui.ItemIDPattern) && itemIdPatterns != null && Array.IndexOf((Array)itemIdPatterns, ui.ItemIDPattern) < 0)
                    {
                        result = UID_VALID.UID_ITEMID_PATTERN_INVALID;
                        return result;
                    }

                    if (!string.IsNullOrEmpty(ui.RevIDPattern) && revIdPatterns != null && Array.IndexOf((Array)revIdPatterns, ui.RevIDPattern) < 0)
                    {
                        result = UID_VALID.UID_REV_PATTERN_INVALID;
                        return result;
                    }
                }
                catch (Exception ex2)
                {
                    BaseFileMan.Log("TeamCenter:Exception [" + ex2.ToString() + "]", EventLogEntryType.Error, 2);
                }
            }

            result = base.Validate(ui);

            if (result == UID_VALID.UID_COMPLETE & mfk)
            {
                string[] mfkNames = MFKNames(ui.ItemType);
                if (mfkNames != null)
                {
                    // Key attributes must have at least one row per key name, and column 1 must be
                    // non-empty in each of the first mfkNames.Length rows.
                    if (ui.MFKAttributes == null)
                    {
                        result = UID_VALID.UID_MFK_INVALID;
                        return result;
                    }

                    if (ui.MFKAttributes.GetLength(0) < mfkNames.Length)
                    {
                        result = UID_VALID.UID_MFK_INVALID;
                        return result;
                    }

                    for (int i = 0; i <= mfkNames.Length - 1; i++)
                    {
                        if (string.IsNullOrEmpty(ui.MFKAttributes[i, 1]))
                        {
                            result = UID_VALID.UID_MFK_INVALID;
                            return result;
                        }
                    }

                    object[,] pdmPropSet = ui.GetMFKAttributes();
                    object keyStatus = null;
                    object propSet = pdmPropSet;
                    // The server returns one status row per attribute row, with a code in column
                    // 1. Code 0 passes, 1 means invalid and 2 means override. The first row with 1
                    // or 2 decides the result, and any other code counts as passing.
                    tce.ValidateKeyProperties(ref propSet, ui.RevID, ui.ItemType, ref keyStatus);
                    int upperBound = pdmPropSet.GetLength(0) - 1;
                    int row = 0;
                    while (true)
                    {
                        if (row > upperBound)
                        {
                            break;
                        }
                        
                        switch (Convert.ToInt32(((object[,])keyStatus)[row, 1]))
                        {
                            case 0:
                                break;
                            case 1:
                                result = UID_VALID.UID_MFK_INVALID;
                                return result;
                            case 2:
                                result = UID_VALID.UID_MFK_OVERRIDE;
                                return result;
                        }
                        row += 1;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Works only when mfk is set. Each empty field is taken from Settings first, otherwise
        /// from the server's default type or its first pattern. Pattern lookup failures are ignored
        /// and leave the field empty. If syncPath names an existing local file, any fields still
        /// empty are then filled from that file.
        /// </summary>
        public override void FillDefaults(ref UID ui, string syncPath = null)
        {
            if (mfk)
            {
                if (string.IsNullOrEmpty(ui.ItemType))
                {
                    if (!string.IsNullOrEmpty(Settings.ManagedItemType))
                    {
                        ui.ItemType = Settings.ManagedItemType;
                    }
                    else
                    {
                        string itemTypesXml = "";
                        // The second ref argument writes the server's default item type straight
                        // into ui.ItemType.
                        tce.GetItemTypesInfo(ref itemTypesXml, ref ui.ItemType);
                    }
                }

                if (string.IsNullOrEmpty(ui.ItemIDPattern))
                {
                    if (!string.IsNullOrEmpty(Settings.ManagedItemIDPattern))
                    {
                        ui.ItemIDPattern = Settings.ManagedItemIDPattern;
                    }
                    else
                    {
                        try
                        {
                            object itemIdPatterns = null;
                            object revIdPatterns = null;
                            tce.GetItemIDAndRevisionPatterns(ui.ItemType, ref itemIdPatterns, ref revIdPatterns);
                            if (itemIdPatterns != null)
                            {
                                // The first pattern the server lists becomes the default.
                                ui.ItemIDPattern = (string)((object[])itemIdPatterns)[0];
                            }
                        }
                        catch (Exception ex)
                        {
                        }
                    }
                }

                if (string.IsNullOrEmpty(ui.RevIDPattern))
                {
                    if (!string.IsNullOrEmpty(Settings.ManagedRevisionPattern))
                    {
                        ui.RevIDPattern = Settings.ManagedRevisionPattern;
                    }
                    else
                    {
                        try
                        {
                            object itemIdPatterns = null;
                            object revIdPatterns = null;
                            tce.GetItemIDAndRevisionPatterns(ui.ItemType, ref itemIdPatterns, ref revIdPatterns);
                            if (revIdPatterns != null)
                            {
                                ui.RevIDPattern = (string)((object[])revIdPatterns)[0];
                            }
                        }
                        catch (Exception ex)
                        {
                        }
                    }
                }

                if (syncPath != null && FileServer.lfm.FileExists(new UriPath(syncPath)))
                {
                    SyncUID(syncPath, ref ui);
                }
            }
        }

        /// <summary>
        /// Fields still empty in ui are taken from the UID the file holds.
        /// </summary>
        private void SyncUID(string strFile, ref UID ui)
        {
            UID uiFile = new UID();
            ReadUID(strFile, ref uiFile);
            // Runs over every UID_FIELD, and fields already set in ui take priority. MFKAttributes
            // is copied only when ui has no attribute array at all.
            foreach (UID_FIELD f in Enum.GetValues(typeof(UID_FIELD)))
            {
                if (string.IsNullOrEmpty(ui.GetField(f)))
                    ui.SetField(f, uiFile.GetField(f));
            }
            if (ui.MFKAttributes == null)
                ui.MFKAttributes = uiFile.MFKAttributes;
        }

        /// <summary>
        /// With mfk set, an invalid key or an invalid type or pattern throws WebInvalidTCID. Its
        /// text is the UID or the mapped property name and value, and its flag is !MultiGenMode. An
        /// override result instead replaces values in place before resolution continues.
        /// </summary>
        protected override bool ResolveUID(ref UID ui, UID_VALID valid, UriPath tcp)
        {
            if (mfk)
            {
                switch (valid)
                {
                    case UID_VALID.UID_MFK_INVALID:

                        throw new WebInvalidTCID(ui.ToString("/", true), !MultiGenMode);

                    case UID_VALID.UID_MFK_OVERRIDE:
                        {
                            object[,] pdmPropSet = ui.GetMFKAttributes();
                            object keyStatus = null;
                            object propSet = pdmPropSet;
                            // The server is asked again so its status rows supply the replacement
                            // values.
                            tce.ValidateKeyProperties(ref propSet, ui.RevID, ui.ItemType, ref keyStatus);
                            string[,] keyStatusRows = (string[,])keyStatus;
                            int upperBound = pdmPropSet.GetLength(0) - 1;
                            for (int i = 0; i <= upperBound; i++)
                            {
                                switch (Convert.ToInt32(keyStatusRows[i, 1]))
                                {
                                    case 2:
                                        // For each row with code 2, the value the server gives in
                                        // column 2 replaces column 1 of the same row in
                                        // MFKAttributes.
                                        ui.MFKAttributes[i, 1] = keyStatusRows[i, 2];
                                        break;
                                }
                            }

                            break;
                        }

                    case UID_VALID.UID_ITEM_TYPE_INVALID:

                        // The message uses the property name that the local file's field map
                        // assigns to ItemType, giving text like name='value'.
                        throw new WebInvalidTCID(((PROP_ID)GetFieldMap(tcp.strLocalPath)[UID_FIELD.ItemType]).PropName + "='" + ui.ItemType + "'", !MultiGenMode);

                    case UID_VALID.UID_ITEMID_PATTERN_INVALID:

                        throw new WebInvalidTCID(((PROP_ID)GetFieldMap(tcp.strLocalPath)[UID_FIELD.ItemPattern]).PropName + "='" + ui.ItemIDPattern + "'", !MultiGenMode);

                    case UID_VALID.UID_REV_PATTERN_INVALID:

                        throw new WebInvalidTCID(((PROP_ID)GetFieldMap(tcp.strLocalPath)[UID_FIELD.RevIDPattern]).PropName + "='" + ui.RevIDPattern + "'", !MultiGenMode);
                }
            }

            // syncPath is null, so no file sync happens before base resolution. Syncing from tcp's
            // local path happens afterwards, filling only fields the resolution left empty.
            FillDefaults(ref ui, null);
            bool result = base.ResolveUID(ref ui, valid, tcp);
            if (mfk)
            {
                SyncUID(tcp.strLocalPath, ref ui);
            }

            return result;
        }

        protected override UID GetDocumentUID(UriPath mp)
        {
            string cachePath = GetCachePath(mp);
            UID result = default(UID);
            // The server is given the local cache path and returns only the item ID and the
            // revision.
            tce.GetDocumentUID(cachePath, out result.ItemID, out result.RevID);
            // No name comes back from the server, so ItemName copies ItemID.
            result.ItemName = result.ItemID;
            return result;
        }

        protected override void AssignItemID(ref UID ui)
        {
            // Version 10 and later assign by item type plus both patterns, while older servers get
            // only the item type. In both cases the server writes the ID and revision into ui
            // through the ref arguments.
            if (mfk)
            {
                tce.AssignItemIDAndRevUsingPatterns(ui.ItemType, ui.ItemIDPattern, ui.RevIDPattern, ref ui.ItemID, ref ui.RevID);
            }
            else
            {
                tce.AssignItemID(ui.ItemType, ref ui.ItemID, ref ui.RevID);
            }
        }

        public override string CachePath
        {
            get
            {
                string result = "";
                // CHECK_SET switches Teamcenter mode on, if BeforeSetManagedMode permits, before
                // the cache path is read.
                get_tce(COM_CHECK.CHECK_SET).GetPDMCachePath(out result);
                return result;
            }
        }
    }
}
