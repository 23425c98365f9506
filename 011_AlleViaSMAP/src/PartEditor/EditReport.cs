/*
 * Loads a part file's property set, its SMAP info stream (the single stream, or one variant of a
 * multi stream) and its BC and piping streams. It mirrors their items into the tables of an
 * EditDataSet so the attached edit controls can edit them, then writes the edits back. Read
 * resolves the file path and reads each stream; LoadData fills the tables. SaveData pushes table
 * and collection edits into PM and the streams, and Write stores them in the file, going only as
 * far as the edit mode em allows. The Save methods write back the item collections that the
 * matching Load methods built, so loading must come first.
 */
using System;
using System.Data;
using System.Reflection;
using Microsoft.VisualBasic;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.SMAP.PartEditor
{

    /// <summary>
    /// Zusammenfassung für EditReport.
    /// </summary>
    public class EditReport : AlleVia.SMAP.Base.LogBase, I_EditControl, IDisposable
    {
        /// <summary>
        /// Dataset für die internen Daten
        /// </summary>
        public EditDataSet data;
        /// <summary>
        /// enthält alle Document.PropItems, die auch in ss sind.
        /// </summary>
        public Collection colCharItems;
        /// <summary>
        /// BC items built by LoadBC and keyed by attribute number as a string; SaveBC writes them
        /// back, and the field is null when there is no BC stream.
        /// </summary>
        public Collection colBCItems;
        /// <summary>
        /// Piping items built by LoadPiping and keyed by iProp as a string; SavePiping writes them
        /// back, and the field is null when there is no piping stream.
        /// </summary>
        public Collection colPipingItems;
        /// <summary>
        /// Stream being edited: null when the file has none, the file's single stream, or the part
        /// chosen by the variant number in Read for a multi stream file.
        /// </summary>
        public SingleStream ss;
        public Document.CatDict cats;
        public BCStream bc;
        public PipingStream pip;
        public Base.Streams.CSStream cs;

        public Document.PropMan PM { get; set; }

        /// <summary>
        /// Null when ss or its info is null, so callers reach it only after checking ss.
        /// </summary>
        public InfoPropMan InfoPM
        {
            get
            {
                return ss?.si?.pm;
            }
        }

        public int pipCSCount = 1;

        public string strFilePath;

        public string strFileLink;

        /// <summary>
        /// SaveData, Write and Validate compare this with the ordered EDIT_MODE levels, so each
        /// higher level also does the work of the lower ones. It starts at EMPTY, so nothing is
        /// saved until SetMode raises it.
        /// </summary>
        protected EDIT_MODE em = EDIT_MODE.EMPTY;

        /// <summary>
        /// Part number used by LoadBC and LoadPiping to read the values for this variant.
        /// </summary>
        protected int nVariant;

        public UNIT defLengthUnit;

        #region construktoren

        /// <summary>
        /// The default view sorts order the property rows by class and the char, BC and piping rows
        /// by id, for controls bound to those views.
        /// </summary>
        public EditReport(AlleVia.SMAP.Base.LogMan lm = null)
        {
            this.lm = lm;
            data = new EditDataSet();
            data.FileProps.DefaultView.Sort = "_nPropClass";
            data.Chars.DefaultView.Sort = "_idProp";
            data.BC.DefaultView.Sort = "_idProp";
            data.Piping.DefaultView.Sort = "_idProp";
            // Must exist before AddEditControl, SetMode or Validate iterate it.
            colEditControls = new Collection();
        }
        #endregion

        #region events

        #region Property & Chars
        /// <summary>
        /// Raised at the end of LoadChars once the chars table has been rebuilt.
        /// </summary>
        public virtual void OnCharsChanged()
        {
            if (CharsChanged != null) CharsChanged();
        }

        /// <summary>
        /// Raised by LoadSmap after the stream language has been set, before the chars are
        /// reloaded.
        /// </summary>
        public virtual void OnHeaderChanged()
        {
            if (HeaderChanged != null) HeaderChanged();
        }

        public virtual void OnRejectChanges()
        {
            if (RejectChanges != null) RejectChanges();
        }
        #endregion
        #endregion

        #region Dateioperationen

        /// <summary>
        /// liest aus strFile ein und speichert die Daten im Objekt. evt Exceptions werden an den Aufrufer weitergegeben.
        /// </summary>
        /// <param name="strFile"></param>
        /// <param name="nVariant">Bauteilnummer</param>
        public void Read(string strFile, int nVariant = 0, Document.PropMan fileProps = null)
        {
            // Keeps the path as given; CreateSmap takes the part file name from it and
            // ApplyMaterial checks that it exists.
            strFilePath = strFile;
            // On the managed platform an existing file is downloaded to a local copy and a new
            // file is only mapped to a local path; otherwise the file is always downloaded.
            if (AlleVia.SMAP.Base.Settings.ManagedPlatform)
            {
                if (AlleVia.SMAP.Base.FileServer.FileExists(strFile)) {
                    strFile = AlleVia.SMAP.Base.FileServer.DownloadForRead(strFile);
                }
                else {
                    strFile = AlleVia.SMAP.Base.FileServer.GetLocalPath(strFile);
                }
            } else {
                strFile = AlleVia.SMAP.Base.FileServer.DownloadForRead(strFile);
            }
            // Stored before the streams are read because LoadBC and LoadPiping pick item values by
            // this variant.
            this.nVariant = nVariant;
            // Without supplied properties they are read from the file; a read failure is logged
            // and leaves an empty PM.
            if (fileProps == null)
            {
                PM = new SMAP.Document.PropMan();
                try
                {
                    PM.ReadFile(strFile);
                }
                catch (Exception e)
                {
                    Log(e);
                }
            }
            else
            {
                // A supplied PM is completed so that each standard id 1 to 7 (the loop stops
                // before 8) and each CAD property has an entry, empty if it was missing.
                PM = fileProps;
                for (int k = 1; k < 8; k++)
                {
                    if (!PM.ContainsStd((FILE_ID)k))
                    {
                        PM.NewStd((FILE_ID)k, "");
                    }
                }
                foreach (CAD_ID i in SMAP.Document.PropMan.CadProps)
                {
                    if (!PM.ContainsCad(i))
                    {
                        PM.NewCad(i, "");
                    }
                }
            }

            // The info stream is read from a second download of the now local path; a read failure
            // is logged and the switch below still runs on whatever stream type iSMAP reports.
            SMAPInfo iSMAP = new SMAPInfo();
            string strFileTemp = AlleVia.SMAP.Base.FileServer.DownloadForRead(strFile);
            try
            {
                iSMAP.Read(strFileTemp, true, false, false);
                // GUIDs are assigned with a separate EmptyLogMan rather than this report's lm.
                SMAP.GUIDS.DataGuide.dg.AssignGUIDs(iSMAP, (AlleVia.SMAP.Base.LogMan)new AlleVia.SMAP.Base.EmptyLogMan(false), true, false, false);
            }
            catch (Exception e)
            {
                lm.Log(e, AlleVia.SMAP.Base.LogMan.LOG_MODE.FILE);
            }
            switch (iSMAP.nStreamType)
            {
                // With no SMAP stream, ss stays null; LoadData then loads the catalog on its own,
                // and Write deletes any SMAP info from the file.
                case STREAM_TYPE.NONE:
                    ss = null;
                    break;
                case STREAM_TYPE.SINGLE_STREAM:
                    ss = iSMAP.ss;
                    break;
                case STREAM_TYPE.MULTI:
                    // An out-of-range variant falls back to part 0: asking for variant 5 of a file
                    // with nPartCount 3 edits part 0. Only the parameter is reset; the field keeps
                    // 5 for BC and piping.
                    if (nVariant >= iSMAP.ms.nPartCount)
                        nVariant = 0;
                    ss = iSMAP.ms[nVariant];
                    // Adds the properties that the multi stream's group stream holds for this
                    // variant to PM.
                    SMAP.Document.Extensions.AddPropsTo(iSMAP.gs, PM, nVariant);
                    break;
            }

            // BC is read independently of the SMAP stream; on failure it is logged and bc becomes
            // null, which LoadData skips and Write turns into removing the BC stream.
            bc = new BCStream();
            try
            {
                ((StreamBase)bc).Read(strFileTemp, false);
            }
            catch (Exception e)
            {
                lm.Log(e, AlleVia.SMAP.Base.LogMan.LOG_MODE.FILE);
                bc = null;
            }

            // Piping follows the same pattern as BC: on failure it is logged, pip is null and
            // Write removes the piping stream.
            pip = new PipingStream();
            try
            {
                ((StreamBase)pip).Read(strFileTemp, false);
            }
            catch (Exception e)
            {
                lm.Log(e, AlleVia.SMAP.Base.LogMan.LOG_MODE.FILE);
                pip = null;
            }


            LoadData();
        }
        /// <summary>
        /// lädt die Dateidaten in die EditControls
        /// </summary>
        public void LoadData()
        {
            // Clears every table first so rows from a previous load never survive.
            data.Clear();

            // The catalog dictionary is created once and reused by later reloads and by LoadSmap.
            if (cats == null)
            {
                cats = new SMAP.Document.CatDict();
            }

            if (PM != null)
            {
                LoadFileProps();
            }

            if (ss != null)
            {
                // Prefers the user interface language; if the stream lacks it, any language the
                // info holds is used.
                if (ss.HasLang(AlleVia.SMAP.Base.LocalLRS.Lang))
                {
                    LoadSmap(AlleVia.SMAP.Base.LocalLRS.Lang);
                }
                else
                {
                    LoadSmap(ss.si.AnyLang);
                }
            }
            else
            {
                // Without a stream, no language switch happens, so only the catalog for the user
                // interface language is loaded.
                cats.DB_Load(AlleVia.SMAP.Base.LocalLRS.Lang);
            }
            if (bc != null)
            {
                LoadBC();
            }

            if (pip != null)
            {
                // Piping is always shown for coordinate system 0 after a load.
                LoadPiping(0);
            }
        }

        /// <summary>
        /// führt alle änderungen der Controls in die Datastreams zurück
        /// </summary>
        public void SaveData()
        {
            // Staged by mode: below EDIT_DATA nothing is saved, up to EDIT_XLATE only the file
            // properties are saved, and from EDIT_XLATE on the helpers and the BC and piping
            // streams are saved too. Chars are not saved here; SaveChars runs from LoadSmap.
            if (em < EDIT_MODE.EDIT_DATA) return;
            SaveFileProps();
            if (em < EDIT_MODE.EDIT_XLATE) return;
            //und die restlichen Streams sichern

            AlleVia.SMAP.Base.VisNavHelper.AcceptChanges();
            AlleVia.SMAP.Base.CatVerAlias.AcceptChanges();

            SaveBC();
            SavePiping();
        }

        /// <summary>
        /// speichert alle Änderungen evt vorher zurückgeführte Änderungen in der Datei
        /// </summary>
        /// <param name="strFile"></param>
        public EDIT_RESULT Write(string strFile)
        {
            //hier sollten alle Änderungen gebunden werden.
            SaveData();
            // SaveData runs first so table edits reach PM and the streams. Below EDIT_DATA the
            // result is NO_CHANGE, and below EDIT_VAL it is VAL_CHANGE; in both cases nothing is
            // written to the file.
            if (em < EDIT_MODE.EDIT_DATA) return EDIT_RESULT.NO_CHANGE;
            if (em < EDIT_MODE.EDIT_VAL) return EDIT_RESULT.VAL_CHANGE;
            string strExectable = strFile;

            // Resolves the local target the same way Read resolves its source.
            if (AlleVia.SMAP.Base.Settings.ManagedPlatform)
            {
                if (AlleVia.SMAP.Base.FileServer.FileExists(strFile))
                {
                    strExectable = AlleVia.SMAP.Base.FileServer.DownloadForRead(strFile);
                }
                else
                {
                    strExectable = AlleVia.SMAP.Base.FileServer.GetLocalPath(strFile);
                }
            }
            else
            {
                strExectable = AlleVia.SMAP.Base.FileServer.DownloadForRead(strFile);
            }
            //eigentliches Speichern
            try
            {
                // A failed property write is logged and does not stop the stream writes that
                // follow.
                PM.WriteFile(strExectable, true);
            }
            catch (Exception e)
            {
                Log(e);
            }
            // Below EDIT_STREAMS only the properties are written, and the material step and the
            // upload at the end are skipped.
            if (em < EDIT_MODE.EDIT_STREAMS) return EDIT_RESULT.VAL_CHANGE;

            // Each stream is written when present and removed from the file when null, so a stream
            // the editor dropped is gone after saving.
            if (ss != null)
            {
                try
                {
                    ss.si.Write(strExectable, true, (Version)null);
                }
                catch (Exception e)
                {
                    Log(e);
                }
            }
            else
            {
                SMAPInfo.DeleteAll(strExectable);
            }

            if (bc != null)
            {
                try
                {
                    ((StreamBase)bc).Write(strExectable);
                }
                catch (Exception e)
                {
                    Log(e);
                }
            }
            else
            {
                BCStream.Remove(strExectable);
            }

            if (pip != null)
            {
                try
                {
                    ((StreamBase)pip).Write(strExectable);
                }
                catch (Exception e)
                {
                    Log(e);
                }
            }
            else
            {
                PipingStream.Remove(strExectable);
            }

            // Receives the path as given rather than the local copy; a failure is only reported
            // and does not change the result.
            if (!ApplyMaterial(strFile))
            {
                Log(Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "strApplyingMaterialFailed", "Applying material failed. Material won't be updated."], Microsoft.VisualBasic.MsgBoxStyle.OkOnly, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
            }

            // Uploads once every local write is done.
            AlleVia.SMAP.Base.FileServer.UploadAfterEdit(strFile, false, false);
            // NEW_CAT is returned only at EDIT_ALL or above; every lower mode that reaches this
            // point returns VAL_CHANGE.
            if (em < EDIT_MODE.EDIT_ALL) return EDIT_RESULT.VAL_CHANGE;
            return EDIT_RESULT.NEW_CAT;
        }

        /// <returns>Returns False if Material could not be applied</returns>
        public bool ApplyMaterial(string strFile)
        {
            // Returns true, doing nothing, when the setting is off, when no file property named
            // Material (any case) has a value, or when strFilePath does not exist. It returns
            // false only when the CAD call returns false or throws; with ss null the access to
            // ss.si throws, so the catch also yields false.
            if (AlleVia.SMAP.Base.Settings.ApplyMaterial)
            {
                if (data.FileProps.Where(item => string.Compare(item.strName, "Material", true) == 0 && !String.IsNullOrEmpty(item.strValue)).AsDataView().Count > 0 && AlleVia.SMAP.Base.FileServer.FileExists(strFilePath))
                {
                    try
                    {
                        if (!AlleVia.SMAP.Base.Cad.CadServer.CADMan.g_ApplyMaterial(strFile, ss.si, PM))
                        {
                            return false;
                        }
                    }
                    catch
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        #endregion

        #region FileProps

        public void LoadFileProps()
        {
            //die Filepropertys im Dataset erzeugen...
            foreach (AlleVia.SMAP.Base.PropValTwin twin in PM)
            {
                // Only custom properties that pass the reportable check, plus all standard and CAD
                // properties, get rows; any other class is left out of the table. Every row starts
                // with sort value 0.
                if ((twin.SmapTyp == PROP_CLASS.CUSTOM &&
                    Document.Document.IsReportableProp(twin.Name)) || twin.SmapTyp == PROP_CLASS.STANDARD || twin.SmapTyp == PROP_CLASS.CAD)
                {
                    data.FileProps.AddFilePropsRow(twin.Id_prop, (int)twin.SmapTyp, twin.Name, twin.strVal, 0);
                }
            }
        }

        public void SaveFileProps()
        {
            //hier sollten alle Änderungen aus Filepropsdata nach report.cs.FM übertragen werden
            PM.ClearCustom();
            foreach (EditDataSet.FilePropsRow row in data.FileProps)
            {
                switch ((PROP_CLASS)row._nPropClass)
                {
                    case PROP_CLASS.STANDARD:
                        PM[row._idProp].StrVal = row.strValue;
                        break;
                    case PROP_CLASS.CAD:
                        PM[row._idProp].StrVal = row.strValue;
                        break;
                    case PROP_CLASS.CUSTOM:
                        PM.SetCustom(row.strName, row.strValue);
                        break;
                }
            }

        }

        public void SyncFileProps()
        {
            // Copies into each file property the value of the chars row that has the same name and
            // class PROPERTY. The name is escaped for the filter expression, and nothing is copied
            // unless exactly one row matches.
            foreach (EditDataSet.FilePropsRow FilePropRow in data.FileProps)
            {
                EditDataSet.CharsRow[] rs = (EditDataSet.CharsRow[])data.Chars.Select("strName='" + AlleVia.SMAP.Base.GeneralBase.Escape(FilePropRow.strName) + "' AND _nPropClass=" + Convert.ToInt32(PROP_CLASS.PROPERTY).ToString());
                if (rs.Length == 1)
                {
                    FilePropRow.strValue = rs[0].strValueVariable;
                }
            }
        }

        private EditDataSet.FilePropsRow PTRow()
        {
            // Looks for the custom row named PartType and returns the first match, or null if
            // there is none.
            EditDataSet.FilePropsRow[] r = (EditDataSet.FilePropsRow[])data.FileProps.Select("_nPropClass = " + Convert.ToInt32(PROP_CLASS.CUSTOM).ToString() + " AND strName='PartType'");
            if (r.Length == 0)
                return null;
            return r[0];
        }

        public string PartType
        {
            get
            {
                EditDataSet.FilePropsRow r = PTRow();
                if (r == null)
                    return "";
                return r.strValue;
            }
            set
            {
                EditDataSet.FilePropsRow r = PTRow();
                if (r == null)
                {
                    // A missing PartType row is added with a negative id and a sort value equal to
                    // the current row count: with 12 rows the new row gets id -12 and sort 12.
                    EditDataSet.FilePropsRow tr = data.FileProps.NewFilePropsRow();
                    tr._nPropClass = Convert.ToInt16(PROP_CLASS.CUSTOM);
                    tr._idProp = -data.FileProps.Rows.Count;
                    tr._nSort = data.FileProps.Rows.Count;
                    tr.strName = "PartType";
                    tr.strValue = value;
                    data.FileProps.AddFilePropsRow(tr);
                }
                else
                {
                    r.strValue = value;
                }
            }
        }
        #endregion

        #region Smap
        /// <summary>
        /// Speichert evt Änderungen und läddt den Smapstream und den entsprechenden Katalogcache
        /// </summary>
        /// <param name="nLangID"></param>
        public void LoadSmap(AlleVia.Common.Language nLangID)
        {
            // Pending char edits are written to InfoPM before the language changes. For the
            // default language the method returns right after this, without reloading anything or
            // raising events.
            if (ss != null) SaveChars();
            if (nLangID == Language.Default)
            {
                return;
            }

            if (ss == null)
            {
                // Without a stream the catalog is loaded, with no language argument, only if none
                // has been loaded yet.
                if (cats.LoadedLang == Language.Default)
                {
                    cats.Clear();
                    cats.DB_Load();
                }
            }
            else
            {
                // The catalog is reloaded only when the requested language differs from the loaded
                // one.
                if (cats.LoadedLang != nLangID)
                {
                    cats.Clear();
                    cats.DB_Load(nLangID);
                }
                // In SPF mode a missing translation is filled from the configured default language
                // if the stream has it, otherwise from any language it holds.
                if (AlleVia.SMAP.Base.Settings.SPFMode && !ss.HasLang(nLangID))
                {
                    Editors.FixTranslations(ss.si,
                        ss.HasLang(AlleVia.SMAP.Base.Settings.DefaultLanguage) ? AlleVia.SMAP.Base.Settings.DefaultLanguage : SMAP.Document.Extensions.nAnyLang(ss.si),
                        nLangID, PartEditorApp.lm);
                }
                // The language is set before HeaderChanged is raised and LoadChars runs, so both
                // see the new language.
                ss.SetLangID(nLangID);
            }
            OnHeaderChanged();
            LoadChars();

        }

        /// <summary>
        /// Läddt alle Merkmale eventuell geänderter Sprache in die Collection
        /// und den DataSet
        /// </summary>
        public void LoadChars()
        {
            // DoEvents lets pending UI messages run before the chars are rebuilt.
            System.Windows.Forms.Application.DoEvents();
            colCharItems = new Collection();
            data.Chars.Clear();
            if (ss != null)
            {
                //anzahl der Merkmale kann durch Wechsel der Sprache verändert sein!
                for (int i = 0; i <= InfoPM.nPropSum - 1; i++)
                {
                    // Items come from InfoPM for indexes 0 to nPropSum-1 for the current part and
                    // language, and each is keyed by its index as a string.
                    PropItem pi = InfoPM.GetItem(i, ss.iPart, ss.nLangID);
                    LoadCharItem(pi);
                    colCharItems.Add(pi, i.ToString());
                }
            }
            OnCharsChanged();
        }

        public void LoadCharsFromDB(int CATALOG_ID)
        {
            // Snapshots the display values keyed by property GUID, replaces the definitions with
            // the catalog's properties, then gives back the old value to each new item with the
            // same GUID, so values survive a catalog change.
            System.Collections.Hashtable oldProps = new System.Collections.Hashtable();
            try
            {
                // A duplicate GUID makes Hashtable.Add throw; the catch ends the snapshot there,
                // keeping only the values collected before it.
                foreach (Common.Streams.PropItem pi in InfoPM.PropItemArray())
                {
                    oldProps.Add(pi.guidProp, pi.strDisplayValue());
                }
            }
            catch (Exception e)
            {
            }
            InfoPM.pds.Clear();
            AlleVia.SMAP.Base.PropertyIDList iANYProps = Document.DBCache.CatProp.FindByID_CAT(CATALOG_ID);
            for (int i = 0; i <= iANYProps.Count - 1; i++)
            {
                AlleVia.SMAP.Base.I_SMAPProperty iANYProp =
                    Document.DBCache.CatProp[CATALOG_ID, (int)iANYProps[i]];
                AddChar(iANYProp);
            }
            //import old_value
            try
            {
                foreach (Common.Streams.PropItem pi in InfoPM.PropItemArray())
                {
                    if (oldProps.Contains(pi.guidProp))
                    {
                        string v = System.Convert.ToString(oldProps[pi.guidProp]);
                        pi.setDisplayValue(v);
                        InfoPM.SetItem(pi);
                    }
                }
            }
            catch (Exception e)
            {
            }

            LoadChars();
        }

        public void AddChar(AlleVia.SMAP.Base.I_SMAPProperty value)
        {
            // Only PROPERTY, CONST_VALUE and GROUP_DECLARATION are accepted; any other class
            // throws NotSupportedException. The new type row is appended at index nPropSum.
            switch (((AlleVia.SMAP.Base.I_Property)value).SmapType)
            {
                case Common.Streams.PROP_CLASS.PROPERTY:
                case Common.Streams.PROP_CLASS.CONST_VALUE:
                case Common.Streams.PROP_CLASS.GROUP_DECLARATION:
                    PropertyDataSet.TypeRow nr = InfoPM.NewTypeRow(InfoPM.nPropSum);
                    nr.nUnitClass = (int)((AlleVia.SMAP.Base.I_Property)value).UnitClass;
                    nr.nUnit = (int)value.Unit;
                    nr.strVariable = value.Variable;
                    // A variable of "#" is stored as empty, and the same holds for the custom unit
                    // below.
                    if (nr.strVariable == "#")
                    {
                        nr.strVariable = "";
                    }
                    nr.strCustomUnit = value.CustomUnit;
                    if (nr.strCustomUnit == "#")
                    {
                        nr.strCustomUnit = "";
                    }
                    nr.guidProp = ((AlleVia.SMAP.Base.I_Property)value).GUIDProp;
                    // Multi-value class 2 marks a group declaration; every other accepted class
                    // gets 1.
                    nr.nMultiValClass = (((AlleVia.SMAP.Base.I_Property)value).SmapType == Common.Streams.PROP_CLASS.GROUP_DECLARATION ? 2 : 1);
                    nr.nFlags = (int)value.Flags;
                    nr.strDesc = value.Label;

                    // The label definition comes from the property cache and falls back to the
                    // passed property when the cache has no match.
                    AlleVia.SMAP.Base.I_Property def = Document.DBCache.Properties[Document.DBCache.Properties.Find((Document.PropDef)value)];
                    if (def == null)
                    {
                        def = value;
                    }

                    //inserting all lalguage labels
                    foreach (Language l in AlleVia.SMAP.Base.Settings.SupportedLanguages)
                    {
                        // Sets the name for each supported language by switching the definition's
                        // language. A language that fails is skipped, and the language is reset to
                        // the user interface language afterwards.
                        try
                        {
                            ((AlleVia.SMAP.Base.I_MultiLang)def).Lang = l;
                            InfoPM.setName(l, nr.iProp, def.Name, false);
                        }
                        catch (Exception e)
                        {

                        }
                    }

                    //restore default language:
                    ((AlleVia.SMAP.Base.I_MultiLang)def).Lang = AlleVia.SMAP.Base.LocalLRS.Lang;
                    break;
                default:
                    throw new NotSupportedException();
            }
        }
        #endregion
        #region PropItems

        #region Standard
        public event PropItemErrorEventHandler PropItemError;
        public event PropItemOKEventHandler PropItemOK;

        public void CheckItem(PropItem pi)
        {
            // Items that have no chars row are ignored.
            EditDataSet.CharsRow r = data.Chars.FindBy_idProp(pi.iProp);
            if (r == null) return;

            try
            {
                Base.MemoryLogMan lm = new AlleVia.SMAP.Base.MemoryLogMan();
                // Valid when Check passes and the item is either not constant or its display value
                // still equals the row's value. The & operator evaluates both sides, so Check
                // always runs.
                if ((pi.Check()) & ((!pi.bIsConst) || ((pi.strDisplayValue() == r.strValueVariable))))
                {
                    r._nPropClass = (int)pi.nPropClass;

                    if (PropItemOK != null) PropItemOK();
                }
                else
                {
                    // Class -1 marks the row as invalid until a later check succeeds.
                    r._nPropClass = -1;
                    if (PropItemError != null) PropItemError(lm.ToString());
                }
            }
            catch (Exception e)
            {
                // If checking throws, the row keeps the item's class and neither event is raised.
                r._nPropClass = (int)pi.nPropClass;
            }
        }
        #endregion

        #region Chars
        public void LoadCharItem(PropItem pi)
        {
            EditDataSet.CharsRow r = data.Chars.FindBy_idProp(pi.iProp);
            if (r == null)
            {
                // A missing row is appended with its sort value equal to the current row count.
                r = data.Chars.AddCharsRow(pi.iProp, 0, "", true, "", "", "", false, data.Chars.Rows.Count, 0);
            }
            r._nPropClass = (int)pi.nPropClass;
            r.strName = pi.strName;
            r.strConst = pi.bIsConst;
            // Constant items show their display value; all others show their variable name.
            if (pi.bIsConst)
                r.strValueVariable = pi.strDisplayValue();
            else
                r.strValueVariable = pi.strVariable;
            r.strUnitClass = pi.strUnitClass;
            r.strUnit = pi.strUnit;

            r.strDefault = pi.bIsDefault;
            CheckItem(pi);
        }

        public void UnLoadCharItem(PropItem pi)
        {
            // Rebuilds all chars afterwards, since removing an item can shift the indexes
            // LoadChars uses as keys.
            InfoPM.RemoveItem(pi);
            LoadChars();
        }
        /// <summary>
        /// Erstellt aus den Hilfscharakteristiken wieder einen vollständigen Stream
        /// </summary>
        public void CreateSmap()
        {
            try
            {
                // Builds a new single stream dated now, with version 1.00, priority 1 and the part
                // file name from strFilePath for every supported language. It does not reload the
                // tables itself. An error is logged, and ss may already point to the new stream at
                // that point.
                SMAPInfo newSINFO = new SMAPInfo();
                newSINFO.nStreamType = STREAM_TYPE.SINGLE_STREAM;
                ss = newSINFO.ss;
                ss.SH.dtPartDate = DateTime.Now;
                ss.SH.PartVersion = new SmapVersion("1.00");
                ss.SD.nPriority = 1;
                foreach (Language iLang in AlleVia.SMAP.Base.Settings.SupportedLanguages)
                {
                    ss.LD(iLang).strPartFileName = AlleVia.SMAP.Base.FileServer.GetFileName(strFilePath);
                }
            }
            catch (Exception e)
            {
                Log(e);
            }
        }

        public void SaveChars()
        {

            // Only items whose language exists in the stream's info are written back to InfoPM.
            if (ss == null || colCharItems == null) return;
            foreach (PropItem pi in colCharItems)
            {
                if (ss.si.HasLang(pi.nLangID))
                    InfoPM.SetItem(pi);
            }
        }
        #endregion
        #region BC
        /// <summary>
        /// läddt die BC-Daten in die Collections
        /// Wenn bcc = eBCs wird eine Auswahl getroffen
        /// wenn bcc = eBCx alle 
        /// sonst nur genannte Merkmalsklasse
        /// </summary>
        /// <param name="bcc"></param>
        public void LoadBC(BCStream.BC_CLASS bcc = BCStream.BC_CLASS.CLASS_NONE)
        {
            // No BC stream leaves the table empty and the collection null, which makes SaveBC a
            // no-op.
            data.BC.Clear();
            if (bc == null)
            {
                colBCItems = null;
                return;
            }
            colBCItems = new Collection();
            // CLASS_NONE (0) means the stream's own class; any other value loads that class's
            // attributes instead.
            if (bcc == 0) bcc = bc.bcClass;
            foreach (BCStream.BC_ATTR v in BCStream.ClassAttrs(bcc))
            {
                BCStream.BCItem bi = bc.GetItem(v, nVariant);
                // Distance items with a unit code of 0 or 1 get this report's default length unit,
                // since Report returns this.
                if (((PropItem)bi).nUnitClass == UNIT_CLASS.uccDistance && (int)((PropItem)bi).nUnit <= 1)
                {
                    ((PropItem)bi).nUnit = Report.defLengthUnit;
                }
                LoadBCItem(bi);
                colBCItems.Add(bi, Convert.ToInt32(v).ToString());
            }
        }

        public void LoadBCItem(PropItem pi)
        {
            EditDataSet.BCRow r = data.BC.FindBy_idProp(pi.iProp);
            if (r == null)
            {
                r = data.BC.AddBCRow(pi.iProp, "", "", "", "");
            }
            r.strName = pi.strName;
            r.strValue = pi.strDisplayValue();
            r.strUnitClass = pi.strUnitClass;
            r.strUnit = pi.strUnit;
        }

        public void SaveBC()
        {

            if (bc == null || colBCItems == null) return;
            // The variable table is emptied and refilled from the collection, so only items loaded
            // for the current class remain. A stream whose class is still NONE afterwards is
            // dropped, and Write then removes it from the file.
            bc.bcs.Var.Clear();
            foreach (BCStream.BCItem bi in colBCItems)
            {
                bc.SetItem(bi);
            }
            if (bc.bcClass == Common.Streams.BCStream.BC_CLASS.CLASS_NONE)
            {
                bc = null;
            }
        }
        #endregion

        #region piping

        /// <summary>
        /// läddt die Piping-Daten des Koordinatensystems iCS in die Collections
        /// </summary>
        /// <param name="iCS"></param>
        public void LoadPiping(int iCS = 0)
        {

            // Loads one item per attribute row for coordinate system iCS; with no piping stream
            // the collection becomes null and SavePiping does nothing.
            data.Piping.Clear();
            if (pip == null)
            {
                colPipingItems = null;
                return;
            }
            colPipingItems = new Collection();
            foreach (PipingStreamSet.AttrRow v in pip.pps.Attr)
            {
                PropItem bi = pip.GetItem(iCS, v.strAttr, nVariant);
                LoadPipingItem(bi);
                colPipingItems.Add(bi, Convert.ToInt32(bi.iProp).ToString());
            }
        }
        public void CreatePiping(int csCount, UNIT defLengthUnit)
        {
            pip = new PipingStream();
            // The piping layout starts from PipingTemplate.xml in the executing assembly's folder,
            // and the default attributes 2 and 4 take the given length unit.
            AlleVia.SMAP.Base.FileServer.ReadXML(pip.pps, AlleVia.SMAP.Base.FileServer.BuildPath(System.IO.Directory.GetParent(Assembly.GetExecutingAssembly().Location).FullName, "PipingTemplate.xml"), System.Data.XmlReadMode.Auto);
            //Units setzen:
            pip.pps.Attr.FindBystrAttr(PipingStream.DefaultAttrName(2)).nUnit = (int)defLengthUnit;
            pip.pps.Attr.FindBystrAttr(PipingStream.DefaultAttrName(4)).nUnit = (int)defLengthUnit;

            // For csCount 2 or more, each extra system adds an input and an output row: with k
            // rows in CS, pass 2 adds ids k and k+1, and pass 3 starts at k+2. A csCount of 1 or
            // less adds none.
            for (int i = 2; i <= csCount; i++)
            {
                PipingStreamSet pp = pip.pps;
                int iCS = pp.CS.Rows.Count;
                pp.CS.AddCSRow(iCS, "INPUT_POINT_" + i.ToString());
                // The IO variables use values 1 for the input row and 2 for the output row, and
                // changes are accepted after each pass.
                pp.Var.AddVarRow(0, iCS, "IO", "", 1, 1);
                pp.CS.AddCSRow(iCS + 1, "OUTPUT_POINT_" + i.ToString());
                pp.Var.AddVarRow(0, iCS + 1, "IO", "", 2, 1);
                pp.AcceptChanges();
            }
            LoadPiping(0);
        }
        public void LoadPipingItem(PropItem pi)
        {
            EditDataSet.PipingRow r = data.Piping.FindBy_idProp(pi.iProp);
            if (r == null)
            {
                r = data.Piping.AddPipingRow(pi.iProp, "", "", "", "");
            }
            r.strName = pi.strName;
            r.strValue = pi.strDisplayValue();
            r.strUnitClass = pi.strUnitClass;
            r.strUnit = pi.strUnit;
        }

        public void SavePiping()
        {
            // The loop variable shadows the field; this.pip is the stream that receives each item.
            if (pip == null || colPipingItems == null) return;
            foreach (PipingStream.PipingItem pip in colPipingItems)
            {
                this.pip.SetItem(pip);
            }
        }

        #endregion
        #region connection points:

        /// <summary>
        /// setzt zu allen Eingangsdaten die richtigen GUIDs nach der
        /// aktuellen Info
        /// </summary>
        /// <param name="myCSstream"></param>
        public void CheckCSstream(AlleVia.SMAP.Base.Streams.CSStream myCSstream)
        {

            AlleVia.SMAP.Base.Streams.SMAPProperty iProp = null;
            // Works on this report's cs field. For every related property of every coordinate
            // system, the GUID is taken from InfoPM by name, and a failed lookup leaves that GUID
            // unchanged.
            if (this.cs != null)
            {
                foreach (AlleVia.SMAP.Base.Streams.CS iCS in this.cs.CSystems)
                {
                    foreach (AlleVia.SMAP.Base.Streams.SMAPProperty iProp1 in
                        iCS.RelatedSMAPProperties)
                    {
                        iProp = iProp1;
                        try
                        {
                            iProp.GUID = InfoPM.GetGUIDByName(iProp.Name);
                        }
                        catch (Exception e)
                        {

                        }
                    }
                }
            }
        }

        #endregion

        #endregion

        #region Editcontrols

        protected Collection colEditControls;

        public void AddEditControl(I_EditControl ec)
        {
            // A control added later catches up at once: it gets this report, loads its data and
            // receives the current mode and part type.
            colEditControls.Add(ec);
            ec.Report = this;
            ec.LoadData();
            ec.SetMode(em, pt);
        }

        public void ClearControls()
        {
            // Only replaces the list; the removed controls are not saved or disposed.
            colEditControls = new Collection();
        }

        public EditReport Report
        {
            get
            {
                return this;
            }
            set
            {
                // The report is its own Report, so it cannot be set.
                throw new NotSupportedException();
            }
        }

        public void SetMode(EDIT_MODE nem, PART_TYPE pt)
        {
            // The mode is stored before forwarding, so SaveData and Write use the same level as
            // the controls.
            em = nem;
            foreach (I_EditControl iec in colEditControls)
            {
                iec.SetMode(em, pt);
            }
        }

        public void UpdateView()
        {
            // The first control that throws stops the remaining ones, and the exception is
            // swallowed.
            try {
                foreach (I_EditControl iec in colEditControls)
                {
                    iec.UpdateView();
                }
            }
            catch (Exception e)
            {
            }
        }

        public PART_TYPE pt;

        public bool bCustomValidationFailed;
        public bool Validate()
        {
            // Below EDIT_STREAMS validation always passes without asking the controls.
            if (em < EDIT_MODE.EDIT_STREAMS) return true;
            else return Validate(pt, lm);

        }

        public bool Validate(PART_TYPE pt, AlleVia.SMAP.Base.LogMan lm)
        {
            bool bRet = false;
            bRet = true;
            // The flag is reset here and not set anywhere in this class.
            bCustomValidationFailed = false;
            try
            {
                foreach (I_EditControl iec in colEditControls)
                {
                    try
                    {

                        // A control that returns false fails the whole check, while one that
                        // throws is ignored and counts as passing.
                        if (!iec.Validate(pt, lm))
                            bRet = false;
                    }
                    catch (Exception e)
                    {
                    }
                }
            }
            catch (Exception e)
            {
                lm.Log(e, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
                return false;
            }
            return bRet;

        }
        public delegate void ValidatingEventHandler(ValidatingEventArgs vea);
        public event ValidatingEventHandler Validating;
        /// <param name="vea"></param>
        /// <returns>true: Abort operation; false: Do Operation</returns>
        public bool OnValidating(ValidatingEventArgs vea)
        {
            // Handlers may set Cancel; the return value is that flag, so true means the caller
            // should stop.
            if (Validating != null) Validating(vea);

            return vea.Cancel;
        }

        protected Collection ecPrev = null;
        /// <summary>
        /// wird gerufen wenn im PartTree.Node.Edit-Tabcontrol von einem Eintrag zu einem anderem gewechselt wird
        /// </summary>
        /// <param name="strParentName"></param>
        /// <returns>ob es irgendeine Info zu der Seite gibt</returns>
        public bool Switch(string strParentName)
        {
            try
            {

                // Controls reloaded on the previous switch save their edits before the new page is
                // set up.
                if (ecPrev != null)
                {
                    foreach (I_EditControl iec in ecPrev)
                    {
                        iec.SaveData();

                    }
                }
                ecPrev = new Collection();
                // An empty or null name (VB Len gives 0 for both) returns false after the save.
                if (Microsoft.VisualBasic.Strings.Len(strParentName) < 1)
                    return false;
                bool bInfo = false;
                foreach (I_EditControl iec in colEditControls)
                {
                    System.Windows.Forms.Control iParent = ((System.Windows.Forms.Control)iec).Parent;
                    if (iParent != null)
                    {
                        if (iParent.Name == strParentName)
                        {
                            // Only controls on the named parent that want a reload are reloaded
                            // and remembered for the next switch. The result is true if any
                            // control on that parent can show info, and any exception gives false.
                            if (iec.ReloadOnSwitch)
                            {
                                iec.LoadData();
                                ecPrev.Add(iec);
                            }
                            if (iec.CanShowInfo())
                                bInfo = true;
                        }
                    }
                }
                return bInfo;
            }
            catch (Exception e)
            {
                return false;
            }
        }

        public bool ReloadOnSwitch
        { // sollte nach möglichkeit nicht aufgerufen werden
            get { return false; }
        }

        public void ShowInfo()
        {
        }

        /// <summary>
        /// zeigt informationen des aktuellen Dokuments an
        /// </summary>
        /// <param name="strParentName"></param>
        public void ShowInfo(string strParentName)
        {
            // Shows info for each control on the named parent that says it can.
            foreach (I_EditControl iec in colEditControls)
            {
                System.Windows.Forms.Control iParent = ((System.Windows.Forms.Control)iec).Parent;

                if (iParent != null)
                {
                    if (iParent.Name == strParentName)
                    {
                        if (iec.CanShowInfo())
                            iec.ShowInfo();
                    }
                }
            }
        }

        public bool CanShowInfo()
        {
            return false;
        }
        #endregion

        #region destruktor
        public void Dispose()
        {
            // Each member is nulled after disposal, so a second call skips both.
            if (data != null)
            {
                data.Dispose();
                data = null;
            }
            if (cats != null)
            {
                cats.Dispose();
                cats = null;
            }
        }
        #endregion

        #region Delegates


        public delegate void CharsChangedEventHandler();
        public event CharsChangedEventHandler CharsChanged;

        public delegate void HeaderChangedEventHandler();
        public event HeaderChangedEventHandler HeaderChanged;

        public delegate void PropItemErrorEventHandler(string str);
        public delegate void PropItemOKEventHandler();

        public delegate void RejectChangesEventHandler();
        public event RejectChangesEventHandler RejectChanges;

        #endregion

    }
}
