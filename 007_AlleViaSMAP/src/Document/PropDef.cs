/*
 * Holds property definitions, per-category SMAP property definitions and per-document values, and
 * keeps definitions in step with the database through DBCache and DBProp. Synchronize first looks
 * the object up in a cache. When a match is found it copies the cached record into itself;
 * otherwise it asks DBProp to write the object, and a SYNCHRONIZE_DONE reply marks it as stored.
 * Names in several languages sit in a dictionary keyed "NAME@" plus the language's integer value,
 * and switching Lang swaps Name. ID_Changed reports ID changes, and
 * SMAPPropDef.OnBasePropIDChanged has the matching signature so it can subscribe.
 */
using System;
using System.Collections.Specialized;
using System.Collections;
using System.Data.SqlClient;


using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.GUIDS;

namespace AlleVia.SMAP.Document
{
    /// <summary>
    /// Base property definition, identified for caching by its name and SmapType rather than by its
    /// ID (see getKey).
    /// </summary>
    public class PropDef : I_Property, I_MultiLang
    {
        #region member
        protected string		m_GUID;
        /// <summary>
        /// -1 marks an ID that has not been assigned yet; the ID setter and LoadMe replace it.
        /// </summary>
        protected int			m_IDprop = -1;
        protected string		m_Name	= null;
        /// <summary>
        /// The cast of -1 marks that no property class has been set yet.
        /// </summary>
        protected PROP_CLASS	m_SmapType	= (PROP_CLASS)(-1);
        protected UNIT_CLASS	m_UnitClass;

        /// <summary>
        /// Set by the ID setter and by LoadMe, even when the value copied in is -1.
        /// </summary>
        protected bool			m_bLoaded	= false;
        /// <summary>
        /// Set only by Synchronize, once the object matches a cached record or DBProp reports
        /// SYNCHRONIZE_DONE; later calls then skip reloading from the cache.
        /// </summary>
        protected bool			m_bDBLoaded	=false;

		protected bool			m_Visible;			//para poder marcar como invisibles las propiedades que no quiera mostrar

		/// <summary>
		/// Created lazily through LangStr; each key is "NAME@" plus the language's integer value,
		/// and each value is the name in that language.
		/// </summary>
		internal StringDictionary m_LangStr;	//LANGUAGE
		/// <summary>
		/// Language that Name currently holds, and so the one AddLangName writes through to Name.
		/// </summary>
		internal Language m_lang = LocalLRS.Lang;	//LANGUAGE

        public delegate void ID_ChangedEventHandler (int old_id, int newID);

        /// <summary>
        /// Raised by PropDef.Synchronize with the ID before and after synchronizing, but only if
        /// the two differ.
        /// </summary>
        public event ID_ChangedEventHandler ID_Changed;

        #endregion
    

        #region Constructors
        public PropDef()
        {
            m_IDprop	= -1;
            m_Name		= null;
            m_SmapType	= (PROP_CLASS)(-1);
            m_bLoaded	= false;
            m_bDBLoaded = false;

            // The GUID starts as Guid.Empty in "N" format, with no hyphens, until a real one is
            // assigned.
            Guid nuevo = Guid.Empty;
            this.GUIDProp = nuevo.ToString("N");
        }
        /// <summary>
        /// Copies the shared fields through LoadMe, so the copy counts as loaded but m_bDBLoaded
        /// stays false.
        /// </summary>
        public PropDef(I_Property ip)
        {
            LoadMe(ip);
        }
        #endregion

        #region i_Property impl
        /// <summary>
        /// Factory used through the I_Property interface; it always returns a plain PropDef,
        /// including when called on a SMAPPropDef.
        /// </summary>
        public I_Property getNew()
        { return (I_Property) new PropDef(); }

        public string GUIDProp
        {
            get {return m_GUID;}
            set {m_GUID = value;}
        }

