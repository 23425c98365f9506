using System;

namespace AlleVia.Common.Streams
{
	/// <summary>A file holds no parts data, or it cannot be read.</summary>
	public class StreamReadException : Exception
	{
		public StreamReadException(string message, Exception inner) : base(message, inner)
		{
		}
	}

	public class StreamCorruptedException : Exception
	{
		public StreamCorruptedException(string message) : base(message)
		{
		}
	}

	/// <summary>A file's parts data does not fit what it is used for.</summary>
	public class InvalidSmapInfoException : Exception
	{
		public InvalidSmapInfoException(string path) : base(path)
		{
		}
	}

	/// <summary>A characteristic has no value in a variant.</summary>
	public class EmptyCharValueException : Exception
	{
		public EmptyCharValueException(string name, int idProp) : base(name)
		{
		}
	}

	/// <summary>A unit or a fraction that cannot be read.</summary>
	public class InvalidFractionException : FormatException
	{
		public InvalidFractionException(string text) : base(text)
		{
		}
	}
}
