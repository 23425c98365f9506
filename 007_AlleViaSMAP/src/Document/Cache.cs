using System;
using System.Collections;
using System.Linq;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;

namespace AlleVia.SMAP.Document
{
    /// <summary>The definitions every file has without a database: standard, CAD and virtual properties.</summary>
    public static class Cache
    {
        private static StdPropsDict m_Std;

        public static StdPropsDict StdProperties
        {
            get
            {
                if (m_Std == null)
                    m_Std = new StdPropsDict();
                return m_Std;
            }
        }
    }

    /// <summary>
    /// Standard file properties under their number (1 to CADPropsStartID, as the file properties are read), the CAD's properties (CAD_ID 1 to
    /// GetCadIDMaximum - 1) under CADPropsStartID + CAD_ID, and the virtual properties from VirtualStartPos + 1.
    /// </summary>
    public class StdPropsDict : PropsDict
    {
        private readonly int m_CadMax;
        // The IDs up to VirtualStartPos + 8 are standard or virtual (PropMan.GetPropDef); 7 and 8 are held free.
        private static readonly string[] VirtualNames = { "strFileName", "strExtension", "strUser", "strCreated", "strModified", "strLastAccess", "strVirtual7", "strVirtual8" };

        public StdPropsDict()
        {
            for (int i = 1; i <= General.CADPropsStartID; i++)
                AddDef(FileStartPos + i, PropMan.StdName((FILE_ID)i), PROP_CLASS.STANDARD);
            m_CadMax = AlleVia.SMAP.Base.Cad.CadServer.CADMan.GetCadIDMaximum();
            for (int i = 1; i < m_CadMax; i++)
                AddDef(General.CADPropsStartID + i, PropMan.CadName((CAD_ID)i), PROP_CLASS.CAD);
            for (int i = 0; i < VirtualNames.Length; i++)
                AddDef(VirtualStartPos + 1 + i, LocalLRS.GetStr(VirtualNames[i]), PROP_CLASS.VIRTUAL);
        }

        private void AddDef(int id, string name, PROP_CLASS pc)
        {
            PropDef p = new PropDef();
            p.ID = id;
            p.Name = name;
            p.SmapType = pc;
            Add(p);
        }

        public int FileStartPos
        {
            get { return 0; }
        }

        public int VirtualStartPos
        {
            get { return General.VirtualPropsStartID(); }
        }

        /// <summary>The ID of a CAD property, -1 when the CAD has no such property.</summary>
        public int CadID(CAD_ID cid)
        {
            return (int)cid >= 1 && (int)cid < m_CadMax ? General.CADPropsStartID + (int)cid : -1;
        }
    }

    /// <summary>
    /// The catalogue database's property definitions, category properties and priorities, loaded
    /// when UseDB is switched on and reloaded when the database reports a change.
    /// </summary>
    public static class DBCache
    {
        private static bool m_UseDB;
        public static readonly PropsDict Properties = new PropsDict();
        public static readonly CatPropLT CatProp = new CatPropLT();
        private static PriorityHolder m_Priorities;

        public static PriorityHolder Priorities
        {
            get
            {
                if (m_Priorities == null)
                    m_Priorities = new PriorityHolder();
                return m_Priorities;
            }
        }

        /// <summary>Switching on loads the cache (again after a switch off); switching off empties it.</summary>
        public static bool UseDB
        {
            get { return m_UseDB; }
            set
            {
                if (value == m_UseDB)
                    return;
                m_UseDB = value;
                if (value)
                {
                    DBProp.PropertySetChanged += LoadProperties;
                    DBProp.PropertySMAPAdded += CatProp.Add;
                    Administrative.NewDBInfo += Load;
                    Load();
                }
                else
                {
                    DBProp.PropertySetChanged -= LoadProperties;
                    DBProp.PropertySMAPAdded -= CatProp.Add;
                    Administrative.NewDBInfo -= Load;
                    Properties.Clear();
                    CatProp.Clear();
                    Properties.OnDataChange();
                }
            }
        }

        private static void Load()
        {
            CatProp.Clear();
            DBProp.ReadAllCatsProp(CatProp);
            Priorities.Load();
            LoadProperties();
        }

        private static void LoadProperties()
        {
            Properties.Clear();
            DBProp.ReadAllProperties(Properties);
            Properties.OnDataChange();
        }
    }

    /// <summary>Category properties keyed by category and property ID; enumerating gives DictionaryEntry items.</summary>
    public class CatPropLT : DictionaryBase, I_SMAPPropArray
    {
        private static string Key(int id_cat, int id_prop)
        {
            return "C" + id_cat + " P" + id_prop;
        }

        public I_SMAPProperty this[int id_cat, int id_prop]
        {
            get { return (I_SMAPProperty)Dictionary[Key(id_cat, id_prop)]; }
        }

        public void Add(I_SMAPProperty p)
        {
            Dictionary[Key(p.id_cat, p.ID)] = p;
        }

        public I_SMAPProperty getNew()
        {
            return new SMAPPropDef();
        }

        public bool Contains(int id_cat, int id_prop)
        {
            return Dictionary.Contains(Key(id_cat, id_prop));
        }

        /// <summary>The property IDs of a category in their display order.</summary>
        public PropertyIDList FindByID_CAT(int id_cat)
        {
            PropertyIDList l = new PropertyIDList();
            foreach (I_SMAPProperty p in Dictionary.Values.Cast<I_SMAPProperty>().Where(p => p.id_cat == id_cat).OrderBy(p => p.Order))
                l.Add(p.ID);
            return l;
        }

        /// <summary>The property of the category with that GUID, or with that name when the GUID is empty.</summary>
        public I_SMAPProperty findByID_Cat_PGuidName(int id_cat, string guidProp, string name)
        {
            bool byGuid = !GeneralBase.IsEmptyGuid(guidProp);
            foreach (I_SMAPProperty p in Dictionary.Values)
                if (p.id_cat == id_cat && (byGuid ? p.GUIDProp == guidProp : p.Name == name))
                    return p;
            return null;
        }
    }
}