        public int ID
        {
            get 
            {
                return m_IDprop;
            }
            set 
            {
                m_IDprop = value;
                // Any assignment, even -1, marks the object as loaded.
                m_bLoaded = true; 
            }
        }
        public string Name
        {
            get {return m_Name ;}
            set {m_Name = value;}
        }
        public PROP_CLASS SmapType
        {
            get {return m_SmapType ;}
            set {m_SmapType = value;}
        }

        public bool DBLoaded ()
        {return m_bDBLoaded;}
        public bool Loaded()
        {return m_bLoaded ;}



        #endregion

        public UNIT_CLASS UnitClass
        {
            get { return m_UnitClass; }
            set { m_UnitClass = value; }
        }


        #region Get Props
        public string AliasName
        {
            get
            {
				// An alias registered in the quick-search settings under this GUID takes priority;
				// without one, AliasName falls back to Name.
				QSearchProp qsearch = Base.Settings.QuickSearchInfo.Aliases[GUIDProp];
				if (qsearch == null)return	Name;
				else return qsearch.AliasName;
			}
        }
        #endregion
    
        #region override
        public override string ToString()
        {
            return  (this.Name + " ( " + m_IDprop.ToString() +
                    ", SmapType= " + m_SmapType.ToString() + 
                    ") \r\n");
        }
        #endregion

        #region Operations
        /// <summary>
        /// Either pulls the cached record into this object or pushes this object to the database,
        /// then reports any change to ID.
        /// </summary>
        virtual public void Synchronize()
        {
            int old_id; 
            old_id = ID;
            int db_ix;
        
            // The cache's Find returns an index, and 0 is read as "not cached".
            db_ix = DBCache.Properties.Find(this);

            if (db_ix!=0)
            {
                // The cached record is copied only the first time, so local edits made after one
                // successful synchronization are not overwritten.
                if (!m_bDBLoaded)
                {
                    LoadMe(DBCache.Properties[db_ix]);
                    m_bDBLoaded = true;
                }
			}
            else
            {
                I_Property p;

				// Properties of class PROP_NAME get their GUID from DataGuide by name before being
				// written; the GUID is passed by ref so that it can be replaced.
				if (SmapType == (PROP_CLASS)PROP_CLASS.PROP_NAME)
				{
					string newGUID = GUIDProp;
					DataGuide.dg.AssignPropGUID(Name,PROP_CLASS.PROP_NAME,ref newGUID);
					GUIDProp = newGUID;
				}

                p = this;

                SYNCHRONIZE_CMD elsis;

                // DBProp receives this object by reference, and only the returned command is
                // checked; any result other than SYNCHRONIZE_DONE leaves m_bDBLoaded false, so a
                // later call tries again.
                elsis = DBProp.Synchronize (ref p);
                if (elsis == SYNCHRONIZE_CMD.SYNCHRONIZE_DONE)
                    m_bDBLoaded = true;
            }
            // ID can change through LoadMe or during the database write, so subscribers such as
            // SMAPPropDef.OnBasePropIDChanged learn the new ID.
            if (ID != old_id)
            {
                ID_Changed?.Invoke(old_id, ID);
            }

        }

        /// <summary>
        /// Copies name, ID, GUID, class and unit class, but not the language dictionary or
        /// m_bDBLoaded.
        /// </summary>
        public virtual void LoadMe (I_Property p)
        {
            this.m_Name	= p.Name;
            this.m_IDprop	= p.ID;
            this.m_GUID	= p.GUIDProp;
            this.m_SmapType	= p.SmapType;
            this.m_UnitClass	= p.UnitClass;
            m_bLoaded = true;
        }


        /// <summary>
        /// Key built from name and class; for example, Name "Width" with a SmapType of integer
        /// value 3 gives "NWidth S3". Because it ignores ID, an unsynchronized definition still has
        /// a stable key.
        /// </summary>
        public virtual string getKey ()
        {
            return ( 
                      "N" +
                      Name + 
                      " S" +
                      Convert.ToInt32(SmapType).ToString()
                    );
        }

