/*
 * Holds one document's attributes in an object array indexed by DOCATTRIB, with typed properties
 * that read and write its slots and cache revision, version and GUID objects beside them. Setters
 * for linked values go through one another so the row and the caches agree: FilePath derives the
 * name and extension, GUIDVer writes both the GUID and version slots, and SetVal sends those
 * attributes through these setters. A property manager is created lazily or from a property
 * definition, and each of its value changes raises DataChange. Display methods turn the stored
 * values into strings, and DisplayStatus also checks whether the file exists.
 */
using System;
using AlleVia.SMAP.Base;
namespace AlleVia.SMAP.Document
{
	/// <summary>
	/// Document Object
	/// </summary>
    public class Document : Base.I_Document, Base.I_SupportUpdate, Base.I_DocDisplay, IDisposable, Base.I_Reportable_NEW
    {
        protected string m_FilenameWE;
        protected string m_Ext;
        /// <summary>
        /// Sized in the constructor to the number of DOCATTRIB values and indexed by casting a
        /// DOCATTRIB to int. It is null after Dispose, which is why the getters read it with ?[].
        /// </summary>
        protected object[] m_Row; //order NEW!!!: FILEPATH, FILENAME, EXTENSION, ASMSTREAM, REVISION, VERSION, STATUS, DESCRIPTION, ID_CAT, ID, TASK, MACHINE, OPENWITH, CLICKSEND,  GUIDDOC, GUIDVER, BOX, LASTMODIFICATION
        /// <summary>
        /// Cached revision object; the Revision getter rebuilds it whenever its integer differs
        /// from the REVISION slot.
        /// </summary>
        protected AlleVia.Common.SmapVersion m_Rev;
        protected AlleVia.Common.SmapVersion m_Ver;
        protected SMAP.Base.GUIDVer mGUIDVer = AlleVia.SMAP.Base.GUIDVer.EMPTY;
        /// <summary>
        /// Set true only when FilePath is given the fixed marker string, and false for any other
        /// path.
        /// </summary>
        protected bool m_CadActDoc; // = false;
        protected ProjectPropMan m_Props;
        protected bool m_DuringUpdate; // used to manage Update method performance

        #region "Members"
        /// <summary>
        /// The property id is not passed on, so listeners only learn that something changed.
        /// </summary>
        protected void onPropManValChange(int id_prop) {
            OnDataChange(new EventArgs());
        }
        public AlleVia.SMAP.Base.I_PropMan Props
        {
            get
            {
                // Created on first access, so a document built without a property definition still
                // has a manager; the handler is attached once, either here or in the PropDef
                // constructor.
                if (m_Props == null)
                {
                    m_Props = new ProjectPropMan();
                    m_Props.PropValChange += new PropMan.PropValChangeEventHandler(onPropManValChange);
                }
                return m_Props;
            }
        }
        AlleVia.SMAP.Base.I_PropMan AlleVia.SMAP.Base.I_Document.Properties
        {
            get { return Props; }
        }
        public ProjectPropMan Properties
        {
            // The cast holds because m_Props is only ever assigned a ProjectPropMan.
            get { return (ProjectPropMan)Props; }
        }
        #endregion
        /// <summary>
        /// Passes its own PropDef parameter by ref, so a dictionary replaced by ProjectPropMan does
        /// not reach this constructor's caller.
        /// </summary>
        public Document(string aFilePath, AlleVia.SMAP.Base.I_PropArray PropDef) : this(ref PropDef)
        {
            FilePath = aFilePath;
        }
        public Document(string aFilePath)
            : this()
        {
            FilePath = aFilePath;
        }
        public Document(ref AlleVia.SMAP.Base.I_PropArray PropDef)
            : this()
        {
            // PropDef is passed by ref so ProjectPropMan can replace the dictionary, and the
            // result is written back to the caller's PropDef.
            PropsDict PropDictRef = (PropsDict)PropDef;
            m_Props = new ProjectPropMan(ref PropDictRef);
            m_Props.PropValChange += new PropMan.PropValChangeEventHandler(onPropManValChange);
            PropDef = (AlleVia.SMAP.Base.I_PropArray)PropDictRef;
        }

