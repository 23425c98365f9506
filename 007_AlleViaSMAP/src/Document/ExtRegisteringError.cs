using System;
using AlleVia.Common;


namespace AlleVia.SMAP.Document
{
    /// <summary>
    /// Error registering document.
    /// Object used only to separate registering errors by ES.
    /// </summary>
    public class ExtRegisteringError: MultiLangException
    {
        public ExtRegisteringError(string sDetails) :
            base(sDetails)
        {
            
        }
    }
}