        /// <summary>
        /// Builds the same key from explicit arguments, so a key can be computed without an
        /// instance.
        /// </summary>
        public string getKey(string aName, PROP_CLASS aSmapType)
        {
            return ( 
                "N" +
                aName + 
                " S" +
                Convert.ToInt32(aSmapType).ToString()
                );
        }

		#endregion
     
		#region LANGUAGE
		/// <summary>
		/// Creates the dictionary on first access, so callers never see null.
		/// </summary>
		internal StringDictionary LangStr
		{
			get
			{
				if(m_LangStr == null)
				{
					m_LangStr = new StringDictionary();
				}

				return m_LangStr;
			}
		}

		public bool HasLang(Language id_lang)
		{
			return LangStr.ContainsKey("NAME@"+Convert.ToInt32(id_lang ));
		}

		/// <summary>
		/// A stored name for the requested language is loaded only if that language differs from
		/// the current one. If the language is missing, the default language's name is used when
		/// present. If neither is stored, Name and m_lang stay unchanged.
		/// </summary>
		public Language Lang
		{
			get{return m_lang;}
			set
			{
				if(HasLang(value))
				{
					if(value!=m_lang)
					{
						Name = LangStr["NAME@" + Convert.ToInt32(value)];	//LOAD LANGUAGE
						m_lang = value;
					}
				}
				else if (HasLang(Settings.DefaultLanguage)) //si no está el idioma al menos localizar en el idioma por defecto
				{
					Name = LangStr["NAME@" + Convert.ToInt32(Settings.DefaultLanguage)];	//LOAD LANGUAGE
					m_lang = Settings.DefaultLanguage;
				}
			}
		}

		/// <summary>
		/// Inserts or overwrites the name for id_lang; when id_lang is the current language, Name
		/// is updated at once so it stays consistent with the dictionary.
		/// </summary>
		public void AddLangName(string cName, Language id_lang)
		{
			if (!HasLang(id_lang))
				LangStr.Add("NAME@" + Convert.ToInt32(id_lang), cName );
			else
			{
				LangStr[("NAME@" + Convert.ToInt32(id_lang))] = cName;
			}

			if(id_lang == m_lang)
			{			
				Name = cName;
			}
		}

		public void LoadML()	//Rellena los nombres de la propiedad en los idiomas disponibles
		{
			// Fills the per-language names through DBProp.AddPropLangNames, which is handed this
			// object.
			DBProp.AddPropLangNames(this);
		}

		#endregion

        #region member class
        /// <summary>
        /// Sorts DBCache.Properties indexes: x and y are converted to int and looked up in the
        /// cache. The result orders by SmapType first, then by AliasName.
        /// </summary>
        public class PropIDTypeAliasComparer : IComparer
        {
            #region IComparer Members
            public int Compare(object x, object y)
            {
                PropDef pY = DBCache.Properties[Convert.ToInt32(y)] as PropDef;
                PropDef pX = DBCache.Properties[Convert.ToInt32(x)] as PropDef;

                // An index that does not resolve to a PropDef compares as equal rather than
                // throwing.
                if (pX == null || pY == null) return 0;

                int cmp = pX.SmapType.CompareTo(pY.SmapType);

                if (cmp == 0)
                    return pX.AliasName.CompareTo(pY.AliasName);

                else
                    return cmp;
			}
            #endregion
        }
        #endregion
    }

    /// <summary>
    /// Property definition placed inside a category, adding unit, variable, display order, flags
    /// and label; its cache key uses category and ID instead of name and class.
    /// </summary>
    public class SMAPPropDef : PropDef, I_SMAPProperty, I_OrderEnabledProperty
    {
        #region Miembros
        /// <summary>
        /// Starts at -2 from the constructor until a category is assigned or loaded.
        /// </summary>
        protected int				m_iD_cat;
        protected UNIT m_Unit;
        protected String			m_Variable;
		protected string			m_CustomUnit;
		protected short				m_Order;
		protected PROP_FLAG			m_Flags;
		protected String			m_Label;
        #endregion
        