        protected Document()
        {
            // Row array has a slot for every DOCATTRIB.
            m_Row = (object[])Array.CreateInstance(typeof(Object), Enum.GetValues(typeof(Base.DOCATTRIB)).Length);
            // -1 for ID_Cat makes DisplayStatus treat the document as new, because ID_Cat > 0 is
            // false, until a category is assigned.
            ID = -1;
            ID_Cat = -1;
            StatusID = ((Base.STATUS)(-1));
            // Goes through the setter, so the REVISION slot and m_Rev are filled together and the
            // first Revision read needs no rebuild.
            Revision = new AlleVia.Common.SmapVersion();
            // Goes through the GUIDVer setter, which also fills the GUIDDOC and VERSION slots and
            // m_Ver.
            GUIDVer = new AlleVia.SMAP.Base.GUIDVer(Common.Streams.Guids.EMPTY_GUID, 0);
            m_Row[15] = "#";
            LastModified = -1;
        }
        public void Dispose()
        {
            // After m_Row is nulled, getters that read it with ?[] return empty or zero values
            // instead of throwing.
            mGUIDVer = null;
            Revision = null;
            m_Row = null;
            // Properties goes through Props, so a manager is created here if none existed and then
            // unbound. The -= removes the handler because a delegate for the same method and
            // target compares equal.
            Properties.Unbind(true);
            m_Props.PropValChange -= new PropMan.PropValChangeEventHandler(onPropManValChange);
        }

