using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.GUIDS;

namespace AlleVia.SMAP.Document
{
    /// <summary>
    /// A category of standard parts together with the documents of one part file or of the
    /// database. ReadSmapInfo takes the category and its parts from a file's parts data: a single
    /// stream is the file itself, a multi stream (family) gives one document per variant, named
    /// after the variant and kept beside the file. Synchronize writes the category, its
    /// characteristics and their values, then the documents.
    /// </summary>
    public class Category : MultiCategory, I_Category, I_MultiLang
    {
        public delegate void Id_ChangedEventHandler(int old_id);
        public event Id_ChangedEventHandler Id_Changed;
        public delegate void AbortEventHandler(ref bool Abort);
        public event AbortEventHandler SIReadComplete;
        public event AbortEventHandler DocBeginLoad;
        public event AbortEventHandler PropsBeginLoad;

        protected int m_ID = -1;
        protected Language m_lang = LocalLRS.Lang;
        protected StringDictionary m_LangStr = new StringDictionary();
        protected SMAPInfo m_si;

        /// <summary>Set by PFCOM while it registers a generated file.</summary>
        public static bool PFComRegisterFileFlag;

        public bool CheckVersion { get; set; }
        public int WarningCount { get; protected set; }
        public string Branch { get; set; } = "";
        public string Specification { get; set; } = "";
        public CATALOG_ID Catalog { get; set; }
        public NORM_ID Norma { get; set; }
        public string Navigation { get; set; } = "";
        public string DXFcode { get; set; } = "";
        public bool LastVer { get; set; }
        public GUIDVer GUIDVer { get; set; } = GUIDVer.EMPTY;

        public int ID
        {
            get { return m_ID; }
            set
            {
                int old = m_ID;
                m_ID = value;
                if (old != value)
                    Id_Changed?.Invoke(old);
            }
        }

        /// <summary>The parts data the category was read from.</summary>
        public SMAPInfo SmapInfo
        {
            get { return m_si; }
        }

        public void AddLang(string aBranch, string aSpecification, Language id_lang)
        {
            m_LangStr["BRANCH@" + (int)id_lang] = aBranch;
            m_LangStr["SPEC@" + (int)id_lang] = aSpecification;
            if (id_lang == m_lang)
            {
                Branch = aBranch;
                Specification = aSpecification;
            }
        }

        /// <summary>Switches branch and specification to a loaded language; others leave them as they are.</summary>
        public Language Lang
        {
            get { return m_lang; }
            set
            {
                if (!m_LangStr.ContainsKey("BRANCH@" + (int)value))
                    return;
                m_lang = value;
                Branch = m_LangStr["BRANCH@" + (int)value];
                Specification = m_LangStr["SPEC@" + (int)value];
            }
        }

        public void GetML()
        {
            DBCat.GetML(this);
        }

        /// <summary>Empties the category: no documents and no ID, as before a category is loaded.</summary>
        public new void Reset()
        {
            base.Reset();
            ID = -1;
        }

        public bool DB_Load_Cat(int id_cat)
        {
            return DBCat.LoadCat(id_cat, this);
        }

        /// <summary>The category and its documents with their values.</summary>
        public void DB_Load(int id_cat)
        {
            Clear();
            DB_Load_Cat(id_cat);
            DBCat.LoadCatDoc(id_cat, this);
            DBCat.LoadCatDocProps(id_cat, this);
        }

        /// <summary>The default values of this category's documents.</summary>
        public new void DB_Load_Defaults()
        {
            Defaults.Clear();
            DBCat.LoadCatDefaults(ID, Defaults, this);
        }

        public override I_SMAPDocument getNew(int id_cat)
        {
            I_SMAPDocument d = base.getNew(id_cat);
            ((DBDocument)d).ID_Cat = ID;
            return d;
        }

        /// <summary>
        /// Reads the category and its parts from the file's parts data. With bReadProps the file
        /// properties of the part files on disk are read (parts not generated yet take those the
        /// stream keeps); with bAssignGUIDs the GUID authority checks the GUIDs first.
        /// </summary>
        public bool ReadSmapInfo(string path, ref bool Abort, bool bReadProps = true, bool bAssignGUIDs = true)
        {
            DocBeginLoad?.Invoke(ref Abort);
            if (Abort)
                return false;
            Clear();
            m_si = new SMAPInfo();
            m_si.Read(FileServer.DownloadForRead(path));
            if (bAssignGUIDs)
                DataGuide.dg.AssignGUIDs(m_si, new EmptyLogMan(false), true);
            SIReadComplete?.Invoke(ref Abort);
            if (Abort)
                return false;

            StreamHeader sh = m_si.stream.SH;
            SmapVersion ver = sh.PartVersion ?? new SmapVersion();
            GUIDVer = new GUIDVer(sh.guidCat, ver);
            Norma = sh.nNormID;
            Catalog = sh.nCatalogID;
            Navigation = sh.strVisNavCat;
            DXFcode = sh.strPreviewCode;
            foreach (Language l in m_si.Langs)
                AddLang(m_si.stream.LH(l).strCatPath, m_si.stream.LH(l).strCatSpec, l);
            Lang = LocalLRS.Lang;
            if (CheckVersion)
                foreach (int v in DBCat.GetCatVersions(Branch))
                    if (v > ver.ToInteger())
                        throw new MultiLangException(path + ": " + Branch + " v" + new SmapVersion(v));

            if (m_si.nStreamType == STREAM_TYPE.SINGLE_STREAM)
                AddPart(m_si.ss, path, null);
            else
                for (int i = 0; i < m_si.ms.nPartCount; i++)
                    AddPart(m_si.ms[i], path, path);

            PropsBeginLoad?.Invoke(ref Abort);
            if (Abort)
                return false;
            foreach (DictionaryEntry e in DocbyID)
            {
                StdDocument d = (StdDocument)e.Value;
                if (bReadProps && FileServer.FileExists(d.FilePath))
                    d.File_ReadProps(true);
                else if (!FileServer.FileExists(d.FilePath))
                {
                    if (m_si.gs != null)
                        m_si.gs.AddPropsTo(d.Properties, d.iVariant);
                    d.File_PropsLoaded = true;
                }
            }
            return true;
        }