        #region Constructors
        /// <summary>
        /// Defaults are: no unit, no unit class, Variable "#" and category -2.
        /// </summary>
        public SMAPPropDef()
        {
			m_Unit = UNIT.NONE;

			m_UnitClass = UNIT_CLASS.uccNone;
			Variable	= "#";
            					
			id_cat		= -2;
		}


        #endregion

        #region Implementación de I_SMAPProperty
        /// <summary>
        /// Returns a SMAPPropDef for I_SMAPProperty callers; the inherited getNew still creates a
        /// plain PropDef.
        /// </summary>
        public AlleVia.SMAP.Base.I_SMAPProperty getNew()
        { return new SMAPPropDef() ; }

        #region Get Props
        public UNIT Unit
        {
            get { return m_Unit; }
            set { m_Unit = value; }
        }
		public string CustomUnit
		{
			get { return m_CustomUnit; }
			set { m_CustomUnit = value; }
		}

		public String Variable
        {
            get { return m_Variable; }
            set { m_Variable = value; }
        }
        #endregion
    
        #region Set Props
        public int id_cat
        {
            get { return m_iD_cat; }
            set { m_iD_cat = value; }
        }
        #endregion
        
        public string Label
        {
            get {return m_Label; }
            set {m_Label = value; }
        }

        /// <summary>
        /// Obtiene la unidad como texto
        /// </summary>
        /// <returns></returns>
        public string GetStrUnit()
        {
            //maneja la unidad customizada
            if(this.UnitClass == AlleVia.Common.Streams.UNIT_CLASS.UC_USER )
				return CustomUnit;
            else
				return UnitMan.UnitToString(this.UnitClass , this.Unit, Language.Default);
        }

        /// <summary>
        /// Devuelve el nombre + su unidad de medida (si es que tiene)
        /// </summary>
        public string NameWithUnit
        {
			// Appends the unit in brackets only when there is unit text. For example, Name
			// "Length" with unit text "mm" gives "Length [mm]". A UC_USER unit class uses
			// CustomUnit; any other class goes through UnitMan in the default language.
			get
            {
                string strUnits = GetStrUnit();
                if (string.IsNullOrEmpty(strUnits))
                    return this.Name;
                else
                    return string.Format("{0} [{1}]", this.Name, strUnits);
            }
        }

        #endregion


        #region override



        public override string ToString()
        {
            return  (this.Name + " (" + m_IDprop.ToString() +
                    ", SmapType= " + m_SmapType.ToString() + 
                    ", iD_cat= " + m_iD_cat.ToString() +
                    ", UnitClass= " + m_UnitClass.ToString() + 
                    ", Unit= " + m_Unit.ToString() + 
                    ", Variable= '" + m_Variable + "'" +
                    ") \r\n");
        }
        #endregion

        #region Operations
        /// <summary>
        /// Looks up the cache by category, GUID and name instead of by name and class. Unlike the
        /// base version, this override does not raise ID_Changed.
        /// </summary>
        override public void Synchronize()
        {
			AlleVia.SMAP.Base.I_SMAPProperty id = DBCache.CatProp.findByID_Cat_PGuidName(this.id_cat, this.GUIDProp, this.Name);

            if (id != null)
            {
                if (!m_bDBLoaded)
                {
                    // The argument is an I_SMAPProperty, so this calls the protected overload that
                    // also copies category, unit and variable.
                    LoadMe (id);
                    m_bDBLoaded = true;
                }
            }
            else
            {
                I_SMAPProperty p;
                SYNCHRONIZE_CMD elsis;
                p = this;

                // Writes through the SMAP-specific DBProp call; only SYNCHRONIZE_DONE marks the
                // object as stored.
                elsis = DBProp.SynchronizeSmapProp (ref p);
                if (elsis == SYNCHRONIZE_CMD.SYNCHRONIZE_DONE)
                    m_bDBLoaded = true;
            }
        }

        /// <summary>
        /// Copies the base fields and then the category-level ones; Order, Flags, Label and
        /// CustomUnit are not copied.
        /// </summary>
        protected void LoadMe(I_SMAPProperty p)
        {
            base.LoadMe(p);

            m_iD_cat = p.id_cat;
            m_Unit = p.Unit;
            m_UnitClass = ((I_Property)p).UnitClass ;
            m_Variable = p.Variable;


        }

