/*
 * Keeps a Guid-keyed index of documents alongside the base category's own lookups, so a document
 * can be fetched or checked by Guid. Add, Clear and both Delete overloads update this index
 * together with the base storage. The Guid is parsed from each document's GUIDVer.GUID string.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

using AlleVia.SMAP.Base;
using AlleVia.dDebug;
using AlleVia.SMAP.Document;

namespace AlleVia
{
    public class UGSMultipart : SMAP.Document.Category
    {
        public override I_Document getNew()
        {
            UGSDocument x = new UGSDocument((I_PropArray)this.Properties);
            InnerAdd(x);
            return x;
        }

        /// <summary>
        /// The Guid index uses Dictionary.Add, so a second document with the same Guid throws after
        /// base.Add has already run.
        /// </summary>
        public override void Add(I_Document value)
        {
            base.Add(value);
            DocByGuid.Add(AlleVia.Common.Streams.Guids.GuidFromString(value.GUIDVer.GUID), value);
        }

        public override void Clear()
        {
            base.Clear();
            DocByGuid.Clear();
        }

        public override void Delete(int id)
        {
            // The Guid entry is removed only when the ID key is present; base.Delete runs either
            // way.
            if (DocbyID.ContainsKey(id.ToString()))
            {
                DocByGuid.Remove(AlleVia.Common.Streams.Guids.GuidFromString(((I_Document)(DocbyID[id.ToString()])).GUIDVer.GUID));
            }
            base.Delete(id);
        }

        public override void Delete(string Filepath)
        {
            if (DocbyName.ContainsKey(Filepath))
            {
                DocByGuid.Remove(AlleVia.Common.Streams.Guids.GuidFromString(((I_Document)(DocbyName[Filepath])).GUIDVer.GUID));
            }
            base.Delete(Filepath);
        }

        protected Dictionary<Guid, I_Document> DocByGuid = new Dictionary<Guid, I_Document>();

        public I_Document this[Guid guid]
        {
            get 
            {
                // Throws KeyNotFoundException for an unknown Guid; call Contains first when
                // absence is possible.
                return (I_Document)DocByGuid[guid];
            }
        }

        public bool Contains(Guid guid) 
        {
            return DocByGuid.ContainsKey(guid);
        }
    }
}
