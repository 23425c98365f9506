namespace AlleVia.SMAP.BulkPartAdder
{
    /// <summary>
    /// Represents the class for empty value exception.
    /// </summary>
    public class EmptyValueException : Common.MultiLangException
    {
        /// <summary>
        /// Constructor. Use this to pass the message.
        /// </summary>
        /// <param name="name">Parameter name</param>
        public EmptyValueException(string name) : base(name)
        {
        }
    }
}