        /// <summary>
        /// Matches ID_ChangedEventHandler; the old ID is ignored, and setting ID also marks the
        /// object as loaded.
        /// </summary>
        public void OnBasePropIDChanged(int old, int newid)
        {
            //este método gestiona la reasignación de _Idprop cuando se cambia el id del basePropID
            this.ID = newid;
        }
        #endregion

        #region Key operations
        /// <summary>
        /// Key built from category and ID; for example, category 5 with ID 12 gives "C5 P12", so it
        /// never matches the base "N… S…" format.
        /// </summary>
        public override string getKey()
        {
            //le damos valor a la clave
            return	(
                        "C" + 
                        id_cat.ToString() + 
                        " P" +
                        this.ID.ToString()
                    );
        }

        /// <summary>
        /// Takes the property first and the category second, but the key still puts the category
        /// first, just as getKey() does.
        /// </summary>
        public string getKey(int aid_prop, int aid_cat)
        {
            //le damos valor a la clave
            return	(
                        "C" + 
                        aid_cat.ToString() + 
                        " P" +
                        aid_prop.ToString()
                        );

        }
        #endregion


        //Campos adicionales para ordenar registros

        /// <summary>
        /// Orden de visualización en interfaz
        /// </summary>
        public short Order
        {
            get { return this.m_Order; }
            set { this.m_Order = value; }
        }

        public PROP_FLAG Flags
        {
            get { return this.m_Flags; }
            set { this.m_Flags = value;}
        }

        /// <summary>
        /// Campo Flags.0. ¿Se sugiere mostrar?
        /// </summary>
        public bool IsHidden
        {
            // Whether the definition is hidden is read from m_Flags by Base.General.IsFlagHidden.
            get { return Base.General.IsFlagHidden(this.m_Flags); }
        }
    }

    /// <summary>
    /// A single value of one property in one document: a string, two numeric slots and a format
    /// tag.
    /// </summary>
    public class ValueDef : I_Value
    {
        #region Miembros
        protected int	m_idProp;
        protected int	m_Id_doc;
        protected string	m_Strval;
        protected VAL_FORMAT	m_ValFormat;
        /// <summary>
        /// Two numeric slots; slot 0 is the one NumVal and the parameterless GetNumVal/SetNumVal
        /// use.
        /// </summary>
        protected double[]	m_Numval = new double[2];
        /// <summary>
        /// Marks a value that stands in for an empty field rather than one that was actually
        /// entered.
        /// </summary>
        protected bool		m_default = false; //marcado para soportar el new y default para soportar campos en vacio
        #endregion
        
        #region Constructors
        /// <summary>
        /// Leaves the string null, both numbers at 0 and ValFormat at the enum's default value.
        /// </summary>
        public ValueDef()
        {
        }

        public ValueDef(string str)
        {
            this.StrVal   = str;
            m_ValFormat  = VAL_FORMAT.STRING;
            m_default = false;
        }
        public ValueDef(string str, int id)
        {
            this.m_idProp = id;
            this.StrVal   = str;
            m_ValFormat  = VAL_FORMAT.STRING;
            m_default = false;
        }
        public ValueDef(string str, double num, int id)
            : this (str, id)
        {
            m_Numval[0] = num;
        }
        /// <summary>
        /// The chain runs through (str, num, id) and (str, id), which sets STRING; the format
        /// passed in is assigned last, so it wins.
        /// </summary>
        public ValueDef(string str, double num, VAL_FORMAT valFormat, int id)
            : this (str, num, id)
        {
            this.m_ValFormat = valFormat;
        }

        #endregion

        #region A_MemoryObject, I_Value implementation
        public I_Value getNew()
        { return new ValueDef();}

        #region Get props
        public int ID_Doc
        {
            get
            {
                return m_Id_doc;
            }
            set
            {
                m_Id_doc = value;
            }
        }