        private void AddPart(SingleStream ss, string path, string source)
        {
            StdDocument d = (StdDocument)getNew(ID);
            string file = path;
            if (source != null)
            {
                LangData ld = ss.LD(ss.HasLang(LocalLRS.Lang) ? LocalLRS.Lang : ss.nLangID);
                string folder = ld.strPartFolder.Length > 0 ? ld.strPartFolder : FileServer.GetParentFolderName(path);
                file = FileServer.BuildPath(folder, FileServer.AddExtension(ld.strPartFileName, FileServer.GetExtensionName(path)));
            }
            d.FilePath = file;
            if (source != null)
                d.SourceFP = source;
            d.iVariant = ss.iPart;
            d.PriorityID = ss.SD.nPriority;
            d.GUIDVer = new GUIDVer(ss.SD.guidPart, GUIDVer.Version);
            foreach (Language l in m_si.Langs)
                d.AddLang(ss.LD(l).strPartName, l);
            d.Lang = LocalLRS.Lang;
            if (FileServer.FileExists(file))
                d.StatusID = source == null ? STATUS.STANDARD : STATUS.Updated;
            else
                d.StatusID = source == null ? STATUS.MISSING : STATUS.StreamCreated;
            Add(d);
        }

        /// <summary>
        /// The documents whose file name another document of the database already has, with the
        /// path of that document.
        /// </summary>
        public Hashtable CompareFilenamesToDB()
        {
            Hashtable ret = new Hashtable();
            foreach (DictionaryEntry e in DocbyID)
            {
                StdDocument d = (StdDocument)e.Value;
                string other = DBDoc.GetDocByFilename(d.FileNameWE);
                if (other != "#" && !FileServer.CompareFileNames(other, d.FilePath))
                    ret.Add(d, other);
            }
            return ret;
        }

        public override void Synchronize()
        {
            SynchronizeCat();
            base.Synchronize();
        }

        public override void Synchronize(ref bool ABORT)
        {
            SynchronizeCat();
            base.Synchronize(ref ABORT);
        }

        public override void Synchronize(ref bool ABORT, Dictionary<string, string> guids)
        {
            SynchronizeCat();
            base.Synchronize(ref ABORT, guids);
        }

        public override void Synchronize(ref bool ABORT, Dictionary<string, string> guids, PropsDict migrateProperties, bool overwriteProperties)
        {
            SynchronizeCat();
            base.Synchronize(ref ABORT, guids, migrateProperties, overwriteProperties);
        }

        /// <summary>
        /// Writes the category (which gives it its ID) and the characteristics of the parts data
        /// with each document's values. A characteristic that cannot be written counts as a
        /// warning and is reported through DBError.
        /// </summary>
        protected void SynchronizeCat()
        {
            if (!DBCache.UseDB)
                DBCache.UseDB = true;
            I_Category c = this;
            DBCat.WriteCat(c);
            foreach (DictionaryEntry e in DocbyID)
                ((DBDocument)e.Value).ID_Cat = ID;
            if (m_si == null)
                return;
            for (int i = 0; i < m_si.pm.nPropSum; i++)
            {
                PropItem t = m_si.pm[i, 0];
                SMAPPropDef pd = new SMAPPropDef();
                pd.id_cat = ID;
                pd.GUIDProp = t.guidProp;
                pd.SmapType = t.nPropClass;
                pd.UnitClass = t.nUnitClass;
                pd.Unit = t.nUnit;
                pd.CustomUnit = t.strCustomUnit;
                pd.Variable = t.bIsConst ? "#" : t.strVariable;
                pd.Label = t.strLabel;
                pd.Flags = t.nFlags;
                pd.Order = (short)i;
                foreach (Language l in m_si.Langs)
                    pd.AddLangName(m_si.pm.strName(l, i), l);
                pd.Lang = LocalLRS.Lang;
                pd.ID = 0;
                try
                {
                    I_Property bp = pd;
                    DBProp.Synchronize(ref bp);
                    pd.Synchronize();
                }
                catch (Exception ex)
                {
                    WarningCount++;
                    OnDBError(pd.Name, ex.Message);
                    continue;
                }
                foreach (DictionaryEntry e in DocbyID)
                {
                    StdDocument d = (StdDocument)e.Value;
                    PropItem v = m_si.pm[i, d.iVariant];
                    if (d.Properties.Has(pd.ID))
                        d.Properties.RemoveVal(pd.ID);
                    ValueDef val = new ValueDef(v.strDisplayValue(), v.numVal(0), pd.ID);
                    val.SetNumVal(1, v.numVal(1));
                    d.Properties.Add(val);
                }
            }
        }
    }
}
