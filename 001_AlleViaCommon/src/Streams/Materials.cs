using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace AlleVia.Common.Streams
{
	/// <summary>The CAD materials, by material library. The CAD layer (CADClient.Connect) fills Libraries from the CAD's material table.</summary>
	public static class Materials
	{
		public static readonly Dictionary<string, string[]> Libraries = new Dictionary<string, string[]>(StringComparer.OrdinalIgnoreCase);

		/// <summary>The library holding a material; a material no library holds throws.</summary>
		public static string GetMaterialLibraryNameByMaterialName(string material) =>
			Libraries.First(l => l.Value.Contains(material, StringComparer.OrdinalIgnoreCase)).Key;

		/// <summary>A drop-down of all material names, sorted, as a grid editor of the owner.</summary>
		public static ComboBox GetMaterialsCombo(Control owner)
		{
			var c = new ComboBox { DropDownStyle = ComboBoxStyle.DropDown, Font = owner.Font };
			c.Items.AddRange(Libraries.Values.SelectMany(m => m).Distinct(StringComparer.OrdinalIgnoreCase).OrderBy(m => m).ToArray<object>());
			return c;
		}
	}
}
