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

        private int nDACount;
        protected static Application se_app;
        protected static bool bCreated;
        private static SolidEdgeTCE m_tce;
        private static string tcVersion;
        private static int tcMajorVer;
        protected static bool mfk;
        public const string URI_ROOT = "tc";
        private bool bDA = true;

        protected override void BeforeCall()
        {
            // The counter lets nested calls share one save and restore. Only the outermost
            // BeforeCall saves DisplayAlerts and turns it off.
            try
            {
                bool flag = se_app != null & nDACount <= 0;
                if (flag)
                {
                    bDA = se_app.DisplayAlerts;
                    se_app.DisplayAlerts = false;
                }
                nDACount++;
            }
            catch (Exception ex)
            {
                // If saving fails, the value restored later defaults to alerts on.
                bDA = true;
            }
        }

        protected override void AfterCall()
        {
            try
            {
                nDACount--;
                // Restores only when the nesting count drops back to zero, pairing with the
                // outermost BeforeCall.
                bool flag = nDACount <= 0;
                if (flag)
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
                return @get_tce(COM_CHECK.NO_CHECK);
            }
        }

        protected SolidEdgeTCE get_tce(COM_CHECK nCheckMode)
        {
            bool flag = false;
            do
            {
                bool flag2 = m_tce == null;
                // Lazily connects on first use. If a readiness check below throws, the cached
                // interface is dropped and the loop connects again, so a lost COM connection is
                // retried instead of returned.
                if (flag2)
                {
                    Init();
                }

                bool flag3 = m_tce != null;
                if (flag3)
                {
                    // Waits up to 2500 ms on "edge" before the interface is used, so calls made
                    // right after a connect do not run ahead of the CAD program.
                    Utils.WaitFor("edge", 2500);
                    bool flag4 = nCheckMode >= COM_CHECK.CHECK_CREATE;
                    if (flag4)
                    {
                        try
                        {
                            flag = false;
                            m_tce.GetTeamCenterMode(out flag);
                            // The switch into managed mode happens only for Ready_Set and only
                            // while the mode is off; Ready alone just checks that the mode can be
                            // read.
                            bool flag5 = nCheckMode >= COM_CHECK.CHECK_SET & (!flag);
                            if (flag5)
                            {
                                // A false result from BeforeSetManagedMode leaves the mode off and
                                // still returns the interface, so callers must not assume managed
                                // mode is active.
                                bool flag6 = BeforeSetManagedMode();
                                if (flag6)
                                {
                                    m_tce.SetTeamCenterMode(true);
                                    FixCadCaption(true);
                                }
                            }

                            return m_tce;
                        }
                        catch (Exception ex)
                        {
                            // Clearing m_tce makes the next pass call Init, which re-attaches and
                            // rebuilds the interface.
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

        public override void Init()
        {
            // Reading Visible is a cheap liveness probe: if the cached application object has
            // died, the call throws and the stale reference is dropped.
            try
            {
                bool visible = se_app.Visible;
            }
            catch (Exception ex)
            {
                se_app = null;
            }

            bool flag = se_app == null;
            if (flag)
            {
                AlleVia.SMAP.Base.Cad.SolidEdge se = new AlleVia.SMAP.Base.Cad.SolidEdge();
                bool flag2 = !se.IsConnected();
                if (flag2)
                {
                    // bCreated records whether this process started the CAD instance. The
                    // finalizer uses it to quit only an instance it started, never one the user
                    // already had open.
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
                    bCreated = true;
                    se.Connect(false);
                    se_app = (Application)se.oUnicad.CADAppCOMObject;
                }
            }

            bool flag3 = m_tce == null;
            if (flag3)
            {
                // The original DisplayAlerts value is restored in the finally block whether the
                // setup below succeeds or fails.
                bool displayAlerts = se_app.DisplayAlerts;
                try
                {
                    bool flag4 = false;
                    bool flag5 = bCreated;
                    if (flag5)
                    {
                        se_app.DisplayAlerts = true;
                        m_tce = se_app.SolidEdgeTCE;
                        m_tce.GetTeamCenterMode(out flag4);
                        bool flag6 = !flag4;
                        if (flag6)
                        {
                            m_tce.SetTeamCenterMode(true);
                        }

                        m_tce.ValidateLogin("", "", "", "", "");
                        bool flag7 = !flag4;
                        if (flag7)
                        {
                            m_tce.SetTeamCenterMode(flag4);
                        }
                    }
                    else
                    {
                        // When attaching to an instance the user started, alerts are turned off so
                        // that getting the interface does not raise dialogs in the user's session.
                        se_app.DisplayAlerts = false;
                        m_tce = se_app.SolidEdgeTCE;
                    }

                    try
                    {
                        string s = null;
                        tcVersion = null;
                        m_tce.GetTeamcenterVersion(ref s, ref tcVersion);
                        // Only the text from index 2 onward is parsed, and the fraction is
                        // dropped, so a version string of "xx10.1" gives tcMajorVer 10. A failure
                        // here is logged and leaves tcMajorVer and mfk at their earlier values.
                        tcMajorVer = Convert.ToInt32(Math.Floor(Convert.ToDouble(s.Substring(2))));
                        // mfk turns on the multi-field-key handling used by Validate,
                        // FillDefaults, ResolveUID and AssignItemID. It requires major version 10
                        // or later.
                        mfk = (tcMajorVer >= 10);
                    }
                    catch (Exception ex4)
                    {
                        BaseFileMan.Log("TeamCenter:Exception [" + ex4.ToString() + "]", EventLogEntryType.Error, 2);
                    }
                }
                catch (Exception ex5)
                {
                    BaseFileMan.Log("TeamCenter:Exception [" + ex5.ToString() + "]", EventLogEntryType.Error, 2);
                    m_tce = null;
                    // m_tce is cleared before the throw so a later call attempts the full setup
                    // again.
                    throw new WebUploadException("Teamcenter", ex5.Message, true);
                }
                finally
                {
                    se_app.DisplayAlerts = displayAlerts;
                }
            }
        }

        ~TeamCenterFileMan()
        {
            // Runs on the finalizer thread. Only an instance this process started is quit, and
            // only when it is not visible, so a window the user brought up stays open.
            bool flag = bCreated & se_app != null;
            if (flag)
            {
                try
                {
                    bool visible = se_app.Visible;
                    if (!visible)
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

        protected override void FixCadCaption(bool tc)
        {
            try
            {
                bool flag = se_app == null;
                if (!flag)
                {
                    bool flag2 = tc;
                    if (flag2)
                    {
                        // The suffix is appended only when it is absent, so turning the mode on
                        // repeatedly does not stack the text. Turning it off removes exactly the
                        // suffix length, 13 characters for " - Teamcenter".
                        bool flag3 = !se_app.Caption.EndsWith(CadCaption);
                        if (flag3)
                        {
                            se_app.Caption += CadCaption;
                        }
                    }
                    else
                    {
                        bool flag4 = se_app.Caption.EndsWith(CadCaption);
                        if (flag4)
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

        public override string GetDisplayPath(UriPath up)
        {
            string text = "";
            try
            {
                // Any failure to read the UID leaves the prefix empty, so the result is just
                // "Teamcenter [name]" with no leading separator.
                text = GetUID(up).ToString("/", false);
            }
            catch (Exception ex)
            {
            }

            bool flag = Microsoft.VisualBasic.Strings.Len(text) > 0;
            if (flag)
            {
                text += " - ";
            }

            return text + "Teamcenter [" + GetFileName(up.ToString()) + "]";
        }

        public override bool ActiveMode
        {
            get
            {
                bool result;
                try
                {
                    bool flag = false;
                    get_tce(COM_CHECK.NO_CHECK).GetTeamCenterMode(out flag);
                    result = flag;
                }
                catch (Exception ex)
                {
                    BaseFileMan.Log("TeamCenter:Exception [" + ex.ToString() + "]", EventLogEntryType.Error, 2);
                    result = false;
                }

                return result;
            }
            set
            {
                get_tce(COM_CHECK.CHECK_CREATE).SetTeamCenterMode(value);
                // Reads the mode back instead of trusting the setter, so the caption changes only
                // when the switch actually took effect.
                bool flag = ActiveMode == value;
                if (flag)
                {
                    FixCadCaption(value);
                }
            }
        }

        protected bool GetAllowLongerIDName()
        {
            // Column 0 holds the preference names and column 1 receives the values. Only the first
            // row's value is read, even though two names are requested.
            dynamic obj = new object[2, 2];
            obj[0, 0] = "TC_Allow_Longer_ID_Name";
            obj[1, 0] = "SEEC_BOM_Synchronize";
            tce.GetSEECOrTCPreferenceValues(ref obj);
            return Convert.ToBoolean(obj[0, 1]);
        }

        protected override DialogResult ErrMsg(UID ui, string lrsMsg, MessageBoxButtons btns)
        {
            string text = LocalLRS.GetStr(lrsMsg, "#<" + lrsMsg + ">", Language.Default);
            text = string.Format(text, "Teamcenter") + "\r\n\r\n" + ui.ToString("/", true) + "\r\n";
            bool multiGenMode = MultiGenMode;
            if (multiGenMode)
            {
                switch (btns)
                {
                    case MessageBoxButtons.OK:
                        // In multi-generation mode a Cancel button is added so the user can abort
                        // the whole run; the appended text explains that choice.
                        btns = MessageBoxButtons.OKCancel;
                        break;
                    case MessageBoxButtons.YesNo:
                        btns = MessageBoxButtons.YesNoCancel;
                        break;
                }

                text = text + "\r\n" + Singleton<LRS>.Instance["tcMultiGenAbort", "#<tcMultiGenAbort>"];
            }

            return ((IMsgBox)MsgBox.Create()).Show(text, LogMan.strApp, btns, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, null, HelpNavigator.Index, true, null);
        }

        public override int GetMaxLength(UID_FIELD f)
        {
            switch (f)
            {
                case UID_FIELD.ItemID:
                case UID_FIELD.RevID:
                    {
                        bool allowLongerIDName = GetAllowLongerIDName();
                        int result;
                        // Item and revision IDs allow 128 characters when the preference is on,
                        // otherwise 32. This asks the server on every call.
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

        public override UID_VALID Validate(UID ui)
        {
            UID_VALID result;
            bool flag = mfk;
            if (flag)
            {
                bool flag2 = string.IsNullOrEmpty(ui.ItemType);
                if (flag2)
                {
                    result = UID_VALID.UID_ITEM_TYPE_EMPTY;
                    return result;
                }

                try
                {
                    string text = "";
                    string text2 = "";
                    tce.GetItemTypesInfo(ref text, ref text2);
                    // The server's default item type is accepted without a lookup. Any other type
                    // must appear as a Value_text row in the XML list.
                    bool flag3 = ui.ItemType != null && ui.ItemType != text2;
                    if (flag3)
                    {
                        DataSet dataSet = new DataSet();
                        dataSet.ReadXml(new MemoryStream(Encoding.Default.GetBytes(text)));
                        // Single quotes are doubled so an item type containing an apostrophe
                        // cannot break the DataSet filter expression.
                        bool flag4 = dataSet.Tables["Value"].Select("Value_text='" + ui.ItemType.Replace("'", "''") + "'").Length == 0;
                        if (flag4)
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
                    object obj = null;
                    object obj2 = null;
                    tce.GetItemIDAndRevisionPatterns(ui.ItemType, ref obj, ref obj2);
                    // A pattern is rejected only when one is set and the server returned a list
                    // that does not contain it. An empty pattern or a missing list passes.
                    bool flag5 = !string.IsNullOrEmpty(ui.ItemIDPattern) && obj != null && Array.IndexOf((Array)obj, ui.ItemIDPattern) < 0;
                    if (flag5)
                    {
                        result = UID_VALID.UID_ITEMID_PATTERN_INVALID;
                        return result;
                    }

                    bool flag6 = !string.IsNullOrEmpty(ui.RevIDPattern) && obj2 != null && Array.IndexOf((Array)obj2, ui.RevIDPattern) < 0;
                    if (flag6)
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
                string[] array = MFKNames(ui.ItemType);
                bool flag7 = array != null;
                if (flag7)
                {
                    bool flag8 = ui.MFKAttributes == null;
                    if (flag8)
                    {
                        result = UID_VALID.UID_MFK_INVALID;
                        return result;
                    }

                    // Fails when there are fewer attribute rows than key names. Each row's value
                    // in column 1 must also be non-empty.
                    bool flag9 = ui.MFKAttributes.GetLength(0) < array.Length;
                    if (flag9)
                    {
                        result = UID_VALID.UID_MFK_INVALID;
                        return result;
                    }

                    for (int i = 0; i <= array.Length - 1; i++)
                    {
                        bool flag10 = string.IsNullOrEmpty(ui.MFKAttributes[i, 1]);
                        if (flag10)
                        {
                            result = UID_VALID.UID_MFK_INVALID;
                            return result;
                        }
                    }

                    object[,] pdmPropSet = ui.GetMFKAttributes();
                    object obj3 = null;
                    object propSet = pdmPropSet;
                    // The server reports a status per key property in column 1 of the output: 0
                    // means fine, 1 means missing and 2 means mismatch. The first non-zero status
                    // decides the result.
                    tce.ValidateKeyProperties(ref propSet, ui.RevID, ui.ItemType, ref obj3);
                    int upperBound = pdmPropSet.GetLength(0) - 1;
                    int num = 0;
                    while (true)
                    {
                        int num2 = num;
                        int num3 = upperBound;
                        if (num2 > num3)
                        {
                            break;
                        }
                        
                        switch (Convert.ToInt32(((object[,])obj3)[num, 1]))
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
                        num += 1;
                    }
                }
            }

            return result;
        }

        public override void FillDefaults(ref UID ui, string syncPath = null)
        {
            bool flag = mfk;
            if (flag)
            {
                bool flag2 = string.IsNullOrEmpty(ui.ItemType);
                if (flag2)
                {
                    bool flag3 = !string.IsNullOrEmpty(Settings.ManagedItemType);
                    if (flag3)
                    {
                        ui.ItemType = Settings.ManagedItemType;
                    }
                    else
                    {
                        string text = "";
                        // With no configured type, the server's default item type is written
                        // straight into ui.ItemType.
                        tce.GetItemTypesInfo(ref text, ref ui.ItemType);
                    }
                }

                bool flag4 = string.IsNullOrEmpty(ui.ItemIDPattern);
                if (flag4)
                {
                    bool flag5 = !string.IsNullOrEmpty(Settings.ManagedItemIDPattern);
                    if (flag5)
                    {
                        ui.ItemIDPattern = Settings.ManagedItemIDPattern;
                    }
                    else
                    {
                        try
                        {
                            object obj = null;
                            object obj2 = null;
                            tce.GetItemIDAndRevisionPatterns(ui.ItemType, ref obj, ref obj2);
                            bool flag6 = obj != null;
                            if (flag6)
                            {
                                ui.ItemIDPattern = (string)((object[])obj)[0];
                            }
                        }
                        catch (Exception ex)
                        {
                        }
                    }
                }

                bool flag7 = string.IsNullOrEmpty(ui.RevIDPattern);
                if (flag7)
                {
                    bool flag8 = !string.IsNullOrEmpty(Settings.ManagedRevisionPattern);
                    if (flag8)
                    {
                        ui.RevIDPattern = Settings.ManagedRevisionPattern;
                    }
                    else
                    {
                        try
                        {
                            object obj3 = null;
                            object obj4 = null;
                            tce.GetItemIDAndRevisionPatterns(ui.ItemType, ref obj3, ref obj4);
                            bool flag9 = obj4 != null;
                            if (flag9)
                            {
                                ui.RevIDPattern = (string)((object[])obj4)[0];
                            }
                        }
                        catch (Exception ex)
                        {
                        }
                    }
                }

                // Existing values are synchronised from the file only when syncPath names a file
                // that exists.
                bool flag10 = syncPath != null && FileServer.lfm.FileExists(new UriPath(syncPath));
                if (flag10)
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
            foreach (UID_FIELD f in Enum.GetValues(typeof(UID_FIELD)))
            {
                if (string.IsNullOrEmpty(ui.GetField(f)))
                    ui.SetField(f, uiFile.GetField(f));
            }
            if (ui.MFKAttributes == null)
                ui.MFKAttributes = uiFile.MFKAttributes;
        }

        protected override bool ResolveUID(ref UID ui, UID_VALID valid, UriPath tcp)
        {
            bool flag = mfk;
            if (flag)
            {
                switch (valid)
                {
                    case UID_VALID.UID_MFK_INVALID:

                        // A missing key value cannot be repaired here. In multi-generation mode
                        // the exception is created with the flag off so the run can carry on.
                        throw new WebInvalidTCID(ui.ToString("/", true), !MultiGenMode);

                    case UID_VALID.UID_MFK_OVERRIDE:
                        {
                            object[,] pdmPropSet = ui.GetMFKAttributes();
                            object obj = null;
                            object propSet = pdmPropSet;
                            tce.ValidateKeyProperties(ref propSet, ui.RevID, ui.ItemType, ref obj);
                            string[,] array = (string[,])obj;
                            int upperBound = pdmPropSet.GetLength(0) - 1;
                            for (int i = 0; i <= upperBound; i++)
                            {
                                // Only mismatched properties (status 2) are corrected: they are
                                // overwritten with the server's value from column 2.
                                switch (Convert.ToInt32(array[i, 1]))
                                {
                                    case 2:
                                        ui.MFKAttributes[i, 1] = array[i, 2];
                                        break;
                                }
                            }

                            break;
                        }

                    case UID_VALID.UID_ITEM_TYPE_INVALID:

                        throw new WebInvalidTCID(((PROP_ID)GetFieldMap(tcp.strLocalPath)[UID_FIELD.ItemType]).PropName + "='" + ui.ItemType + "'", !MultiGenMode);

                    case UID_VALID.UID_ITEMID_PATTERN_INVALID:

                        throw new WebInvalidTCID(((PROP_ID)GetFieldMap(tcp.strLocalPath)[UID_FIELD.ItemPattern]).PropName + "='" + ui.ItemIDPattern + "'", !MultiGenMode);

                    case UID_VALID.UID_REV_PATTERN_INVALID:

                        throw new WebInvalidTCID(((PROP_ID)GetFieldMap(tcp.strLocalPath)[UID_FIELD.RevIDPattern]).PropName + "='" + ui.RevIDPattern + "'", !MultiGenMode);
                }
            }

            // Defaults are filled before the base resolution so it works with a complete type and
            // patterns. The result is then re-synced with the local file.
            FillDefaults(ref ui, null);
            bool result = base.ResolveUID(ref ui, valid, tcp);
            bool flag2 = mfk;
            if (flag2)
            {
                SyncUID(tcp.strLocalPath, ref ui);
            }

            return result;
        }

        protected override UID GetDocumentUID(UriPath mp)
        {
            string cachePath = GetCachePath(mp);
            UID result = default(UID);
            tce.GetDocumentUID(cachePath, out result.ItemID, out result.RevID);
            // The server returns no name here, so the item ID is used as the display name.
            result.ItemName = result.ItemID;
            return result;
        }

        protected override void AssignItemID(ref UID ui)
        {
            bool flag = mfk;
            if (flag)
            {
                // From version 10 on, IDs are generated from the chosen item and revision
                // patterns; older servers use the type alone.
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
                // Requesting the cache path makes sure managed mode is switched on first.
                get_tce(COM_CHECK.CHECK_SET).GetPDMCachePath(out result);
                return result;
            }
        }
    }
}
