using System;

namespace AlleVia.StdParts.QuickDBLoader
{
    /// <summary>
    /// A step of the loader failed; the message says which. Program maps it to APPLICATION_ERROR.
    /// </summary>
    public class TransformException : Exception
    {
        public TransformException(string message) : base(message)
        {
        }
    }
}
