/*
 * Keeps displayable documents in a case-insensitive hashtable keyed by each document's view path.
 * Adding a document whose view path is already present is silently ignored. getNew builds a
 * document through the overridable getDoc factory and stamps it with a descending negative ID.
 * getNew does not store the document, so callers still pass it to Add. The three subclasses only
 * change which document type the factory creates.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
    #region FileDisplayArray
    public class FileDisplayArray : Hashtable, I_DocArray
    {
        /// <summary>
        /// Next ID handed out by getNew; it starts at -1 and drops by one per call, giving -1, -2,
        /// -3 and so on.
        /// </summary>
        private int max = -1;

        /// <summary>
        /// The invariant-culture ignore-case comparer makes "Part.PRT" and "part.prt" the same key,
        /// for Add, Contains, the indexer and Delete alike.
        /// </summary>
        public FileDisplayArray()
            : base(StringComparer.InvariantCultureIgnoreCase)
        {
        }

        public void Add(I_Document value)
        {
            // Every added value must also implement I_DocDisplay, or this cast throws
            // InvalidCastException; its view path becomes the key.
            string dp = ((I_DocDisplay)value).ViewPath();
            // On a duplicate view path the first stored document stays and the new one is dropped
            // without error.
            if (!this.Contains(dp))
            {
                base.Add(dp, value);
            }
        }

        public bool Contains(string displaypath)
        {
            return base.Contains(displaypath);
        }

        /// <summary>
        /// Factory hook for getNew; subclasses override it to choose the document type.
        /// </summary>
        protected virtual I_Document getDoc()
        {
            return new FileDocument();
        }

        public I_Document getNew()
        {
            // The document is only created and numbered here, not stored in the table.
            I_Document d = getDoc();
            d.ID = max;
            max--;
            return d;
        }

        public I_Document this[string DisplayPath]
        {
            get
            {
                // A view path not in the table gives null, since the Hashtable indexer returns
                // null for a missing key.
                return (I_Document)base[DisplayPath];
            }
        }

        public override void Clear()
        {
            base.Clear();
        }

        public bool Contains1(int ID)
        {
            return false;
        }

        bool I_DocArray.Contains(int ID)
        {   
        	return Contains1(ID);
        }

        public void Delete(int id)
        {
        }

        public void Delete(string DisplayPath)
        {
            this.Remove(DisplayPath);
        }

        public I_Document this[int id]
        {
            get
            {
                return null;
            }
        }
        public override int Count
        {
            get
            {
                return base.Count;
            }
        }
    }
    #endregion

    #region DBDisplayArray
    /// <summary>
    /// Same display table, but getNew produces DBDocument instances.
    /// </summary>
    public class DBDisplayArray : FileDisplayArray
    {
        protected override I_Document getDoc()
        {
            return new DBDocument();
        }
    }
    #endregion

    #region UserDisplayArray
    /// <summary>
    /// Same display table, but getNew produces UserDocument instances.
    /// </summary>
    public class UserDisplayArray : FileDisplayArray
    {
        protected override I_Document getDoc()
        {
            return new UserDocument();
        }
    }
    #endregion

    #region STDDisplayArray
    /// <summary>
    /// Same display table, but getNew produces StdDocument instances.
    /// </summary>
    public class STDDisplayArray : FileDisplayArray
    {
        protected override I_Document getDoc()
        {
            return new StdDocument();
        }
    }
    #endregion
}
