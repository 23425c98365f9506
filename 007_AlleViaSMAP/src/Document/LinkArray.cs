using System.Collections;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
    /// <summary>The documents a file links to, in the order the CAD reports them.</summary>
    public class LinkArray : CollectionBase, I_LinkArray
    {
        public I_Document this[int index]
        {
            get { return (I_Document)List[index]; }
        }

        public new int Count()
        {
            return List.Count;
        }

        public void Add(I_Document value)
        {
            List.Add(value);
        }

        public virtual I_Document getNew()
        {
            return new FileDocument();
        }
    }
}
