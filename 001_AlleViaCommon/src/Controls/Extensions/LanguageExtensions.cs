using System.Drawing;

namespace AlleVia.Common.Controls.Extensions
{
	public static class LanguageExtensions
	{
		/// <summary>
		/// The flag icon of the language, kept as the resource "AlleVia.Common.Flags.&lt;symbol&gt;.ico" of this
		/// assembly; null when there is none.
		/// </summary>
		public static Icon GetIcon(this Language lng)
		{
			var stream = typeof(LanguageExtensions).Assembly.GetManifestResourceStream("AlleVia.Common.Flags." + LRS.LangToSymbol(lng) + ".ico");
			return stream == null ? null : new Icon(stream);
		}
	}
}