        //_____________________________________________________________________________________FileName and Path
        /// <summary>
        /// Extension of the document
        /// </summary>
        /// <value>Extension</value>
        public string Extension
        {
            get
            {
                return m_Ext;
            }
            set
            {
                m_Ext = value;
            }
        }
        /// <summary>
        /// File name with extension
        /// </summary>
        /// <value>Filename.Extension</value>
		public string FileName
		{
			get
			{
				// Always inserts the dot, so an empty Extension gives a name ending in ".".
				return m_FilenameWE + "." + Extension;
			}
			set
			{
                // Only the name part changes; Extension keeps its earlier value and the FILEPATH
                // slot is not touched.
                m_FilenameWE = AlleVia.SMAP.Base.FileServer.GetFileNameWithoutExtension(value);
			}
		}
        /// <summary>
        /// File name without the extesion
        /// </summary>
        /// <value>Filename</value>
		public string FileNameWE
		{
			get
			{
				return m_FilenameWE;
			}
			set
			{
                m_FilenameWE = value;
			}
		}
        // Added to deal with massive reference update changes
        public void SetFilePathOnly(string file)
        {
            // Unlike the FilePath setter, this leaves the name, the extension and m_CadActDoc
            // unchanged.
            m_Row[(int)Base.DOCATTRIB.FILEPATH] = file;
        }
        /// <summary>
        /// The path of the selected document (it must contain the file name too)
        /// </summary>
        /// <value>Drive-X + Directories + File name</value>
        public virtual string FilePath
        {
            get
            {
                // Convert.ToString of a null slot yields an empty string, so an unset path or a
                // disposed document returns "" rather than null.
                return Convert.ToString(m_Row?[(int)Base.DOCATTRIB.FILEPATH]);
            }
            set
            {
                // The fixed marker string is stored as it is, without deriving a name or
                // extension. Any other value is split into name and extension and clears
                // m_CadActDoc.
                if (value != "@#$%^&\\\\\\\\\\$%//")
                {
                    m_Row[(int)Base.DOCATTRIB.FILEPATH] = value;
                    m_FilenameWE = AlleVia.SMAP.Base.FileServer.GetFileNameWithoutExtension(value);
                    Extension = AlleVia.SMAP.Base.FileServer.GetExtensionName(value);
                    m_CadActDoc = false;
                }
                else
                {
                    m_Row[(int)Base.DOCATTRIB.FILEPATH] = value;
                    m_CadActDoc = true;
                }
            }
        }
        [Obsolete("Use GUIDVer.GUID instead.")]
        public String GUIDDoc { 
            get { return m_Row?[(int)Base.DOCATTRIB.GUIDDOC]?.ToString(); }
            // Keeps the current version and leaves the VERSION slot and m_Ver as they are.
            set { m_Row[(int)Base.DOCATTRIB.GUIDDOC] = value; mGUIDVer = new SMAP.Base.GUIDVer(value, mGUIDVer.Version); }
        }
        public virtual int ID
        {
            get { return Convert.ToInt32(m_Row?[(int)Base.DOCATTRIB.ID]); }
            set { m_Row[(int)Base.DOCATTRIB.ID] = value; }
        }
        /// <summary>
        /// Document category. Category is stored in the same command type.
        /// Value must greater then zero.
        /// </summary>
        /// <value>Number, greater then zero</value>
        public virtual int ID_Cat
        {
            get { return Convert.ToInt32(m_Row?[(int)Base.DOCATTRIB.ID_CAT]); }
            set { m_Row[(int)Base.DOCATTRIB.ID_CAT] = value; }
        }
        public virtual AlleVia.Common.SmapVersion Revision
        {
            get
            {
                // The row is the source of truth. SetVal(REVISION, 3) writes 3 straight into the
                // slot, so the next read sees that m_Rev differs from 3 and builds a new
                // SmapVersion(3).
                if (m_Rev.ToInteger() != Convert.ToInt32(m_Row?[(int)Base.DOCATTRIB.REVISION]))
                {
                    m_Rev = new AlleVia.Common.SmapVersion(Convert.ToInt32(m_Row?[(int)Base.DOCATTRIB.REVISION]));
                }
                return m_Rev;
            }
            set
            {
                if (value != null)
                {
                    m_Row[(int)Base.DOCATTRIB.REVISION] = value.ToInteger();
                }
                m_Rev = value;
            }
        }
        public virtual Base.STATUS StatusID
        {
            // The slot may hold the enum boxed by this setter or an integer written by SetVal;
            // Convert.ToInt32 reads both.
            get { return (Base.STATUS)Convert.ToInt32(m_Row?[(int)Base.DOCATTRIB.STATUS]); }
            set { m_Row[(int)Base.DOCATTRIB.STATUS] = value; }
        }
        [Obsolete("Use GUIDVer.Version instead.")]
        public virtual AlleVia.Common.SmapVersion Version
        {
            get
            {
                if (m_Ver.ToInteger() != Convert.ToInt32(m_Row?[(int)Base.DOCATTRIB.VERSION]))
                {
                    m_Ver = new AlleVia.Common.SmapVersion(Convert.ToInt32(m_Row?[(int)Base.DOCATTRIB.VERSION]));
                }
                return m_Ver;
            }
            set
            {
                if (value != null)
                {
                    m_Row[(int)Base.DOCATTRIB.VERSION] = value.ToInteger();
                }
                m_Ver = value;
                // Rebuilds mGUIDVer with the current GUID so that GUIDVer.Version and
                // DisplayVersion follow this setter.
                mGUIDVer = new SMAP.Base.GUIDVer(mGUIDVer.GUID, value);
            }
        }
        public Base.I_Document getNew()
        {
            // Returns a blank document from the protected constructor, with the default sentinel
            // values and no file path.
            return new AlleVia.SMAP.Document.Document();
        }
        /// <summary>
        /// Return an attribute of the document.
        /// </summary>
        /// <param name="attrib">DOCATTRIB</param>
        public object GetVal(Base.DOCATTRIB attrib)
        {
            // Returns the raw slot as stored, for example REVISION as an int, and null after
            // Dispose.
            return m_Row?[(int)attrib];
        }
        /// <summary>
        /// Set an attribute of the document.
        /// </summary>
        /// <param name="attrib"></param>
        /// <param name="value"></param>
        public void SetVal(Base.DOCATTRIB attrib, object value)
        {
            // FILEPATH re-derives the name and extension. VERSION and GUIDDOC rebuild GUIDVer
            // while keeping the other half. Every other attribute, including REVISION, goes
            // straight into the row and is picked up lazily by its getter.
            switch (attrib)
            {
                case Base.DOCATTRIB.FILEPATH:
                    FilePath = Convert.ToString(value);
                    break;
                case Base.DOCATTRIB.VERSION:
                    GUIDVer = new SMAP.Base.GUIDVer(mGUIDVer.GUID, Convert.ToInt32(value));
                    break;
                case Base.DOCATTRIB.ID_CAT:
                    ID_Cat = Convert.ToInt32(value);
                    break;
                case Base.DOCATTRIB.GUIDDOC:
                    GUIDVer = new SMAP.Base.GUIDVer(Convert.ToString(value), mGUIDVer.Version);
                    break;
                default:
                    m_Row[(int)attrib] = value;
                    break;
            }
        }
        public SMAP.Base.GUIDVer GUIDVer
        {
            get { return mGUIDVer; }
            set
            {
                // A null value is ignored. Otherwise the GUID and version slots, mGUIDVer and
                // m_Ver are set together, so GUIDDoc, Version and DisplayVersion agree.
                if (value != null)
                {
                    m_Row[(int)Base.DOCATTRIB.GUIDDOC] = value.GUID;
                    m_Row[(int)Base.DOCATTRIB.VERSION] = value.Version.ToInteger();
                    mGUIDVer = value;
                    m_Ver = value.Version;
                }
            }
        }
        public long LastModified
        {
            get { return Convert.ToInt64(m_Row?[(int)Base.DOCATTRIB.LASTMODIFICATION]); }
            set { m_Row[(int)Base.DOCATTRIB.LASTMODIFICATION] = value; }
        }
        /// <summary>
        /// Looked up once from the localized string table, when the type is initialised.
        /// </summary>
        public static String DISPLAY_NONE = AlleVia.SMAP.Base.LocalLRS.GetStr("strNone");
        /// <summary>
        /// Convert the STATUS enum value to localized status string
        /// </summary>
        /// <returns>String</returns>
        public virtual string DisplayStatus()
        {
            // Example: ID_Cat 5 with STANDARD shows STANDARD without touching the disk. With any
            // other status it shows STANDARD if the file exists and ERROR_MISSING_FILE if not.
            // ID_Cat -1 gives STANDARD_NEWDOC or ERROR_MISSING_FILE.
            if (ID_Cat > 0)
            {
                if (StatusID == Base.STATUS.STANDARD || StatusID == Base.STATUS.PROTECTED)
                    return StatusResolver.GetStatus(StatusID);
                if (AlleVia.SMAP.Base.FileServer.FileExists(FilePath))
                {
                    return StatusResolver.GetStatus(Base.STATUS.STANDARD);
                }
                else
                {
                    return StatusResolver.GetStatus(Base.STATUS.ERROR_MISSING_FILE);
                }
            }
            else
            {
                if (AlleVia.SMAP.Base.FileServer.FileExists(FilePath))
                {
                    return StatusResolver.GetStatus(Base.STATUS.STANDARD_NEWDOC);
                }
                else
                {
                    return StatusResolver.GetStatus(Base.STATUS.ERROR_MISSING_FILE);
                }
            }
        }
        /// <summary>
        /// Prority needs from NC machines
        /// </summary>
        /// <returns>String</returns>
        public virtual string DisplayPriority()
        {	// Silent
            return " ";
        }
        public virtual string DisplayPath()
        {
            return FilePath;
        }
        public virtual string DisplayExtension()
        {
            return Extension;
        }
        public virtual string DisplayFileName()
        {
            return FileName;
        }
        public virtual string DisplayFileNameWE()
        {
            return FileNameWE;
        }
        public virtual string DisplayRevision()
        {
            return Revision.ToString();
        }
        public virtual string DisplayVersion()
        {
            // Reads from GUIDVer rather than the obsolete Version property; the GUIDVer setter
            // keeps both in step.
            return GUIDVer.Version.ToString();
        }

