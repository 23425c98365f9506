/*
 * Static settings that the control kit reads: the font family, DotNetBar styles and colour tables,
 * the autoscale mode and its dimensions, and a few flags. The fields are plain mutable statics, so
 * a program sets them before it creates controls. ButtonC copies style and colour table in its
 * constructor, so a later change does not reach a button that already exists, while the font
 * family is read again on every font assignment.
 */
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Validator;

namespace AlleVia.Common.UserInterfaces.Controls
{
	/// <summary>
	/// Shared look and behaviour of the control kit: every *C control, FormC and ControlC read
	/// these values; StyleOptionButton writes the manager style and colour back.
	/// </summary>
	public static class Defaults
	{
		/// <summary>
		/// AbsolutePanelC and ButtonC rebuild any font they get with this family and keep its size
		/// and style.
		/// </summary>
		public static string Style_FormFontName = "Tahoma";
		public static bool DotNetBar_ThemeAware = false;
		public static bool DotNetBar_GlassEnable = false;
		public static bool UseHook = false;
		public static bool ShowButtonIcons = true;
		public static ITrace Stalker;
		public static AutoScaleMode Autoscale = AutoScaleMode.Dpi;
		/// <summary>
		/// 96 by 96 is the 100 percent DPI, the base that Dpi autoscaling measures forms against.
		/// </summary>
		public static SizeF AutoscaleDimensions = new SizeF(96F, 96F);
		public static int FormBorderRadius = 0;
		public static eStyle DotNetBar_ManagerStyle = eStyle.OfficeMobile2014;
		public static Color DotNetBar_ManagerColor = Color.Empty;
		public static eDotNetBarStyle DotNetBar_Button_Style = eDotNetBarStyle.StyleManagerControlled;
		public static eButtonColor DotNetBar_Button_ColorTable = eButtonColor.OrangeWithBackground;
		public static eButtonColor DotNetBar_ButtonItem_ColorTable = eButtonColor.OrangeWithBackground;
		public static eSuperTabStyle DotNetBar_TabStyle = eSuperTabStyle.Office2007;
		public static eSplitterStyle DotNetBar_SplitterStyle = eSplitterStyle.Office2007;
		public static eHighlightColor DotNetBar_HighLighter_HighlightColor = eHighlightColor.Red;
		public static DevComponents.AdvTree.eColorSchemeStyle DotNetBar_TreeColorScheme = DevComponents.AdvTree.eColorSchemeStyle.Office2007;
	}
}
