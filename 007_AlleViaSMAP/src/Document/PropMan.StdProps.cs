using System;
using System.Linq;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
    public partial class PropMan
    {
        /// <summary>The standard file properties: the FILE_IDs up to CADPropsStartID, where the CAD's own begin.</summary>
        public static FILE_ID[] StdProps()
        {
            return Enum.GetValues(typeof(FILE_ID)).Cast<FILE_ID>().Where(f => (int)f <= General.CADPropsStartID).ToArray();
        }
    }
}