        public virtual string RealPartName()
        {
            return "#";
        }
        public virtual string ViewPath()
        {
            return FilePath;
        }
        /// <summary>
        /// Deklarálja, hogy a propertink közül melyik az, amelyiknek a tartalma felhasználható riport gyártáshoz disztribúció esetén
        /// </summary>
        /// <param name="propName"></param>
        /// <returns></returns>
        public static bool IsReportableProp(String propName)
        {
            // Case and surrounding spaces are ignored: " asmstream " becomes "ASMSTREAM" and
            // returns false, while any name not in the list returns true.
            String propNameUpper = propName.ToUpper().Trim();
            if (propNameUpper == "ORGANIZER"
                || propNameUpper == "USERGUID"
                || propNameUpper == "KRONESMASTREAM"
                || (propNameUpper == "ASMSTREAM")
                || (propNameUpper == "CSSTREAM")
                || (propNameUpper == "MASTREAM")
                || (propNameUpper == "QPSTREAM")
                || (propNameUpper == "PLSTREAM")
                || (propNameUpper == "PRINFO")
                || (propNameUpper == "MaterialUpdate".ToUpper())
                )
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        public virtual bool IsInvisibleChar(int id_prop)
        {
            return false;
        }

        public override string ToString()
        {

            // Calls DisplayStatus, so building this string also checks whether the file exists.
            return "ID=" + ID.ToString()
                + ", Filepath=" + FilePath
                + ", Status=" + DisplayStatus()
                + ", ID_cat=" + ID_Cat.ToString()
                + ", Revision=" + Revision.ToString()
                + ", Version=" + GUIDVer.Version.ToString()
                + " } \r\n";
        }
        internal void Clear()
        {
            // Unbinds with false rather than Dispose's true, and keeps the row, the caches and the
            // DataChange handler.
            Properties.Unbind(false);
        }

        /// <summary>
        /// Raised when a Primary properties are changed
        /// </summary>
        public event EventHandler DataChange;

        /// <summary>
        /// Raised from onPropManValChange for each property value change.
        /// </summary>
        protected virtual void OnDataChange(EventArgs e)
        {
            if (DataChange != null)
            {
                DataChange(this, e);
            }
        }

        /// <summary>
        /// Megad(hat)ja a groupok megjelenno tartalmat
        /// </summary>
        public virtual object Data
        {
            get
            {
                // Reading Data creates the property manager if it does not exist yet.
                return Properties;
            }
        }

        /// <summary>
        /// Calls do not nest: one EndUpdate clears the flag however many BeginUpdate calls came
        /// before it.
        /// </summary>
        public virtual void BeginUpdate()
        {
            m_DuringUpdate = true;
        }

        public virtual void EndUpdate()
        {
            m_DuringUpdate = false;
        }
    }
}
