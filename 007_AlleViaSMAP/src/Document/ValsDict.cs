using System;
using System.Collections;


namespace AlleVia.SMAP.Document
{
    /// <summary>
    /// I_ValArray interface implementation (a dictionary in which the keys are integers)
    /// </summary>
    public class ValsDict : DictionaryBase, AlleVia.SMAP.Base.I_ValArray
    {
        public AlleVia.SMAP.Base.I_Value this[int id_prop]
        {            
            get {return (AlleVia.SMAP.Base.I_Value)Dictionary[id_prop.ToString()];}
            set {Dictionary[id_prop.ToString()]=value;}
        }

        public System.Collections.ICollection Keys
        {
            //devuelve lista de valores id_prop
            
            [System.Diagnostics.DebuggerStepThrough]
            get
            {return (Dictionary.Keys);}
        }

        /// <summary>
        /// devuelve los valores de los id_prop
        /// </summary>
        public System.Collections.ICollection Values
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {return (Dictionary.Values);}
        }

        /// <summary>
        /// Adds the specified value to the dictionary.
        /// </summary>
        public void Add(AlleVia.SMAP.Base.I_Value value)
        {
            Dictionary.Add(value.ID_Prop.ToString(), value);
        }

        /// <summary>
        /// Determines whether the dictionary contains a specific key.
        /// </summary>
        //Busca por propiedad
        [System.Diagnostics.DebuggerStepThrough]
        public bool Contains(int id_prop)
        {
            return (Dictionary.Contains(id_prop.ToString()));
        }

        /// <summary>
        /// Removes the element with the specified key from the dictionary.
        /// </summary>
        //Borra las referencias a propiedad
        public void Remove(int id_prop)
        {
            Dictionary.Remove(id_prop.ToString());
        }

        public
            AlleVia.SMAP.Base.I_Value getNew()
        { return new ValueDef(); }


        #region Miembros override



        public override string ToString()
        {
            DictionaryEntry de;
            de = new DictionaryEntry();

            string cad = "{ PropertyValsDict : \r\n";

            foreach (object de_ in this)
            {
                de = (DictionaryEntry)de_;
                cad += de.Value.ToString();
            }

            return cad + " } \r\n";
        }
        #endregion




        public new  void Clear()
        {
            //limpia todos los valores
            base.Clear();
        }
    }
}
