using System;

namespace AlleVia.Common.Streams
{
	/// <summary>GUIDs as the parts data keeps them: 32 hex digits, no hyphens or braces.</summary>
	public static class Guids
	{
		public static readonly string EMPTY_GUID = Guid.Empty.ToString("N");

		/// <summary>Reads a GUID in any of the usual forms (with or without hyphens and braces).</summary>
		public static Guid GuidFromString(string s) => new Guid(s.Trim());

		public static bool IsEmptyGuid(string s) => string.IsNullOrWhiteSpace(s) || (Guid.TryParse(s.Trim(), out var g) && g == Guid.Empty);
	}
}
