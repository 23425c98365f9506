using System;
using System.Data;
using System.Collections.Specialized;
using System.ComponentModel;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.Common.Streams;

namespace AlleVia.SMAP.Document
{
    /// <summary>
    /// This array handles the storage of bookmarks.
    /// It stores the data in XML document format into file 'document.bmk' into target directory that can be changed
    /// </summary>
    public class BookmarkArray : MultiDocArray
    {
        #region attribs
        public const string DOC_SRC_NAME = "document.bmk";
        protected DocDNFTerm m_DocTerm;

        /// <summary>
        /// Static, so every instance in the process hears every save; each constructor subscribes
        /// and Dispose unsubscribes, so the event keeps an instance referenced until it is disposed.
        /// </summary>
        protected static event FileSyncEventHandler FileSync;

        /// <summary>
        /// Return or sets DNF Filterterm for documents
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DocDNFTerm DocTerm
        {
            get { return this.m_DocTerm; }
            set { this.m_DocTerm = value; }
        }
        /// <summary>
        /// Dataset with Bookmarks
        /// </summary>
        protected BookmarkSet dsBookmark = new BookmarkSet();
        /// <summary>
        /// Source file name
        /// </summary>
        protected string srcName = DOC_SRC_NAME;
        /// <summary>
        /// Full source file path
        /// </summary>
        protected string srcPath = FileServer.BuildPath(FileServer.GetTempDirectory(), BookmarkArray.DOC_SRC_NAME);

        private string[] m_guidA;
        #endregion
        #region contruction
        /// <summary>
        /// Constructor
        /// </summary>
        public BookmarkArray()
        {
            // Subscription lets this instance reload when another instance saves the same file.
            FileSync += new FileSyncEventHandler(BookmarkArray_FileSync);
        }
        /// <summary>
        /// Constructor that makes docarray online or not
        /// </summary>
        /// <param name="online">True if online</param>
        public BookmarkArray(bool online)
            : base(online)
        {
            FileSync += new FileSyncEventHandler(BookmarkArray_FileSync);
        }
        /// <summary>
        /// Unhooks from the static save event, so a disposed instance no longer reloads on others' saves
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            FileSync -= new FileSyncEventHandler(BookmarkArray_FileSync);
            base.Dispose(disposing);
        }
        #endregion

