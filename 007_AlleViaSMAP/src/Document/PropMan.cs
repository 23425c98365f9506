/*
 * Keeps one document's property values keyed by property ID, next to a dictionary of property
 * definitions that other managers may share. Values come in through the Add overloads, the
 * Std/Cad/Custom/Virtual setters and UpdateFromDataSet. They are read back by ID, or through the
 * enumerator, which pairs each value with a definition from the local dictionary, the
 * standard-property cache or the database cache. Synchronize saves unsaved definitions (IDs of
 * zero or below). When the definition dictionary raises ID_Prop_Changed, On_ID_PropChange moves
 * the matching value to its new ID. Unbind detaches from a shared dictionary and can switch to a
 * private copy.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using AlleVia.Common.Streams;
using SClass = AlleVia.Common.Streams.PROP_CLASS;
using SmapDBC = AlleVia.SMAP.Base.DB.DBProp;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
    /// <summary>Custom name of a property cannot be a name of existing virtual or standard property(reserved).</summary>
    public class ReservedCustomNameException : AlleVia.Common.MultiLangException
    {
        /// <summary>
        /// Carries the rejected name; CheckCustomName logs one when IsReportableProp turns a custom
        /// name down.
        /// </summary>
        public ReservedCustomNameException( string name ) : base ( name )
        {}
    }

    /// <summary>Attempt to save more than one property with the same name.</summary>
    public class DuplicityException : AlleVia.Common.MultiLangException
    {
        /// <summary>
        /// Synchronize throws this with a comma-separated list of the names whose definitions
        /// failed to save.
        /// </summary>
        public DuplicityException( string name ) : base( name )
        {}
    }

    public partial class PropMan : AlleVia.SMAP.Base.I_PropMan
        , IEnumerable
    {
        /// <summary>
        /// Walks the owner's value dictionary and turns each entry into a PropValTwin, filling in
        /// name, type, GUID and unit class from whichever definition source knows the ID.
        /// </summary>
        public class PropValTwinEnumerator :
            IEnumerator
        {
            protected PropMan owner;
            private IDictionaryEnumerator ve;

            public PropValTwinEnumerator(PropMan aowner)
            {
                owner = aowner;
                // The enumerator is taken once here, and Reset rewinds this same enumerator.
                ve = owner.vd.GetEnumerator();
            }

            /// <summary>
            /// Builds a new PropValTwin on every read, so reading Current twice gives two separate
            /// objects and repeats all the lookups.
            /// </summary>
            public virtual object Current
            {
                get
                {
                    PropValTwin pv = new PropValTwin();

                    ValueDef vd = (ValueDef)ve.Value;
                    pv.strVal = vd.StrVal;
                    pv.strValForm = vd.StrValFormatted;
                    pv.numVal[0] = vd.GetNumVal(0);
                    pv.numVal[1] = vd.GetNumVal(1);
                    pv.ValFormat = vd.ValFormat;
                    pv.Id_prop = vd.ID_Prop;
                    
                    I_Property pd = null;
                    // The first choice of source depends on the ID. Positive IDs above
                    // VirtualStartPos + 8 go to the database cache, other positive IDs to the
                    // standard cache, and zero or negative IDs to the owner's local definitions.
                    // For example, with VirtualStartPos 100, ID 108 is looked up in the standard
                    // cache and ID 109 in the database cache.
                    if( vd.ID_Prop > 0 )
                    {
                        if( vd.ID_Prop > Cache.StdProperties.VirtualStartPos + 9 - 1)
                            pd = DBCache.Properties[vd.ID_Prop];
                        else
                            pd = Cache.StdProperties[vd.ID_Prop];
                    }
                    else
                        pd = owner.pd[vd.ID_Prop];

                    // If the first source has nothing, the local, standard and database sources
                    // are each tried in turn, so a definition found in any of them is used.
                    if( pd == null)
                        pd = owner.pd[vd.ID_Prop];
                    if( pd == null )
                        pd = Cache.StdProperties[vd.ID_Prop];
                    if( pd == null )
                        pd = DBCache.Properties[vd.ID_Prop];
                    if( pd != null )
                    {
                        pv.Name = pd.Name;
                        pv.SmapTyp = pd.SmapType;
                        pv.GUIDprop = pd.GUIDProp;
                        pv.unitclass = pd.UnitClass;
                    }
                    else
                    {
                        // With no definition anywhere, the name becomes the bracketed ID, e.g.
                        // "[-3]", with type 0 and an undefined unit class.
                        pv.Name = "[" + pv.Id_prop.ToString() + "]";
                        pv.SmapTyp = 0;
                        pv.unitclass = Common.Streams.UNIT_CLASS.UC_UNDEFINED;
                    }
                    if( pv.SmapTyp == SClass.DATE
                        | pv.SmapTyp == SClass.SMAP_DOCUMENT_TIME )
                    {
                        // For date-typed properties in the date unit class, the string value is
                        // read as a Windows file time in UTC. It is shown as a long date in the
                        // current culture; "0", for example, gives 1 January 1601. If the value
                        // does not parse or is out of range, the exception is swallowed and the
                        // formatted string from the value definition stays.
                        if( pv.unitclass == Common.Streams.UNIT_CLASS.U_DATE )
                        {
                            try 
                            {
                                var FT = Convert.ToInt64(vd.StrVal);
                                DateTime dt = DateTime.FromFileTimeUtc(FT);
                                pv.strValForm = dt.ToLongDateString();
                            }
                            catch( Exception)
                            {
                            }
                        }
                    }
                    return pv;
                }
            }

            public bool MoveNext()
            {
                return ve.MoveNext();
            }

            public void Reset()
            {
                ve.Reset();
            }
        }

        /// <summary>
        /// Result of HasCustom(name, ref ID). Empty means no custom definition with that name
        /// exists locally or in the database cache. HasDef means a definition exists but this
        /// document holds no value for it. HasValue means both exist.
        /// </summary>
        public enum HAS_CUSTOM 
        {
            Empty     = -1,
            HasValue  = 0,
            HasDef    = 1
        };

        /// <summary>
        /// Listeners get the property ID after a value's string changes. SetStd, SetCad and
        /// SetCustom raise it on every write; NewStd and NewCad raise it only when updating an
        /// existing value. Add, SetVirtual, RemoveVal and UpdateFromDataSet do not raise it.
        /// </summary>
        internal delegate void PropValChangeEventHandler( int id_prop );
        internal event PropMan.PropValChangeEventHandler PropValChange;

        /// <summary>
        /// The CAD property lists returned by CadPropsByCad for each CAD type.
        /// </summary>
        internal static CAD_ID[] SolidEdgeProps = new CAD_ID[] 
             {CAD_ID.CID_PART_NUM1, CAD_ID.CID_NAME1, CAD_ID.CID_DES_REVIS,
              CAD_ID.CID_DOCNUM_CAD};
        internal static CAD_ID[] InventorProps = new CAD_ID[]
            {CAD_ID.CID_PART_NUM1, CAD_ID.CID_NAME1, CAD_ID.CID_DES_REVIS,
             CAD_ID.CID_DOCNUM_CAD, CAD_ID.CID_DESC_1, CAD_ID.CID_DESC_2,
             CAD_ID.CID_DESC_3, CAD_ID.CID_STATUS, CAD_ID.CID_PROJECT,
             CAD_ID.CID_VENDORPART_NUM, CAD_ID.CID_STOCK_NUM, CAD_ID.CID_MANUFACTURER,
             CAD_ID.CID_DESIGNER};
        /// <summary>
        /// These counts read the arrays declared above. Static initializers run in text order, so
        /// moving these lines above the arrays would read a null array when the type is
        /// initialized.
        /// </summary>
        internal static int SolidEdgeCount = SolidEdgeProps.Length;
        internal static int InventorCount = InventorProps.Length;
        public static int StdCount = StdProps().Length;

        /// <summary>
        /// pd may be shared with other PropMan instances through the ref constructors; vd holds
        /// this document's values keyed by property ID.
        /// </summary>
        internal PropsDict pd;
        internal ValsDict vd;

        /// <summary>
        /// True when this instance created pd itself. Unbind does nothing while it is true.
        /// </summary>
        private bool _localPD = true;

        /// <exclude/>
        public PropMan()
        {
            pd = new PropsDict();
            // Subscribes so that when pd renumbers a definition, the matching value in vd moves to
            // the new ID.
            pd.ID_Prop_Changed += new PropsDict.ID_Prop_ChangedEventHandler(this.On_ID_PropChange);
            vd = new ValsDict();
        }

        /// <exclude/>
        public PropMan(ref PropsDict pd)
        {
            this.pd = pd;
            // A shared dictionary notifies every subscribed manager, so each one re-keys its own
            // values; Unbind removes this subscription.
            pd.ID_Prop_Changed += new PropsDict.ID_Prop_ChangedEventHandler(this.On_ID_PropChange);
            vd = new ValsDict();

            _localPD = false;
        }

        /// <exclude/>
        public PropMan(ref PropsDict pd, ref ValsDict vd)
        {
            this.pd = pd;
            pd.ID_Prop_Changed += new PropsDict.ID_Prop_ChangedEventHandler(this.On_ID_PropChange);
            this.vd = vd;

            _localPD = false;
        }

        /// <exclude/>
        public void Add(I_Value val)
        {
            vd.Add(val);
        }

        /// <exclude/>
        public void Add(I_Property prop, I_Value val)
        {
            pd.Add(prop);
            vd.Add(val);
        }

        /// <exclude/>
        public void Add(int id_doc, int id_prop, double numval, String strval, Common.Streams.VAL_FORMAT valfor)
        {
            // Creates a value only when the ID is absent. Otherwise it updates the string, number
            // and format in place but leaves ID_Doc as it was, so id_doc has no effect on an
            // existing entry.
            ValueDef v = null;
            if (!(vd.Contains(id_prop)))
            {
                v = (ValueDef)vd.getNew();
                v.ID_Doc = id_doc;
                v.ID_Prop = id_prop;
                v.NumVal = numval;
                v.StrVal = strval;
                v.ValFormat = valfor;

                vd.Add(v);
            }
            else //its modification
            {
                v = (ValueDef)vd[id_prop];
                v.StrVal = strval;
                v.NumVal = numval;
                v.ValFormat = valfor;
            }
        }

        /// <exclude/>
        public void Add(int id_doc, int id_prop, double minVal, double maxVal, String strval)
        {
            // The range form stores the minimum in numeric slot 0 and the maximum in slot 1, and
            // always sets the suffixed format, on both the new and the update path.
            ValueDef v = null;
            if (!(vd.Contains(id_prop)))
            {
                v = (ValueDef)vd.getNew();
                v.ID_Doc = id_doc;
                v.ID_Prop = id_prop;
                v.SetNumVal(0, minVal);
                v.SetNumVal(1, maxVal);
                v.StrVal = strval;
                v.ValFormat = Common.Streams.VAL_FORMAT.VF_SUFFIXED;

                vd.Add(v);
            }
            else //its modification
            {
                v = (ValueDef)vd[id_prop];
                v.SetNumVal(0, minVal);
                v.SetNumVal(1, maxVal);
                v.StrVal = strval;
                v.ValFormat = Common.Streams.VAL_FORMAT.VF_SUFFIXED;
            }
        }

        /// <exclude/>
        public virtual ValueDef this[I_Property prop]
        {
            // Casts the entry to ValueDef; what an absent ID returns is up to the ValsDict
            // indexer.
            get { return (ValueDef)vd[prop.ID]; }
        }

        /// <exclude/>
        public virtual ValueDef this[int id_prop]
        {
            get { return (ValueDef)vd[id_prop]; }
        }

        /// <exclude/>
        public I_Value GetValue(int id_prop)
        {
            return this[id_prop];
        }

        /// <exclude/>
        public bool Has(PropDef prop)
        {
            return vd.Contains(prop.ID);
        }

        /// <exclude/>
        public bool Has(int ID_prop)
        {
            return vd.Contains(ID_prop);
        }

        /// <exclude/>
        public bool HasCustom( string Name )
        {
            // Local definitions are searched first, then the database cache, and a FindCustom
            // result of 0 means not found. A local definition therefore hides a database
            // definition with the same name. The method returns true only if this document holds a
            // value for the ID it found.
            int ID = 0;
            I_Property prop = null;
            ID = pd.FindCustom(Name);
            if (ID != 0)
                prop = pd[ID];
            if (prop == null)
            {
                ID = DBCache.Properties.FindCustom(Name);
                if (ID != 0)
                    prop = DBCache.Properties[ID];
            }
            if (prop == null)
                return false;

            if (Has(prop.ID))
                return true;
            return false;
        }

        /// <exclude/>
        public HAS_CUSTOM HasCustom( string Name, ref int ID )
        {
            I_Property prop = null;
            int found = 0;
            found = pd.FindCustom(Name);
            if (found != 0)
                prop = pd[found];
            if (prop == null)
            {
                found = DBCache.Properties.FindCustom(Name);
                if (found != 0)
                    prop = DBCache.Properties[found];
            }
            if (prop == null)
                return HAS_CUSTOM.Empty;

            // ID is set only when a definition is found; on Empty the caller's variable keeps its
            // old value.
            ID = prop.ID;
            if (Has(prop.ID))
                return HAS_CUSTOM.HasValue;
            return HAS_CUSTOM.HasDef;
        }

        /// <exclude/>
        public bool DeleteCustom(string Name)
        {
            // Removes only the value, never the definition, so a later HasCustom(name, ref id)
            // returns HasDef. Returns false when there is no definition or no value.
            int ID = 0;
            I_Property prop = null;
            ID = pd.FindCustom(Name);
            if (ID != 0)
                prop = pd[ID];
            if (prop == null)
            {
                ID = DBCache.Properties.FindCustom(Name);
                if (ID != 0)
                    prop = DBCache.Properties[ID];
            }
            if (prop == null)
                return false;

            if (Has(prop.ID))
            {
                RemoveVal(prop.ID);
                return true;
            }
            return false;
        }

        /// <exclude/>
        public void DeleteAllManagedProps()
        {
            // Deletes the value of each managed property name; names with no definition or value
            // are skipped by DeleteCustom returning false.
            for (int i = 0; i <= SmapManagProperties.SMAPManagedPropNames.Length - 1; i++)
            {
                DeleteCustom(SmapManagProperties.SMAPManagedPropNames[i]);
            }
        }

        /// <exclude/>
        public int CustomCount
        {
            get
            {
                int cust = 0;
                // Counts by walking the full enumerator, so every value gets a twin and its
                // definition lookups.
                foreach (PropValTwin pvt in this)
                    if (pvt.SmapTyp == SClass.CUSTOM)
                        cust++;
                return cust;
            }
        }

        /// <exclude/>
        public static CAD_ID[] CadPropsByCad(CAD_TYPE ct)
        {
            switch (ct)
            {
                case CAD_TYPE.UCCT_SOLIDEDGE:
                    return SolidEdgeProps;
                case CAD_TYPE.CAD_INVENTOR:
                    return InventorProps;
                default:
                    // Unknown CAD types get a new empty array rather than null.
                    return new CAD_ID[0];
            }
        }

        /// <exclude/>
        public static int CadCountByCad(CAD_TYPE ct)
        {
            switch (ct)
            {
                case CAD_TYPE.UCCT_SOLIDEDGE:
                    return SolidEdgeCount;
                case CAD_TYPE.CAD_INVENTOR:
                    return InventorCount;
                default:
                    return 0;
            }
        }

        /// <exclude/>
        public static CAD_ID[] CadProps
        {
            get
            {
                // Reads the CAD manager's current type on each access, so the result follows
                // whatever CAD type is set at that moment.
                return CadPropsByCad(AlleVia.SMAP.Base.Cad.CadServer.CADMan.nCadType);
            }
        }

        /// <exclude/>
        public static int CadCount
        {
            get
            {
                return CadPropsByCad(AlleVia.SMAP.Base.Cad.CadServer.CADMan.nCadType).Length;
            }
        }
        
        /// <exclude/>
        public static I_Property FileIDToProp(FILE_ID fid)
        {
            // The FILE_ID number is an offset from FileStartPos; for example, FileStartPos 1 and
            // an ID numbered 3 give property ID 4.
            return Cache.StdProperties[Cache.StdProperties.FileStartPos + (int)fid];
        }

        /// <exclude/>
        public static I_Property CadIDToProp(CAD_ID cid)
        {
            int pid = Cache.StdProperties.CadID(cid);
            // CadID gives a negative value when no standard property is mapped to the CAD ID, and
            // that case returns null.
            if (pid >= 0)
                return Cache.StdProperties[pid];
            else
                return null;
        }

        /// <exclude/>
        public I_Property GetPropDef(int id_prop)
        {
            // Positive IDs up to VirtualStartPos + 8 come from the standard cache, the same
            // boundary the enumerator uses. Negative IDs come from the local definitions when
            // present there. Everything else, including ID 0 and a negative ID unknown locally, is
            // looked up in the database cache.
            if( id_prop > 0 & id_prop <= Cache.StdProperties.VirtualStartPos + 9 - 1)
                return Cache.StdProperties[id_prop];
            else if( id_prop < 0 & pd[id_prop] != null)
                return pd[id_prop];
            else
                return DBCache.Properties[id_prop];
        }

        /// <exclude/>
        public static CAD_TYPE GetPropCadType(CAD_ID cid)
        {
            // Only the four Solid Edge IDs map to a CAD type and CID_NONE maps to empty; every
            // other ID, including the Inventor-only ones, throws ArgumentException.
            switch (cid)
            {
                case CAD_ID.CID_NONE:
                    return CAD_TYPE.UCCT_EMPTY;
                case CAD_ID.CID_DOCNUM_CAD:
                case CAD_ID.CID_NAME1:
                case CAD_ID.CID_DES_REVIS:
                case CAD_ID.CID_PART_NUM1:
                    return CAD_TYPE.UCCT_SOLIDEDGE;
                default:
                    throw new System.ArgumentException( "unknown cad prop id=" + cid.ToString() );
            }
        }

        /// <exclude/>
        public void NewStd(FILE_ID fid, String val)
        {
            // Only the update path raises PropValChange; a newly added value gets ID_Doc 0.
            if( this.Has((int)fid) )
            { 
                this[(int)fid].StrVal = val;
                if( PropValChange != null )
                    PropValChange((int)fid);    
            }
            else
            {
                I_Value v = new ValueDef(val, (int)fid);
                v.ID_Doc = 0;
                this.Add(v);
            }
        }

        /// <exclude/>
        public void NewCad(CAD_ID cid, String val)
        {
            int pid = Cache.StdProperties.CadID(cid);
            if( this.Has(pid) )
            { 
                this[pid].StrVal = val;
                if( PropValChange != null )
                    PropValChange(pid);
            }
            else
            {
                I_Value v = new ValueDef( val, pid );
                v.ID_Doc = 0;
                this.Add(v);
            }
        }

        /// <exclude/>
        public void NewCustom(String name, String val)
        {
            // Three cases. With HasValue the call goes to SetCustom, which raises PropValChange
            // itself, so listeners are told twice. With Empty a new custom definition is added to
            // the local dictionary under whatever ID getNew gives it. With HasDef the existing
            // definition is reused, and the new value gets ID_Doc 0.
            HAS_CUSTOM hc = HAS_CUSTOM.HasValue;
            int id_prop = 0;
            hc = this.HasCustom(name, ref id_prop);
            if (hc == HAS_CUSTOM.HasValue) 
            {
                SetCustom(name, val);
                if( PropValChange != null )
                    PropValChange(id_prop);
            }
            else 
            {
                I_Property pd;
                if (hc == HAS_CUSTOM.Empty)
                {
                    pd = this.pd.getNew();
                    pd.Name = name;
                    pd.SmapType = SClass.CUSTOM;
                    this.pd.Add(pd);
                }
                else
                    pd = this.GetPropDef(id_prop);

                I_Value v = new ValueDef(val, pd.ID);
                v.ID_Doc = 0;
                this.Add(v);
            }
        }

        /// <exclude/>
        public String GetStd(FILE_ID fid)
        {
            return vd[FileIDToProp(fid).ID].StrVal;
        }

        /// <exclude/>
        public void SetStd(FILE_ID fid, String value)
        {
            // Unlike NewStd, this raises PropValChange whether the value was added or updated.
            int pid = FileIDToProp(fid).ID;
            if (vd.Contains(pid))
                vd[pid].StrVal = value;
            else
                vd.Add(new ValueDef(value, pid));
            if (PropValChange != null)
                PropValChange(pid);
        }

        /// <exclude/>
        public bool ContainsStd(FILE_ID fid)
        {
            I_Property p = FileIDToProp(fid);
            return vd.Contains(p.ID);
        }

        /// <exclude/>
        public String GetCad(CAD_ID cid)
        {
            // Returns "" for a CAD ID with no mapped property or no value. Leading and trailing
            // '@' characters are stripped, so "@@A-12@" becomes "A-12", and a null string stays
            // null.
            if (CadIDToProp(cid) == null)
                return "";
            int pid = CadIDToProp(cid).ID;
            if (vd.Contains(pid))
                return vd[pid].StrVal?.Trim( new char[]{'@'});
            return "";
        }

        /// <exclude/>
        public void SetCad(CAD_ID cid, String value)
        {
            int pid = CadIDToProp(cid).ID;
            if (vd.Contains(pid))
                vd[pid].StrVal = value;
            else
                vd.Add(new ValueDef(value, pid));
            if (PropValChange != null)
                PropValChange(CadIDToProp(cid).ID);
        }

        /// <exclude/>
        public bool ContainsCad(CAD_ID cid)
        {
            I_Property p = CadIDToProp(cid);
            return vd.Contains(p.ID);
        }

        /// <exclude/>
        public String GetFile( PROP_CLASS pc, int id )
        {
            // The int is reinterpreted as FILE_ID or CAD_ID depending on the class; every other
            // class, CUSTOM included, throws NotSupportedException.
            switch (pc)
            {
                case SClass.STANDARD:
                    return GetStd( (FILE_ID)id);
                case SClass.CAD:
                    return GetCad( (CAD_ID)id);
                default:
                    throw new System.NotSupportedException();
            } 
        }

        /// <exclude/>
        public void SetFile( PROP_CLASS pc, int id, String value )
        {
            switch (pc)
            {
                case SClass.STANDARD:
                    SetStd( (FILE_ID)id, value);
                    break;
                case SClass.CAD:
                    SetCad( (CAD_ID)id, value);
                    break;
                default:
                    throw new System.NotSupportedException();
            } 
        }

        /// <exclude/>
        public String GetCustom(String name)
        {
            int pid = 0;
            // Throws ArgumentException when the name has no definition or the document holds no
            // value for it.
            if (HasCustom(name, ref pid) == HAS_CUSTOM.HasValue)
                return vd[pid].StrVal;
            else
                throw new System.ArgumentException("No such custom property [" + name +"] ");
        }

        /// <exclude/>
        public void SetCustom(String name, String value)
        {
            int pid = 0;
            // When no value exists, NewCustom creates one; the lookup that follows then finds
            // HasValue, writes the same value again and raises PropValChange. NewCustom calls back
            // into SetCustom only in the HasValue case and this method calls NewCustom only in the
            // other cases, so the two cannot loop.
            if (!this.HasCustom(name))
                NewCustom(name, value);

            if (this.HasCustom(name, ref pid) == HAS_CUSTOM.HasValue)
            {
                vd[pid].StrVal = value;
                if (PropValChange != null)
                    PropValChange(pid);
            }
        }

        /// <exclude/>
        public String GetVirtual(int vid)
        {
            // Virtual property IDs are VirtualStartPos + vid; for example, vid 2 with
            // VirtualStartPos 100 gives ID 102.
            return vd[Cache.StdProperties.VirtualStartPos + vid].StrVal;
        }

        /// <exclude/>
        public void SetVirtual(int vid, String value)
        {
            // Adds or overwrites without raising PropValChange.
            int id_p = Cache.StdProperties.VirtualStartPos + vid;
            if (!Has(id_p))
                Add(new ValueDef(value, id_p));
            else
                vd[id_p].StrVal = value;
        }

        /// <exclude/>
        public void RemoveVal(int id_prop)
        {
            // Only the value goes; the definition in pd stays.
            vd.Remove(id_prop);
        }

        /// <exclude/>
        public void Clear()
        {
            vd.Clear();
        }

        /// <exclude/>
        public void ClearCustom()
        {
            // IDs are collected first and removed after the walk, so vd is not changed while it is
            // being enumerated. Only custom values whose names pass IsReportableProp are removed;
            // other custom values stay.
            Microsoft.VisualBasic.Collection todel = new Microsoft.VisualBasic.Collection();
            foreach (PropValTwin pvt in this)
                if (pvt.SmapTyp == SClass.CUSTOM
                    & AlleVia.SMAP.Document.Document.IsReportableProp(pvt.Name))
                    todel.Add(pvt.Id_prop);
            foreach (int r in todel)
                RemoveVal(r);
        }

        /// <exclude/>
        public void Unbind( bool forever )
        {
            // Has an effect only on a shared dictionary. With forever it just stops listening: the
            // shared pd is still referenced and _localPD stays false. Otherwise it switches to a
            // copy built by PropsDict(pd) and listens to that copy, so later renumbering in the
            // shared dictionary no longer reaches this instance.
            if( ! _localPD )
            {
                pd.ID_Prop_Changed -= new PropsDict.ID_Prop_ChangedEventHandler(this.On_ID_PropChange);
                if( ! forever )
                {
                    pd = new PropsDict(pd);
                    _localPD = true;
                    pd.ID_Prop_Changed += new PropsDict.ID_Prop_ChangedEventHandler(this.On_ID_PropChange);
                }
            }
        }

        /// <exclude/>
        public static string StdName(Common.Streams.FILE_ID fid)
        {
            try
            {
                // If the localized lookup throws, the enum member name is returned instead.
                return LocalLRS.GetStr(fid.ToString());
            }
            catch (Exception)
            {
                return fid.ToString();
            }
        }

        /// <exclude/>
        public static string StdName(Common.Streams.FILE_ID fid, Common.Language lang)
        {
            try
            {
                return LocalLRS.GetMulStr(fid.ToString(), lang);
            }
            catch (Exception)
            {
                return fid.ToString();
            }
        }

        /// <exclude/>
        public static string CadName(Common.Streams.CAD_ID cid)
        {
            try
            {
                return LocalLRS.GetStr(cid.ToString());
            }
            catch (Exception)
            {
                return cid.ToString();
            }
        }

        /// <exclude/>
        public static string CadName(Common.Streams.CAD_ID cid, Common.Language lang)
        {
            try
            {
                return LocalLRS.GetMulStr(cid.ToString(), lang);
            }
            catch (Exception)
            {
                return cid.ToString();
            }
        }

        /// <exclude/>
        public static bool CheckCustomName(string strName, LogMan lm)
        {
            bool ReportableProp = false;
            ReportableProp = false;

            // Returns the IsReportableProp verdict. A rejected name is logged as
            // ReservedCustomNameException through lm, or through a new ExceptionLogMan when lm is
            // null.
            if (lm == null)
                lm = new ExceptionLogMan();
            if (AlleVia.SMAP.Document.Document.IsReportableProp(strName) == false)
            {
                lm.Log( new ReservedCustomNameException(strName), LogMan.LOG_MODE.ALL);
            }
            else
                ReportableProp = true;
            return ReportableProp;
        }

        ///<summary>Returns all values belonging to the document (without empty custom).</summary>
        public virtual IEnumerator GetEnumerator()
        {
            // Each call makes a new enumerator over vd.
            return new PropValTwinEnumerator(this);
        }

        /// <exclude/>
        public void Synchronize()
        {
            // Saves every local definition whose ID is zero or below, except custom ones with
            // names IsReportableProp rejects. The work runs inside a
            // BeginEventRemember/EndEventRemember pair. Successful saves are recorded as old-ID to
            // new-ID pairs. Failed names are joined, e.g. "Mass, Color", and reported as one
            // DuplicityException after the loop.
            int ID_back = 0;
            PropDef pd = null;
            StringDictionary aliases = new StringDictionary();
            bool support = false;
            bool bdup = false;
            String strname = "";

            //do not modify the database unless the property definition changes
            if (this.pd.bSynchronized)
                return;

            try
            {
                SmapDBC.BeginEventRemember();
                // The old entries are deleted only after this loop, because this.pd is being
                // enumerated here.
                foreach (DictionaryEntry e in this.pd)
                {
                    support = true;
                    pd = (PropDef)e.Value;
                    if (pd.ID <= 0)
                    {
                        ID_back = pd.ID;
                        if (pd.SmapType == SClass.CUSTOM & !AlleVia.SMAP.Document.Document.IsReportableProp(pd.Name))
                            support = false;

                        if (support)
                        {
                          try
                          {
                              pd.Synchronize();
                              // The old-ID to new-ID pair is recorded only when saving succeeded,
                              // so only then is the old local entry deleted below.
                              aliases.Add(ID_back.ToString(), pd.ID.ToString());
                          }
                          catch (Exception)
                          {
                              if (strname.Length > 0)
                                  strname += ", ";
                              strname += pd.Name;
                              bdup = true;
                          }
                        }
                    }
                }
                // Removes each saved definition's old local entry by its old ID.
                foreach (DictionaryEntry al in aliases)
                    this.pd.Delete(Convert.ToInt32(al.Key));
                if (bdup)
                    throw new DuplicityException("Duplicity in property(ies) " + strname);
            }
            catch (DuplicityException de)
            {
                throw de;
            }
            catch (Exception bug)
            {
                // Any exception other than DuplicityException is only logged, and Synchronize
                // returns normally.
                Log.LogDebug("propman.synchronize : ", bug.ToString());
            }
            finally
            {
                // Runs on success and on failure, but not after the early bSynchronized return,
                // which happens before BeginEventRemember.
                SmapDBC.EndEventRemember(true);
            }
        }

        private void On_ID_PropChange(int old, int newID)
        {
            ValueDef val = null;

            // vd.Add takes no separate key, so the value is removed, given its new ID_Prop, and
            // added again; without this it would stay under the old, often negative, ID.
            if (vd.Contains(old))
            {
                val = (ValueDef)vd[old];
                vd.Remove(old);
                val.ID_Prop = newID;
                vd.Add(val);
            }
        }

        protected String m_format;
        /// <summary>
        /// Only stored here; the explicit I_PropMan.Format reads and writes the same field.
        /// </summary>
        public string PresentFormat
        {
            get { return m_format; }
            set { m_format = value; }
        }

        string I_PropMan.Format
        {
            get { return PresentFormat; }
            set { PresentFormat = value; }
        }

        /// <exclude/>
        public void ReadFile( string strPath )
        {
            // Resolves the path through FileServer and lets the CAD manager read all properties
            // into this instance.
            AlleVia.SMAP.Base.Cad.CadServer.CADMan.ReadAllProps(this, FileServer.GetDataPath(strPath),true,true);
        }

        /// <exclude/>
        public void WriteFile( string strPath, bool bOverWrite = false )
        {
            // Resolves the path the same way and passes bOverWrite to the CAD manager unchanged.
            AlleVia.SMAP.Base.Cad.CadServer.CADMan.WriteAllProps(FileServer.GetDataPath(strPath), this, bOverWrite);
        }

        /// <exclude/>
        public virtual bool IsClassSupported( PROP_CLASS pc )
        {
            // Virtual, so a subclass can report other classes; here only standard, CAD and custom
            // return true.
            switch (pc)
            {
                case SClass.STANDARD:
                case SClass.CAD:
                case SClass.CUSTOM:
                    return true;
            }
            return false;
        }

        /// <exclude/>
        public DataSet ToDataset()
        {
            // Produces one "DocProp" table whose column order (ID, type, name, value) is the order
            // UpdateFromDataSet reads by index. Only the raw string value is exported, not the
            // formatted string or the numbers. AcceptChanges leaves every row marked unchanged.
            DataSet ds = new DataSet();
            DataTable dt = new DataTable("DocProp");
            ds.Tables.Add(dt);
            dt.Columns.Add("ID", typeof(Int32));
            dt.Columns.Add("SmapType", typeof(SClass));
            dt.Columns.Add("Property", typeof(String));
            dt.Columns.Add("Value", typeof(String));
            foreach (PropValTwin pr in this) 
            {
                DataRow dr = dt.NewRow();
                dr[0] = pr.Id_prop;
                dr[1] = pr.SmapTyp;
                dr[2] = pr.Name;
                dr[3] = pr.strVal;
                dt.Rows.Add(dr);
            }

            ds.AcceptChanges();

            return ds;
        }

        /// <exclude/>
        public void UpdateFromDataSet(DataSet ds)
        {
            // The dataset must contain a "DocProp" table whose second column holds SClass values,
            // as ToDataset produces. An ID that GetPropDef cannot resolve gets a local definition
            // with that exact ID, and its value is then set or added. Rows are only added or
            // updated, so values missing from the dataset stay in vd.
            foreach (DataRow dr in ds.Tables["DocProp"].Rows) 
            {
                int id_prop = Convert.ToInt32(dr[0]);

                if (GetPropDef(id_prop) == null)
                {
                    PropDef prdef = new PropDef();

                    prdef.ID = id_prop;
                    prdef.SmapType = (SClass)dr[1];
                    prdef.Name = Convert.ToString(dr[2]);
                    pd.Add( prdef );
                }
                if (vd.Contains(id_prop))
                    vd[id_prop].StrVal = Convert.ToString(dr[3]);
                else
                    vd.Add(new ValueDef(Convert.ToString(dr[3]), id_prop));
            }

        }
    }

}
