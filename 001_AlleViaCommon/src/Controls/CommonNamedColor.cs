/*
 * Names the colours of CommonColor, with Invalid first so that it takes the value 0.
 */
namespace AlleVia.Common.Controls
{
	/// <summary>
	/// The named colours of <see cref="CommonColor"/>.
	/// </summary>
	public enum CommonNamedColor
	{
		/// <summary>
		/// Invalid (0) is the one value ComboBoxColorPicker leaves out of its list.
		/// </summary>
		Invalid,
		Black, Brown, OliveGreen, DarkGreen, DarkTeal, DarkBlue, Indigo, Gray80,
		DarkRed, Orange, DarkYellow, Green, Teal, Blue, BlueGray, Gray,
		Red, LightOrange, Lime, SeaGreen, Aqua, LightBlue, Violet, Gray40,
		Pink, Gold, Yellow, BrightGreen, Turquoise, SkyBlue, Plum, Gray25,
		Rose, Tan, LightYellow, LightGreen, LightTurquoise, PaleBlue, Lavender, White
	}
}
