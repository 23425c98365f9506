/*
 * Holds documents in two hashtables, one keyed by the ID as a string and one by FilePath, which
 * Add and both Delete overloads keep in step. getNew builds a document that shares the array's
 * property store and gives it a descending negative temporary ID, but only Add stores it.
 * DBDocArray can subscribe to DBDoc events so that deleted or updated database documents are
 * removed or re-read here, with change notifications held back between remember-start and
 * remember-end requests. It also reloads its contents through a filter, re-keys documents whose ID
 * changes, and synchronizes documents while raising progress and abort events. MultiDocArray
 * writes edited properties back, writing CAD documents one by one and standard documents grouped
 * by their shared source file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.GUIDS;
using Collection = Microsoft.VisualBasic.Collection;

 

namespace AlleVia.SMAP.Document
{
    #region DocArray

    public abstract class DocArray : Component, I_DocArray, I_DocCountable, I_DocEnumerable
    {
        /// <summary>
        /// First temporary ID; Clear resets MaxID to it, so numbering restarts at -2.
        /// </summary>
        public const int MaxID_Min = -2;
        /// <summary>
        /// Keys are ID.ToString(), so the indexer this[5] looks up the string "5".
        /// </summary>
        public Hashtable DocbyID;
        /// <summary>
        /// Keyed by FilePath with the default Hashtable comparer, so lookups are case-sensitive.
        /// </summary>
        public Hashtable DocbyName;
        internal string _D_Create_Location;
        /// <summary>
        /// Decremented by InnerAdd, so successive new documents get -2, -3, -4 and so on.
        /// </summary>
        protected int MaxID = MaxID_Min;
        /// <summary>
        /// Property store handed to every document that getNew creates, so those documents share
        /// it.
        /// </summary>
        protected PropsDict Properties;

        public DocArray()
        {
            DocbyID = new Hashtable();
            DocbyName = new Hashtable();
            Properties = new PropsDict();
        }

        protected override void Dispose(bool disposing)
        {
            // Each stored value is cast to Document, so an entry of any other type makes this
            // throw InvalidCastException.
            foreach (DictionaryEntry Doc in DocbyID)
            {
                ((Document) Doc.Value).Dispose();
            }
        }

        /// <summary>
        /// Hashtable.Add throws ArgumentException on a duplicate key, so a document whose ID or
        /// FilePath is already present cannot be added. If only the FilePath is a duplicate, the ID
        /// entry has already been written when the exception comes.
        /// </summary>
        public virtual void Add(I_Document value)
        {
            DocbyID.Add(value.ID.ToString(), value);
            DocbyName.Add(value.FilePath, value);
        }

        public virtual void Clear()
        {
            // Each document is cleared before the tables drop their references to it.
            foreach (DictionaryEntry Doc in DocbyID)
            {
                ((Document) Doc.Value).Clear();
            }
            DocbyID.Clear();
            DocbyName.Clear();
            Properties.Clear();
            // Resetting MaxID means IDs handed out after a Clear can repeat ones used before it.
            MaxID = MaxID_Min;
        }

        public virtual I_Document getNew()
        {
            Document D;

            var Proper = (I_PropArray) Properties;
            // The constructor receives the store by ref and may replace it, so the result is
            // written back to Properties.
            D = new Document(ref Proper);
            Properties = (PropsDict) Proper;
            // InnerAdd only assigns the ID; the caller must still call Add to place the document
            // in the tables.
            InnerAdd(D);

            return D;
        }

        /// <summary>
        /// Example: on a fresh array the first call sets ID -2 and leaves MaxID at -3.
        /// </summary>
        protected void InnerAdd(I_Document d)
        {
            d.ID = MaxID;
            MaxID -= 1;
        }

        #region Access to Array

        [Browsable(false)]
        public I_Document this[int id]
        {
            // Returns null for an ID that is not held.
            get { return (I_Document) DocbyID[id.ToString()]; }
        }

        [Browsable(false)]
        public I_Document this[string Filepath]
        {
            // Returns null for a file path that is not held.
            get { return (I_Document) DocbyName[Filepath]; }
        }

        #endregion

        #region Delete

        /// <summary>
        /// The document is fetched first because its FilePath is needed to remove the second key;
        /// an unknown ID returns without change.
        /// </summary>
        public virtual void Delete(int id)
        {
            I_Document d = null;
            if (DocbyID.Contains(id.ToString()))
            {
                d = (I_Document) DocbyID[id.ToString()];
            }
            else
            {
                return;
            }


            DocbyID.Remove(id.ToString());
            DocbyName.Remove(d.FilePath);

            d = null;
        }

        /// <summary>
        /// Mirror of Delete(int): the stored document supplies the ID key for the other table; an
        /// unknown path does nothing.
        /// </summary>
        public virtual void Delete(string Filepath)
        {
            I_Document d = null;
            if (DocbyName.Contains(Filepath))
            {
                d = (I_Document) DocbyName[Filepath];
            }
            else
            {
                return;
            }

            DocbyID.Remove(d.ID.ToString());
            DocbyName.Remove(Filepath);

            d = null;
        }

        #endregion

        #region IContainer

        public bool Contains(int ID)
        {
            return DocbyID.Contains(ID.ToString());
        }

        public bool Contains(string FilePath)
        {
            return DocbyName.Contains(FilePath);
        }

        [Browsable(false)]
        public int Count
        {
            get { return DocbyID.Count; }
        }

        #endregion

        #region IEnumerable Members

        /// <summary>
        /// Enumerates a copy of DocbyID, so each item is a DictionaryEntry whose Value is the
        /// document, not the document itself; documents re-keyed during the enumeration (a new
        /// document gets its database ID) do not disturb it.
        /// </summary>
        public IEnumerator GetEnumerator()
        {
            return
                new DocDictEnumerator(this);
        }

        /// <summary>
        /// Each instance walks its own snapshot of DocbyID taken when it is created.
        /// </summary>
        public class DocDictEnumerator : IEnumerator
        {
            private readonly int index = -1;
            private readonly DocArray owner;
            private IDictionaryEnumerator ve;

            public DocDictEnumerator(DocArray aowner)
            {
                owner = aowner;
                // Since the clone is taken up front, Add and Delete during a foreach do not throw,
                // and a document deleted meanwhile is still yielded.
                ve = ((Hashtable)owner.DocbyID.Clone()).GetEnumerator();
            }

            #region IEnumerator Members

            public object Current
            {
                get { return ve.Current; }
            }

            public bool MoveNext()
            {
                return ve.MoveNext();
            }

            public void Reset()
            {
                // Reset rewinds the same snapshot rather than taking a fresh copy of DocbyID.
                ve.Reset();
            }

            #endregion
        }

        #endregion
    }

    #endregion

    #region FileDocArray


    public class FileDocArray : DocArray
    {
        public override I_Document getNew()
        {
            // Same numbering as the base getNew, but it creates a FileDocument on the shared
            // property store, and it does not add the document to the tables.
            FileDocument Doc = new FileDocument((I_PropArray) Properties);
            InnerAdd(Doc);

            return Doc;
        }
    }

    #endregion

    #region DBDocArray

    public class DBDocArray : DocArray, I_SMAPDocArray, I_Filtrable, I_Reportable_NEW, I_EventMemory
    {
        /// <summary>
        /// Property list whose id_cat values ChangeSMPropsID_cat rewrites.
        /// </summary>
        public CatPropLT SmapProps;

        protected bool mOnline;

        /// <summary>
        /// True between EventRememberStart and EventRememberEnd; while set, delete and update
        /// events only mark m_remChange instead of raising DataChange.
        /// </summary>
        protected bool m_RememberEv;

        /// <summary>
        /// Records that at least one change was held back during a remember window.
        /// </summary>
        protected bool m_remChange;

        public DBDocArray()
        {
            mOnline = false;
            SmapProps = new CatPropLT();
        }

        public DBDocArray(bool isonline) : this()
        {
            // When the online flag is true, the DBDoc events are wired at construction, not just
            // when Online is set later.
            mOnline = isonline;

            if (mOnline)
            {
                EventConnect();
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Handlers are detached before the base disposes the documents.
            EventDisconnect();

            base.Dispose(disposing);
        }

        [Category("SMAP")]
        [Description("Je tento zdroj napojen na udalosti DB jadra?")]
        [DefaultValue(false)]
        public bool Online
        {
            get { return mOnline; }
            set
            {
                // True subscribes to the DBDoc events and false unsubscribes; the field is updated
                // first.
                mOnline = value;
                if (mOnline)
                {
                    EventConnect();
                }
                else
                {
                    EventDisconnect();
                }
            }
        }

        public void EventConnect()
        {
            DBDoc.DocumentRemoved += onDocumentDeleted;
            DBDoc.DocumentUpdated += onDocumentUpdated;
            DBDoc.EventRememberStartRequest += EventRememberStart;
            DBDoc.EventRememberEndRequest += EventRememberEnd;
            // DBDoc can ask this array to detach itself by raising its EventDisconnect event.
            DBDoc.EventDisconnect += EventDisconnect;
        }

        public void EventDisconnect()
        {
            DBDoc.DocumentRemoved -= onDocumentDeleted;
            DBDoc.DocumentUpdated -= onDocumentUpdated;
            DBDoc.EventRememberStartRequest -= EventRememberStart;
            DBDoc.EventRememberEndRequest -= EventRememberEnd;
            DBDoc.EventDisconnect -= EventDisconnect;
        }

        public void EventRememberStart()
        {
            m_RememberEv = true;
        }

        /// <summary>
        /// Ends a batch: at most one DataChange is raised for all deletions and updates that
        /// arrived since EventRememberStart, and then the flag is cleared.
        /// </summary>
        public void EventRememberEnd()
        {
            m_RememberEv = false;
            if (m_remChange)
            {
                onDataChange(new EventArgs());
            }
            m_remChange = false;
        }

        public override I_Document getNew()
        {
            DBDocument D = new DBDocument((I_PropArray) Properties);
            InnerAdd(D);
            return D;
        }

        /// <summary>
        /// id_cat is not used here. Hooking ID_Changed lets OnDocIDChanged re-key the document once
        /// it receives a new ID.
        /// </summary>
        public virtual I_SMAPDocument getNew(int id_cat)
        {
            DBDocument D = (DBDocument) getNew();

            D.ID_Changed += OnDocIDChanged;

            return D;
        }

        public I_SMAPDocument GetISmapDoc(int ID)
        {
            return (I_SMAPDocument) DocbyID[ID.ToString()];
        }

        public I_SMAPDocument GetISmapDoc(string Filepath)
        {
            return (I_SMAPDocument) DocbyName[Filepath];
        }

        /// <summary>
        /// Add reads d.ID, so this relies on the document's ID already holding the new value.
        /// Example: a document moving from -2 to 57 is removed under "-2" and its path, then
        /// re-added under "57".
        /// </summary>
        public virtual void OnDocIDChanged(int oldId)
        {
            if (DocbyID.Contains(oldId.ToString()))
            {
                I_Document d = (I_Document) DocbyID[oldId.ToString()];
                Delete(oldId);
                Add(d);
            }
        }

        #region Synchronize

        #region Synchronize Delegates

        /// <summary>
        /// Handlers can rename the part through Name and stop the run by setting Abort; index is
        /// the 1-based position of the document just synchronized.
        /// </summary>
        public delegate void DBSynchroDoneEventHandler(ref String Name, ref bool Abort, int index);

        public event DBSynchroDoneEventHandler DBSynchroDone;

        public delegate void DBMaxSynchroCountEventHandler(int max);

        public event DBMaxSynchroCountEventHandler DBMaxSynchroCount;

        public delegate void DBErrorEventHandler(string file, string text);

        public event DBErrorEventHandler DBError;

        protected void OnDBError(string file, string t)
        {
            if (DBError != null)
            {
                DBError(file, t);
            }
        }

        protected void onSynchroDone(ref string Name, bool Abort, int index)
        {
            if (DBSynchroDone != null)
            {
                DBSynchroDone(ref Name, ref Abort, index);
            }
        }


        protected void onMaxSynchroCount(int max)
        {
            if (DBMaxSynchroCount != null)
            {
                DBMaxSynchroCount(max);
            }
        }

        #endregion

        #region Synchronize Impl

        /// <summary>
        /// Walks the enumerator snapshot, so each Value must be a DBDocument; no progress events
        /// are raised.
        /// </summary>
        public virtual void Synchronize()
        {
            foreach (DictionaryEntry entry in this)
            {
                ((DBDocument) entry.Value).Synchronize();
            }
        }

        public virtual void Synchronize(ref bool ABORT)
        {
            if (DBMaxSynchroCount != null)
            {
                // Announces the total first so listeners can size a progress display.
                DBMaxSynchroCount(Count);
            }

            int index = 1;
            foreach (DictionaryEntry Entry in this)
            {
                ((DBDocument) Entry.Value).Synchronize();
                if (DBSynchroDone != null)
                {
                    String pn = ((DBDocument) Entry.Value).PartName;
                    DBSynchroDone(ref pn, ref ABORT, index);
                    ((DBDocument) Entry.Value).PartName = pn;
                }

                // ABORT is checked only after the current document has been synchronized and
                // reported. Example: with three documents and ABORT set during the second report,
                // the third is skipped and the caller sees ABORT true.
                if (ABORT)
                {
                    return;
                }
                index = index + 1;
            }
        }

        /// <summary>
        /// Only documents whose GUIDVer.GUID is a key in guids are synchronized, and index counts
        /// only those.
        /// </summary>
        public virtual void Synchronize(ref bool ABORT, Dictionary<string, string> guids)
        {
            if (DBMaxSynchroCount != null)
            {
                // The announced total is guids.Count, which can differ from the number of matching
                // documents held here.
                DBMaxSynchroCount(guids.Count);
            }

            int index = 1;
            DBDocument doc = null;
            foreach (DictionaryEntry Entry in this)
            {
                doc = (DBDocument) Entry.Value;
                if (guids.ContainsKey(doc.GUIDVer.GUID))
                {
                    doc.Synchronize();
                    if (DBSynchroDone != null)
                    {
                        String pn = ((DBDocument) Entry.Value).PartName;
                        DBSynchroDone(ref pn, ref ABORT, index);
                        ((DBDocument) Entry.Value).PartName = pn;
                    }
                    if (ABORT)
                    {
                        return;
                    }
                    index = index + 1;
                }
            }
        }

        /// <summary>
        /// Same GUID-filtered synchronization, but before each matching document is synchronized it
        /// can pull property values from the stored database copy of the same GUID.
        /// </summary>
        public virtual void Synchronize(ref bool ABORT, Dictionary<string, string> guids,
            PropsDict migrateProperties, bool overwriteProperties)
        {
            if (DBMaxSynchroCount != null)
            {
                DBMaxSynchroCount(guids.Count);
            }

            int index = 1;
            // Collects the documents touched by migration so their files can be written once after
            // the loop.
            MultiDocArray tempDocArray = new MultiDocArray();
            DBDocument doc = null;
            foreach (DictionaryEntry Entry in this)
            {
                doc = (DBDocument) Entry.Value;
                if (guids.ContainsKey(doc.GUIDVer.GUID))
                {
                    #region get props from db and replace that property value on cad

                    //this part migrates properties from multiplecad objects to new single cad object
                    if (migrateProperties.Count > 0)
                    {
                        // The document is collected even when the database lookup below finds
                        // nothing.
                        tempDocArray.Add(doc);
                        DBDocument docFromDb = new DBDocument();
                        if (DBDoc.GetDoc_byGUID(doc.GUIDVer.GUID, docFromDb))
                        {
                            // Reads the property values of the database copy so they can be
                            // compared with the document's own.
                            docFromDb.DB_ReadPropVals(true);
                            foreach(DictionaryEntry entry in migrateProperties)
                            {
                                I_Property prop = entry.Value as I_Property;

                                if (docFromDb.Properties.Has(prop.ID))
                                {
                                    ValueDef removedProp = docFromDb.Properties.GetValue(prop.ID) as ValueDef;
                                    if (doc.Properties.Has(prop.ID))
                                    {
                                        ValueDef vd = doc.Properties.GetValue(prop.ID) as ValueDef;

                                        // A differing value replaces the document's only when
                                        // overwriting is allowed or the document's value is blank.
                                        // Example: with overwriteProperties false, a blank value
                                        // becomes the database's "Steel", while "Alu" is kept.
                                        if (vd.Value != removedProp.Value
                                            &&
                                            (overwriteProperties ||
                                                string.IsNullOrWhiteSpace(vd.Value)))
                                        {
                                            doc.Properties.RemoveVal(prop.ID);
                                            // The value taken from the database copy is reassigned
                                            // to this document's ID before it is added.
                                            removedProp.ID_Doc = doc.ID;
                                            doc.Properties.Add(removedProp);
                                        }
                                    }
                                    else
                                    {
                                        // A property the document lacks is always taken from the
                                        // database copy.
                                        removedProp.ID_Doc = doc.ID;
                                        doc.Properties.Add(removedProp);
                                    }
                                }
                            }

                        }
                    }

                    #endregion

                    doc.Synchronize();
                    if (DBSynchroDone != null)
                    {
                        String pn = ((DBDocument) Entry.Value).PartName;
                        DBSynchroDone(ref pn, ref ABORT, index);
                        ((DBDocument) Entry.Value).PartName = pn;
                    }
                    if (ABORT)
                    {
                        // Break rather than return, so documents already collected are still
                        // written back below.
                        break;
                    }
                    index = index + 1;
                }
            }

            // files from temp docarray to dissapear and delete all temp files
            if(tempDocArray.Count > 0)
            {
                // Writes the collected documents' properties with overwrite enabled.
                tempDocArray.File_WriteProps(true);
                // IDs are copied out first because Delete removes entries from DocbyID, and
                // changing a Hashtable while enumerating it directly throws.
                List<int> tempListToMove = new List<int>();
                foreach (DictionaryEntry Entry in tempDocArray.DocbyID)
                {
                    // DocbyID keys are ID strings, so they are parsed back to ints for Delete.
                    tempListToMove.Add(Int32.Parse(((string)Entry.Key).ToString()));
                }


                foreach (int tempID in tempListToMove)
                {
                    tempDocArray.Delete(tempID);
                }
            }
        }

        #endregion

        #endregion

        #region Synchro CLasy vlastnosti

        /// <summary>
        /// Every entry in SmapProps whose id_cat equals old is moved to newid; other entries are
        /// left as they are.
        /// </summary>
        protected void ChangeSMPropsID_cat(int old, int newid)
        {
            I_SMAPProperty Sp = null;
            foreach (object Pr in SmapProps)
            {
                Sp = (I_SMAPProperty) Pr;
                if (Sp.id_cat == old)
                {
                    Sp.id_cat = newid;
                }
            }
        }

        #endregion

        #region Data

        protected virtual void onDataChange(EventArgs e)
        {
            if (DataChange != null)
            {
                DataChange(this, e);
            }
        }

        [Browsable(false)]
        public object Data
        {
            // The live Values collection of DocbyID, not a copy.
            get { return DocbyID.Values; }
        }

        public event EventHandler DataChange;

        #endregion

        #region Filter

        private DBFilter m_Filter;

        [DefaultValue(typeof (SMAP.Base.DBFilter), null)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DBFilter Filter
        {
            // The filter is created on first read and hooked to AfterUpdate, so any later update
            // to it reloads the array.
            get
            {
                if (m_Filter == null)
                {
                    m_Filter = new DBFilter();
                    m_Filter.AfterUpdate += onFilterChanged;
                }
                return m_Filter;
            }
            set
            {
                // The handler moves from the old filter to the new one, so only the current filter
                // triggers reloads.
                if (m_Filter != null)
                {
                    m_Filter.AfterUpdate -= onFilterChanged;
                }

                m_Filter = null;
                m_Filter = value;
                m_Filter.AfterUpdate += onFilterChanged;
            }
        }

        protected bool m_FLoaded = false;

        public void DB_LoadWithFilter()
        {
            onFilterChanged();
        }

        /// <summary>
        /// Clearing first means the result holds only what DBDoc.ProcessFilter puts into this
        /// array, and temporary IDs restart at -2.
        /// </summary>
        public virtual void onFilterChanged()
        {
            Clear();

            DBDoc.ProcessFilter(Filter, this);

            m_FLoaded = true;
            onDataChange(new EventArgs());
        }

        #endregion

        #region Update, Sync

        /// <summary>
        /// IDs not held here are ignored, and no event is raised for them.
        /// </summary>
        protected void onDocumentDeleted(int id_doc)
        {
            if (DocbyID.Contains(id_doc.ToString()))
            {
                Delete(id_doc);
                if (!m_RememberEv)
                {
                    onDataChange(new EventArgs());
                }
                else
                {
                    m_remChange = true;
                }
            }
        }

        protected void onDocumentUpdated(I_SMAPDocument D)
        {
            //Aktualizuje pokud je v DocArray definovany
            if (DocbyID.Contains(D.ID.ToString()))
            {
                // BeginUpdate and EndUpdate wrap the re-read done by UpdateDocCore.
                I_Document Doc = this[D.ID];
                Doc.BeginUpdate();
                UpdateDocCore((DBDocument) Doc);
                Doc.EndUpdate();

                if (!m_RememberEv)
                {
                    onDataChange(new EventArgs());
                }
                else
                {
                    m_remChange = true;
                }
            }
        }

        protected virtual void UpdateDocCore(DBDocument doc)
        {
            // Reads the record for the document's current ID, then its property values.
            doc.DB_Read(doc.ID);
            doc.DB_ReadPropVals(true);
        }

        #endregion
    }

    #endregion

    #region UserDocArray

    public class UserDocArray : DBDocArray
    {
        public UserDocArray()
        {
        }

        public UserDocArray(bool online) : base(online)
        {
        }

        /// <summary>
        /// Creates a UserDocument on the shared store, numbered but not stored.
        /// </summary>
        public override I_Document getNew()
        {
            UserDocument Doc = new UserDocument((I_PropArray) Properties);
            InnerAdd(Doc);

            return Doc;
        }

        public override I_SMAPDocument getNew(int id_cat)
        {
            UserDocument Doc = (UserDocument) getNew();

            // Same ID_Changed hookup as the base overload, applied to the user document.
            Doc.ID_Changed += OnDocIDChanged;

            return Doc;
        }
    }

    #endregion

    #region STDDocArray

    public class STDDocArray : DBDocArray
    {
        public STDDocArray()
        {
        }

        public STDDocArray(bool online) : base(online)
        {
        }

        /// <summary>
        /// Creates a StdDocument on the shared store, numbered but not stored.
        /// </summary>
        public override I_Document getNew()
        {
            StdDocument Doc = new StdDocument((I_PropArray) Properties);
            InnerAdd(Doc);
            return Doc;
        }

        public override I_SMAPDocument getNew(int id_cat)
        {
            StdDocument Doc = (StdDocument) getNew();

            Doc.ID_Changed += OnDocIDChanged;

            return Doc;
        }
    }

    #endregion

    #region MultiDocArray

    public class MultiDocArray : DBDocArray
    {
        /// <summary>
        /// A positive id_cat gives a StdDocument; zero or a negative value gives a plain
        /// DBDocument. The parameterless getNew inherited from DBDocArray always gives a
        /// DBDocument.
        /// </summary>
        public override I_SMAPDocument getNew(int id_cat)
        {
            I_SMAPDocument Doc = null;
            if (id_cat > 0)
            {
                Doc = new StdDocument((I_PropArray) Properties);
            }
            else
            {
                Doc = new DBDocument((I_PropArray) Properties);
            }

            InnerAdd(Doc);
            Doc.ID_Changed += OnDocIDChanged;
            return Doc;
        }

        public MultiDocArray()
        {
        }

        public MultiDocArray(bool online) : base(online)
        {
        }

        /// <summary>
        /// Runs in two passes: a StatusID of 0 marks a standard document whose values are grouped
        /// by source file, and any other status writes its own file at once. Each distinct source
        /// file is then downloaded, patched and uploaded once.
        /// </summary>
        public void File_WriteProps(bool Overwrite)
        {
            Collection docs = new Collection();
            Collection source = new Collection();
            foreach (DictionaryEntry d in this)
            {
                I_Document docinfo = (I_Document)d.Value;
                if (docinfo.StatusID == 0)  //Standard doc
                {
                    docs.Add(docinfo);
                    // Every document with StatusID 0 must be a StdDocument, and every other one a
                    // FileDocument, or the casts here throw.
                    string sfp = ((StdDocument)docinfo).SourceFP;
                    if (!source.Contains(sfp))
                    {
                        // The path doubles as the Collection key, so each source file is queued
                        // only once.
                        source.Add(sfp, sfp);
                    }
                }
                else     //CAD doc
                {
                    ((FileDocument)docinfo).File_WriteProps(Overwrite);
                }
               

            }

            foreach (string fp in source)
            {
                // Works on the local copy returned for editing; that copy is read, written and
                // then uploaded back.
                string STF_Filepath = FileServer.DownloadForEdit(fp);

                SMAPInfo Info_temp = new SMAPInfo();

                

                Info_temp.Read(STF_Filepath, true, true, false);

                // GUIDs are assigned to the freshly read data before any rows are changed.
                DataGuide.dg.AssignGUIDs(Info_temp, new EmptyLogMan(false), true, false, false);

                PropMan tmpProps = new PropMan();
                // Loads the values currently in the file so unchanged properties can be recognized
                // below.
                tmpProps.ReadFile(STF_Filepath);
                

                foreach (StdDocument sd in docs)
                {
                    if (sd.SourceFP == fp)
                    {

                        //Delete Props From STF_Temp
                        System.Data.DataView DV = new System.Data.DataView(Info_temp.gs.gds.Props);
                        // Selects only the Props rows of this document's variant.
                        DV.RowFilter = "idVariant = " + sd.iVariant.ToString();
                        {
                            // Deleting runs from the last row to the first because each deletion
                            // shifts the rows after it down in the view.
                            for (Int32 i = DV.Count - 1; i >= 0; i -= 1)
                            {
                                DV.Delete(i);
                            }

                        }
                        DV.Dispose();

                        //Add soupdated props to STF_Temp
                        int Iterator = 0;
                        foreach (PropValTwin p in sd.Properties)
                        {
                            // Only STANDARD, CUSTOM and CAD properties are written; any other
                            // class is skipped.
                            if ((p.SmapTyp == PROP_CLASS.STANDARD || (p.SmapTyp == PROP_CLASS.CUSTOM)) ||
                                (p.SmapTyp == PROP_CLASS.CAD))
                            {
                                bool update = true;

                                if (tmpProps.Has(p.Id_prop))
                                {
                                    // A property whose string value matches the one in the file is
                                    // not re-added.
                                    if (tmpProps[p.Id_prop].StrVal == p.strVal)
                                        update = false;
                                }

                                if (update)
                                {
                                    switch (p.SmapTyp)
                                    {
                                        // A STANDARD row keeps the property ID and an empty name.
                                        case PROP_CLASS.STANDARD:
                                            Info_temp.gs.gds.Props.AddPropsRow(
                                                Iterator,
                                                sd.iVariant,
                                                (Int16) p.SmapTyp,
                                                p.Id_prop,
                                                "",
                                                p.strVal);
                                            break;
                                        // A CUSTOM row stores ID 0 and identifies the property by
                                        // its name.
                                        case PROP_CLASS.CUSTOM:
                                            Info_temp.gs.gds.Props.AddPropsRow(
                                                Iterator,
                                                sd.iVariant,
                                                (Int16) p.SmapTyp,
                                                0,
                                                p.Name,
                                                p.strVal);
                                            break;
                                        // A CAD row stores the ID relative to
                                        // General.CADPropsStartID.
                                        case PROP_CLASS.CAD:
                                            Info_temp.gs.gds.Props.AddPropsRow(
                                                Iterator,
                                                sd.iVariant,
                                                (Int16) p.SmapTyp,
                                                p.Id_prop - General.CADPropsStartID,
                                                "",
                                                p.strVal);
                                            break;
                                    }
                                    // Row numbers count only the rows added for this document,
                                    // starting from 0.
                                    Iterator += 1;
                                }
                            }
                        }
                    }
                }

                ((StreamBase) Info_temp.gs).Write(STF_Filepath);
                    
                // The edited file is returned to the file server only after the whole source has
                // been written.
                FileServer.UploadAfterEdit(fp, false, false);
            }
        }
    }

    #endregion

    #region DBLinkArray

    /// <summary>
    /// Link array whose getNew only constructs a DBDocument; nothing is added to the list.
    /// </summary>
    public class DBLinkArray : LinkArray, I_SmapLinkArray
    {
        public override I_Document getNew()
        {
            return new DBDocument();
        }


        public I_SMAPDocument GetISmapDoc(int index)
        {
            // Looks up by position in List, not by document ID.
            return (I_SMAPDocument) List[index];
        }
    }

    #endregion

    #region UserLinkArray

    public class UserLinkArray : DBLinkArray
    {
        /// <summary>
        /// Constructs a UserDocument without adding it to the list.
        /// </summary>
        public override I_Document getNew()
        {
            return new UserDocument();
        }
    }

    #endregion

    #region StdLinkArray

    public class StdLinkArray : DBLinkArray
    {
        /// <summary>
        /// Constructs a StdDocument without adding it to the list.
        /// </summary>
        public override I_Document getNew()
        {
            return new StdDocument();
        }
    }

    #endregion
}
