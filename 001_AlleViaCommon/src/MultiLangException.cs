using System;
using AlleVia.Common.Messaging;

namespace AlleVia.Common
{
	/// <summary>
	/// Base of the exceptions whose message is shown to the user; Severity tells how serious it is (Error
	/// unless the thrower says otherwise).
	/// </summary>
	public class MultiLangException : Exception
	{
		public MultiLangException()
		{
		}

		public MultiLangException(string details) : base(details)
		{
		}

		public MSG.Type Severity { get; set; } = MSG.Type.Error;
	}
}
