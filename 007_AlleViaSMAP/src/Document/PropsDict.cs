using System;
using System.Collections;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
    /// <summary>
    /// Property definitions keyed by their ID; enumerating gives DictionaryEntry items whose Value
    /// is the definition. Definitions made by getNew get local IDs (-1, -2, ...) until they are
    /// synchronized with the database; a definition's ID change is passed on as ID_Prop_Changed.
    /// </summary>
    public class PropsDict : DictionaryBase, I_PropArray
    {
        public delegate void ID_Prop_ChangedEventHandler(int old_id, int newID);
        public event ID_Prop_ChangedEventHandler ID_Prop_Changed;
        public event EventHandler DataChange;

        protected int m_LocalID = -1;

        public PropsDict()
        {
        }

        /// <summary>A private copy holding the same definitions.</summary>
        public PropsDict(PropsDict src)
        {
            foreach (DictionaryEntry e in src)
                Add((I_Property)e.Value);
            m_LocalID = src.m_LocalID;
        }

        public I_Property this[int id_prop]
        {
            get { return (I_Property)Dictionary[id_prop]; }
        }

        public I_Property this[string guidProp]
        {
            get
            {
                foreach (I_Property p in Dictionary.Values)
                    if (p.GUIDProp == guidProp)
                        return p;
                return null;
            }
        }

        public void Add(I_Property p)
        {
            Dictionary.Add(p.ID, p);
            if (p is PropDef pd)
                pd.ID_Changed += OnPropIDChanged;
        }

        public virtual I_Property getNew()
        {
            PropDef p = new PropDef();
            p.ID = m_LocalID--;
            return p;
        }

        public bool Contains(int id_prop)
        {
            return Dictionary.Contains(id_prop);
        }

        public void Delete(int id_prop)
        {
            if (Dictionary[id_prop] is PropDef pd)
                pd.ID_Changed -= OnPropIDChanged;
            Dictionary.Remove(id_prop);
        }

        /// <summary>The ID of the custom property of that name, 0 when there is none.</summary>
        public int FindCustom(string name)
        {
            foreach (I_Property p in Dictionary.Values)
                if (p.SmapType == PROP_CLASS.CUSTOM && p.Name == name)
                    return p.ID;
            return 0;
        }

        /// <summary>The ID of the stored definition with the same name and type, 0 when there is none.</summary>
        public int Find(PropDef prop)
        {
            PropDef p = FindByNameSmTyp(prop.Name, prop.SmapType);
            return p == null ? 0 : p.ID;
        }

        public PropDef FindByNameSmTyp(string name, PROP_CLASS smapType)
        {
            foreach (I_Property p in Dictionary.Values)
                if (p.ID > 0 && p.SmapType == smapType && p.Name == name)
                    return p as PropDef;
            return null;
        }

        /// <summary>True when no definition waits for a database ID.</summary>
        public bool bSynchronized
        {
            get
            {
                foreach (I_Property p in Dictionary.Values)
                    if (p.ID <= 0)
                        return false;
                return true;
            }
        }

        public ICollection Data
        {
            get { return Dictionary.Values; }
        }

        public void OnDataChange()
        {
            DataChange?.Invoke(this, EventArgs.Empty);
        }

        private void OnPropIDChanged(int old_id, int newID)
        {
            ID_Prop_Changed?.Invoke(old_id, newID);
        }
    }
}