        #region public methods
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string[] GUIDArray
        {
            get { return m_guidA; }
            set { m_guidA = value; }
        }
        /// <summary>
        /// Reloads the array in memory by documents stored in XML dataset
        /// </summary>
        public void DB_Load()
        {
            DBDocument doc = null;
            // The array is rebuilt from scratch on every call; rows filtered out stay in the
            // dataset and reappear when the filter allows them.
            Clear();
            DBDocument newdoc = null;
            DocClause clause = null;
            bool process;
            if (m_guidA != null && m_guidA.Length > 0)
            {
                Array.Sort(m_guidA);
            }
            foreach (BookmarkSet.BookmarkRow row in dsBookmark.Bookmark)
            {
                process = false;
                // A positive ID means the stored path still resolves to a document; otherwise the
                // row is treated as a moved file and looked up by file name without extension.
                if (DBDoc.Get_DocID_By_FilePath(row.FilePath) > 0)
                {
                    //doc zafindrovan
                    doc = new DBDocument();
                    doc.DB_Read(row.FilePath);
                    clause = new DocClause(DOCATTRIB.ID, Comparation.C_EQUAL, doc.ID);
                    //nastaveno filtrovani bmk
                    if ((DocTerm != null) && (DocTerm.Count > 0))
                    {
                        // The ID clause is added to the shared DocTerm only for this query and
                        // removed right after, so DocTerm keeps its caller's clauses between rows.
                        // If bmkShow throws, the clause stays in DocTerm.
                        DocTerm.Add(clause);
                        process = DBDoc.bmkShow(DocTerm);
                        DocTerm.Remove(clause);
                    }
                    else
                    {
                        process = true;
                    }

                    // A document whose GUID is not empty is kept only when the GUID is in m_guidA;
                    // m_guidA must be sorted for BinarySearch, which is why DB_Load sorts it
                    // first. A null m_guidA disables this check; an empty array rejects every
                    // document with a non-empty GUID.
                    if (doc.GUIDVer.GUID != Guids.EMPTY_GUID && m_guidA != null && Array.BinarySearch(m_guidA, doc.GUIDVer.GUID) < 0)
                    {
                        process = false;
                    }
                    if (process)
                    {
                        newdoc = (DBDocument)this.getNew(doc.ID_Cat);
                        newdoc.DB_Read(row.FilePath);
                        newdoc.DB_ReadAll(true);
                        this.Add(newdoc);
                    }
                    doc.Dispose();
                    doc = null;
                    clause = null;
                }
                else
                {
                    //doc nezafindrovan (asi se zmenila cesta na disku) hledame podle filename a statutu A
                    string testpath = DBDoc.GetDocByFilename(FileServer.GetFileNameWithoutExtension(row.FilePath));
                    // "#" is the not-found result of GetDocByFilename; a row with no match is kept
                    // in the dataset but adds nothing to the array.
                    if (testpath != "#")
                    {
                        doc = new DBDocument();
                        doc.DB_Read(testpath);
                        clause = new DocClause(DOCATTRIB.ID, Comparation.C_EQUAL, doc.ID);
                        //nastaveno filtrovani bmk
                        if ((DocTerm != null) && (DocTerm.Count > 0))
                        {
                            DocTerm.Add(clause);
                            process = DBDoc.bmkShow(DocTerm);
                            DocTerm.Remove(clause);
                        }
                        else
                        {
                            process = true;
                        }
                        if (doc.GUIDVer.GUID != Guids.EMPTY_GUID && m_guidA != null && Array.BinarySearch(m_guidA, doc.GUIDVer.GUID) < 0)
                        {
                            process = false;
                        }
                        if (process)
                        {
                            //zmenime path v bmk
                            newdoc = (DBDocument)this.getNew(doc.ID_Cat);
                            newdoc.DB_Read(doc.FilePath);
                            newdoc.DB_ReadAll(true);
                            this.Add(newdoc);
                            // The row is repointed to the found path, so the move persists only
                            // when the dataset is saved afterwards, as the Add, Remove and Clear
                            // methods do.
                            row.FilePath = doc.FilePath;
                        }
                        doc.Dispose();
                        doc = null;
                        clause = null;
                    }
                }
            }
            // Fires once after the whole rebuild, even when nothing was added.
            onDataChange(new EventArgs());
        }
        /// <summary>
        /// Adds the document to bookmarks, then reloads the array and saves the XML file
        /// </summary>
        /// <param name="docs">Documents</param>
        public void AddBookmarks(DBDocument[] docs)
        {
            foreach (DBDocument doc in docs)
            {
                AddBookmark(doc);
            }
            DB_Load();
            SaveFile(null, true);
        }
        /// <summary>
        /// Adds the document array to bookmarks, then reloads the array and saves the XML file
        /// </summary>
        /// <param name="docs">Documents</param>
        public void AddBookmarks(DBDocArray docs)
        {
            foreach (System.Collections.DictionaryEntry de in docs)
            {
                AddBookmark((DBDocument)de.Value);
            }
            DB_Load();
            SaveFile(null, true);
        }
        /// <summary>
        /// Adds a document to bookmarks
        /// </summary>
        /// <param name="doc">Document</param>
        protected void AddBookmark(DBDocument doc)
        {
            // FilePath is the key of the bookmark table, so a document already bookmarked is not
            // added twice.
            if (dsBookmark.Bookmark.FindByFilePath(doc.FilePath) == null)
            {
                dsBookmark.Bookmark.AddBookmarkRow(doc.FilePath);
            }
        }
        /// <summary>
        /// Removes the array of documents from bookmarks, then reloads the array and saves the XML file
        /// </summary>
        /// <param name="docIDs">Array of IDs</param>
        public void RemoveBookmarks(int[] docIDs)
        {
            foreach (int docID in docIDs)
            {
                // this[docID] must return a loaded document for each ID; the XML row is matched by
                // file path, not by ID.
                BookmarkSet.BookmarkRow row = dsBookmark.Bookmark.FindByFilePath(this[docID].FilePath);
                if (row != null)
                {
                    dsBookmark.Bookmark.RemoveBookmarkRow(row);
                }
            }
            DB_Load();
            SaveFile(null, true);
        }
        /// <summary>
        /// Removes all Bookmarks
        /// </summary>
        public void ClearBookmarks()
        {
            this.dsBookmark.Clear();
            DB_Load();
            SaveFile(null, true);
        }
        /// <summary>
        /// Reads the XML data from file into bookmark dataset, then reloads the array
        /// </summary>
        /// <param name="ErrFileList">Error file list to be filled in case of failure</param>
        public void LoadFile(StringCollection ErrFileList = null)
        {
            // A missing file leaves both the dataset and the array untouched.
            if (!FileServer.FileExists(this.srcPath))
            {
                return;
            }
            this.dsBookmark.Clear();
            
            try
            {
                // Reading with IgnoreSchema relies on the schema of the typed BookmarkSet; on
                // failure the dataset is left empty and the array is not reloaded, so it keeps its
                // previous contents.
                FileServer.ReadXML(this.dsBookmark, this.srcPath, XmlReadMode.IgnoreSchema);
            }
            catch (Exception ex)
            {
                this.dsBookmark.Clear();
                if (ErrFileList != null)
                {
                    ErrFileList.Add(string.Format("'{0}': {1}", this.srcPath, ex.Message));
                }
                return;
            }
            DB_Load(); 
        }
        /// <summary>
        /// Saves the XML data to file.
        /// In case of success it sends a signal to synchronize the file
        /// </summary>
        /// <param name="ErrFileList">Error file list to be filled in case of failure</param>
        /// <param name="doFileSync">Optional parameter to turn on file synchronisation</param>
        public void SaveFile(StringCollection ErrFileList = null, bool doFileSync = false)
        {
            try
            {
                FileServer.WriteXML(this.dsBookmark, this.srcPath, XmlWriteMode.IgnoreSchema);
            }
            catch (Exception ex)
            {
                if (ErrFileList != null)
                {
                    ErrFileList.Add(string.Format("'{0}': {1}", this.srcPath, ex.Message));
                }
            }
        
            // The sync event is raised even when writing failed, so other instances may reload an
            // older file.
            if (doFileSync && FileSync != null)
            {
                FileSync(this, new EventArgs());
            }

        }
        /// <summary>
        /// Source XML file name
        /// </summary>
        [DefaultValue(DOC_SRC_NAME)]
        [CategoryAttribute("SMAP")]
        public string SourceFileName
        {
            get
            {
                return this.srcName;
            }
            set
            {
                if (value == null)
                {
                    this.srcName = "";
                }
                else
                {
                    this.srcName = value;
                }
                // The path is always rebuilt under the temp directory; a null name becomes empty,
                // so the path then points at the temp directory itself.
                this.srcPath = FileServer.BuildPath(FileServer.GetTempDirectory(), this.srcName);
            }
        }

        private void BookmarkArray_FileSync(BookmarkArray sender, EventArgs e)
        {
            // Ignores its own save and instances bound to a different file; sender can never be
            // null here because SaveFile passes this.
            if (sender == this || sender.srcPath != this.srcPath) { return; }
            this.LoadFile(null);
        }
        #endregion
        #region delegates
        protected delegate void FileSyncEventHandler(BookmarkArray sender, EventArgs e);
        #endregion
    }
}
