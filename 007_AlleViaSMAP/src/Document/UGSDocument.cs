/*
 * A StdDocument subtype whose constructors pass the file path and property definitions unchanged
 * to the base class, and whose database write overrides do nothing.
 */
namespace AlleVia.SMAP.Document
{
    public class UGSDocument : StdDocument
    {
        internal UGSDocument() : base() { }

        public UGSDocument(AlleVia.SMAP.Base.I_PropArray propDef)
            : base(propDef)
        { }

        public UGSDocument(string filePath)
            : base(filePath)
        { }

        public UGSDocument(string filePath, AlleVia.SMAP.Base.I_PropArray propDef)
            : base(filePath, propDef)
        { }

        /// <summary>
        /// Both overrides are empty, so calling either write method on this type stores nothing.
        /// </summary>
        internal override void DB_Write() { }
        public override void DB_Write_PropVals() { }

    }
}