        public int ID_Prop
        {
            get {return m_idProp; }
            set {m_idProp = value;}
        }

        public VAL_FORMAT ValFormat
        {
            get {return m_ValFormat; }
            set {m_ValFormat = value;}
        }

        public string StrVal
        {
            get 
            {
                return m_Strval;
            }
            set
            {
                m_Strval = value;
            }
        }
        public string StrValFormatted
        {
            get
            {
                return FormatStrVal();
            }
        }

        private string FormatStrVal()
        {
            // IDs above VirtualStartPos stand for virtual properties; for example, with
            // VirtualStartPos 1000 and ID_Prop 1003, nVirtual is 3. An ID equal to VirtualStartPos
            // is not treated as virtual.
            int nVirtual = this.ID_Prop - Cache.StdProperties.VirtualStartPos;
            string strRet;

            if (this.ID_Prop > Cache.StdProperties.VirtualStartPos)
            {
                switch ((VIRTUAL_ID)nVirtual)
                {
                    case VIRTUAL_ID.CREATION:
                    case VIRTUAL_ID.MODIFICATION:
                    case VIRTUAL_ID.CHECKIN:
                        try
                        {
                            // For the creation, modification and check-in dates, StrVal holds a
                            // UTC file-time count and is shown as a long date in the current
                            // culture.
                            DateTime f = DateTime.FromFileTimeUtc(Convert.ToInt64(this.StrVal));
                            strRet = f.ToLongDateString();
                        }
                        catch (Exception)
                        {
                            // Text that does not convert to a valid file time is returned as it
                            // is.
                            strRet = this.StrVal;
                        }
                        break;
                    default:
                        return this.StrVal;
                }
            }
            else
                return this.StrVal;

            return strRet;
        }
 


        #endregion
        #region Set props
        public string Value
        {
            get	
            {
                // Reading throws NotSupportedException unless the format is STRING, while writing
                // always resets the format to STRING.
                if(ValFormat != VAL_FORMAT.STRING)throw new NotSupportedException (); 
                else return m_Strval; 
            }
            set	
            {
                m_Strval = value;
                ValFormat = VAL_FORMAT.STRING ; 
            }
        }
        # endregion
        #endregion

        static public string getKey(int id_prop, long id_Doc)
        {
            // Key of a value within a document; for example, property 7 in document 42 gives
            // "7@42".
            return id_prop.ToString() + "@" + id_Doc.ToString();
        }

        public bool Default
        {
            get { return this.m_default; }
            set { this.m_default = value; }
        }

        #region override
        public override string ToString()
        {
            string cad = "";
            cad += "{ iValue : \r\n";
            cad += "iD_Prop= " + this.m_idProp.ToString();
            cad += ", StrVal= '" + this.m_Strval + "'";

            cad += ", NumVal= {" + this.m_Numval[0].ToString() + ", " 
                                 +	this.m_Numval[1].ToString() + "}" ;
                
            cad += ", ValFormat= " + this.m_ValFormat.ToString() ;                


            cad += "} \r\n";

            return cad;
        }
        #endregion

        public double NumVal
        {
            get 
            { 
                return m_Numval[0]; 
            }
            set
            { 
                m_Numval[0] = value; 
            }
        }

        #region Metodos de acceso a Cjto de valores
        public double GetNumVal()
        {
            return m_Numval[0];
        }
        public void SetNumVal(double value)
        {
            m_Numval[0] = value;
        }

        /// <summary>
        /// Indexes above 1 throw ArgumentException; a negative index passes the check and fails on
        /// the array access with IndexOutOfRangeException.
        /// </summary>
        public double GetNumVal(int index)
        {
            if (index > 1)
                throw new System.ArgumentException("index cannot be greater than 1");
            return m_Numval[index];
        }
        public void SetNumVal(int index, double value)
        {
            if (index > 1)
                throw new System.ArgumentException("index cannot be greater than 1");
            m_Numval[index] = value;
        }
        #endregion

    }
}
