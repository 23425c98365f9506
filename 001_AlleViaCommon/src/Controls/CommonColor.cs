/*
 * Holds an RGBA color as four floats, nominally in 0..1, and converts it to and from bytes,
 * System.Drawing.Color, packed ARGB integers, float arrays, three text forms and a 16-byte binary
 * form. A lazily built static table maps each named color to its value; every named property and
 * ParseNameStr call Load before reading it, so the table exists on first use. Its Invalid entry
 * has NaN red, green and blue and is what the hex and name parsers return on failure; IsValid,
 * ToString and == each treat any NaN component specially. Only Set clamps; the constructors and
 * property setters store values as given.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Collections.Generic;
using AlleVia.Common.Persistence;

namespace AlleVia.Common.Controls
{
	/// <summary>
	/// Represents the RGBA Color.
	/// </summary>
	[Serializable, SerializedClass("color")]
	public struct CommonColor : IOwnSerialize
	{
		/// <summary>
		/// Zero color structure.
		/// </summary>
		public static readonly CommonColor Zero = new CommonColor();

		/// <summary>
		/// Red component of the color.
		/// </summary>
		private float r;

		/// <summary>
		/// Green component of the color.
		/// </summary>
		private float g;

		/// <summary>
		/// Blue component of the color.
		/// </summary>
		private float b;

		/// <summary>
		/// Transperanced component of the color.
		/// </summary>
		private float a;

		/// <summary>
		/// Index of color in color table.
		/// </summary>
		[NonSerialized]
		private int _idx;
		#region Indexed colors
		/// <summary>
		/// Null until the first Load call, then filled once and shared by every caller; each named
		/// entry has alpha 1.
		/// </summary>
		private static Dictionary<CommonNamedColor, CommonColor> _dict;
		#endregion

		/// <summary>
		/// Initializes a new instance of the CommonColor structure.
		/// </summary>
		/// <param name="red">Component of the red.</param>
		/// <param name="green">Component of the green.</param>
		/// <param name="blue">Component of the blue.</param>
		public CommonColor(float red, float green, float blue)
			: this(red, green, blue, 1f)
		{
		}

		/// <summary>
		/// Every other constructor ends here, so none of them clamp: values outside 0..1 or NaN are
		/// stored unchanged, and Idx always starts at 0.
		/// </summary>
		public CommonColor(float red, float green, float blue, float alpha)
		{
			this.r = red;
			this.g = green;
			this.b = blue;
			this.a = alpha;
			this._idx = 0; // Idx should never be set from outside
		}

		public CommonColor(byte red255, byte green255, byte blue255)
			: this(red255, green255, blue255, (byte) 255)
		{
		}

		/// <summary>
		/// Each byte is divided by 255, so 255 becomes 1 and 128 becomes about 0.502.
		/// </summary>
		public CommonColor(byte red255, byte green255, byte blue255, byte alpha255)
			: this(red255/(float) 255, green255/(float) 255, blue255/(float) 255, alpha255/(float) 255)
		{
		}

		/// <summary>
		/// Only the four components are copied; the new color's Idx is 0, not the source's Idx.
		/// </summary>
		public CommonColor(CommonColor color) : this(color.R, color.G, color.B, color.A)
		{
		}

		/// <summary>
		/// Copies the Color structure.
		/// </summary>
		public CommonColor(Color col)
			: this(col.R, col.G, col.B, col.A)
		{
		}

		/// <summary>
		/// Initializes a new instance of the structure.
		/// </summary>
		/// <param name="ARGB">Gets the 32-bit ARGB value of this Color structure.</param>
		public CommonColor(int ARGB) : this(Color.FromArgb(ARGB))
		{
		}

		/// <summary>
		/// Copies red, green and blue, then replaces alpha, so (Red, 0.5f) gives half-transparent
		/// red with Idx 0.
		/// </summary>
		public CommonColor(CommonColor BaseColor, float Alpha) : this(BaseColor)
		{
			a = Alpha;
		}

		/// <summary>
		/// Specific quality of color, based on RGB components.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public float Intensity
		{
			get
			{
				// Weights 0.3, 0.6 and 0.1 sum to 1, so white gives 1, black gives 0 and pure
				// green (0, 1, 0) gives 0.6; alpha is ignored and a NaN component makes the result
				// NaN.
				return (3*r + 6*g + b)/10;
			}
		}

		/// <summary>
		/// Red component of the color.
		/// </summary>
		public float R
		{
			get { return r; }
			set { r = value; }
		}

		/// <summary>
		/// Green component of the color.
		/// </summary>
		public float G
		{
			get { return g; }
			set { g = value; }
		}

		/// <summary>
		/// Blue component of the color.
		/// </summary>
		public float B
		{
			get { return b; }
			set { b = value; }
		}

		/// <summary>
		/// Transperanced component of the color.
		/// </summary>
		public float A
		{
			get { return a; }
			set { a = value; }
		}

		/// <summary>
		/// Index of the color in color table.
		/// </summary>
		public int Idx
		{
			get { return _idx; }
			set { _idx = value; }
		}

		/// <summary>
		/// Returns the shared table itself, so entries changed through it are seen by every later
		/// named property and by ParseNameStr.
		/// </summary>
		public static Dictionary<CommonNamedColor, CommonColor> Colors
		{
			get
			{
				Load();
				return _dict;
			}
		}
		/// <summary>
		/// Its red, green and blue are NaN, so IsValid returns false for it and ToString prints
		/// "Invalid".
		/// </summary>
		public static CommonColor Invalid
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Invalid];
			}
		}
		public static CommonColor Black
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Black];
			}
		}
		public static CommonColor Brown
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Brown];
			}
		}
		public static CommonColor OliveGreen
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.OliveGreen];
			}
		}
		public static CommonColor DarkGreen
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.DarkGreen];
			}
		}
		public static CommonColor DarkTeal
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.DarkTeal];
			}
		}
		public static CommonColor DarkBlue
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.DarkBlue];
			}
		}
		public static CommonColor Indigo
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Indigo];
			}
		}
		public static CommonColor Gray80
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Gray80];
			}
		}
		public static CommonColor DarkRed
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.DarkRed];
			}
		}
		public static CommonColor Orange
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Orange];
			}
		}
		public static CommonColor DarkYellow
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.DarkYellow];
			}
		}
		public static CommonColor Green
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Green];
			}
		}
		public static CommonColor Teal
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Teal];
			}
		}
		public static CommonColor Blue
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Blue];
			}
		}
		public static CommonColor BlueGray
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.BlueGray];
			}
		}
		/// <summary>
		/// Reads the Gray entry, built from 128, 128, 128.
		/// </summary>
		public static CommonColor Gray50
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Gray];
			}
		}
		public static CommonColor Red
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Red];
			}
		}
		public static CommonColor LightOrange
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.LightOrange];
			}
		}
		public static CommonColor Lime
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Lime];
			}
		}
		public static CommonColor SeaGreen
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.SeaGreen];
			}
		}
		public static CommonColor Aqua
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Aqua];
			}
		}
		public static CommonColor LightBlue
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.LightBlue];
			}
		}
		public static CommonColor Violet
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Violet];
			}
		}
		public static CommonColor Gray40
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Gray40];
			}
		}
		public static CommonColor Pink
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Pink];
			}
		}
		public static CommonColor Gold
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Gold];
			}
		}
		public static CommonColor Yellow
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Yellow];
			}
		}
		public static CommonColor BrightGreen
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.BrightGreen];
			}
		}
		public static CommonColor Turquoise
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Turquoise];
			}
		}
		public static CommonColor SkyBlue
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.SkyBlue];
			}
		}
		public static CommonColor Plum
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Plum];
			}
		}
		public static CommonColor Gray25
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Gray25];
			}
		}
		public static CommonColor Rose
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Rose];
			}
		}
		public static CommonColor Tan
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Tan];
			}
		}
		public static CommonColor LightYellow
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.LightYellow];
			}
		}
		public static CommonColor LightGreen
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.LightGreen];
			}
		}
		public static CommonColor LightTurquoise
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.LightTurquoise];
			}
		}
		public static CommonColor PaleBlue
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.PaleBlue];
			}
		}
		public static CommonColor Lavender
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.Lavender];
			}
		}
		public static CommonColor White
		{
			get
			{
				Load();
				return _dict[CommonNamedColor.White];
			}
		}
		public byte R255()
		{
			// The cast truncates rather than rounds, so 0.5 gives 127 (0.5 * 255 = 127.5).
			return (byte) (r*255);
		}

		public byte G255()
		{
			return (byte) (g*255);
		}

		public byte B255()
		{
			return (byte) (b*255);
		}

		public byte A255()
		{
			return (byte) (a*255);
		}

		/// <summary>
		/// Sets all components to value clamped in [0..1] range.
		/// </summary>
		public void Clamp()
		{
			// A NaN component fails both comparisons and stays NaN.
			if (r < 0f) r = 0f; else if (r > 1f) r = 1f;
			if (g < 0f) g = 0f; else if (g > 1f) g = 1f;
			if (b < 0f) b = 0f; else if (b > 1f) b = 1f;
			if (a < 0f) a = 0f; else if (a > 1f) a = 1f;
		}

		/// <summary>
		/// Gets the 32-bit ARGB value of this Color structure.
		/// </summary>
		/// <returns></returns>
		public int ToArgb()
		{
			// Goes through the Color conversion, so each component is truncated to a byte just as
			// R255 does.
			return ((Color) this).ToArgb();
		}

		public void Set(float r, float g, float b)
		{
			this.Set(r, g, b, 1f);
		}

		/// <summary>
		/// Unlike the constructors and property setters, this clamps, so Set(1.5f, -1f, 0.5f)
		/// stores 1, 0 and 0.5 with alpha 1.
		/// </summary>
		public void Set(float r, float g, float b, float a)
		{
			this.r = r;
			this.g = g;
			this.b = b;
			this.a = a;
			this.Clamp();
		}

		/// <summary>
		/// Checks is color valid according to NaN values.
		/// </summary>
		/// <returns></returns>
		public bool IsValid()
		{
			// Range is not checked, so a component of 2 or -1 still counts as valid.
			return !this.IsNaN();
		}

		/// <summary>
		/// Checks for containing NaN values.
		/// </summary>
		/// <returns></returns>
		public bool IsNaN()
		{
			return (Single.IsNaN(r) || Single.IsNaN(g) || Single.IsNaN(b) || Single.IsNaN(a));
		}

		public bool EqualsMain(CommonColor fc)
		{
			// Alpha is ignored, so opaque red and half-transparent red match here.
			return this.R == fc.R && this.G == fc.G && this.B == fc.B;
		}

		public override int GetHashCode()
		{
			// Equal components give equal hashes, in keeping with Equals, which compares the same
			// four fields.
			return r.GetHashCode() ^ g.GetHashCode() ^ b.GetHashCode() ^ a.GetHashCode();
		}

		public override bool Equals(object obj)
		{
			// Uses plain float equality on all four components, so any color holding a NaN is not
			// Equals to another, unlike the == operator.
			if (obj is CommonColor)
			{
				CommonColor u = (CommonColor) obj;
				return r == u.R && g == u.G && b == u.B && a == u.A;
			}
			else
				return false;
		}

		public override string ToString()
		{
			// The bracketed "[r; g; b; a]" form uses the current culture's number format and is
			// the form ParseFloatStr reads back; "Invalid" cannot be parsed back.
			if(!this.IsValid())return "Invalid";
			return (String.Format("[{0}; {1}; {2}; {3}]", r, g, b, a));
		}

		public string ToString(bool displayable)
		{
			// The displayable form lists truncated bytes without brackets, so opaque white gives
			// "255; 255; 255; 255".
			if (!displayable)
				return this.ToString();
			else
				return (String.Format("{0}; {1}; {2}; {3}", this.R255(), this.G255(), this.B255(), this.A255()));
		}

		#region Operators
		public static bool operator ==(CommonColor u, CommonColor v)
		{
			// If both operands hold any NaN they compare equal whatever their other components
			// are; otherwise all four components must match exactly.
			if (u as object == null || v as object == null)
				return false;
			else if(u.IsNaN() && v.IsNaN())
				return true;
			else 
				return u.A == v.A && u.R == v.R && u.G == v.G && u.B == v.B;
		}

		public static bool operator !=(CommonColor u, CommonColor v)
		{
			return !(u == v);
		}

		/// <summary>
		/// Converts to the float array.
		/// </summary>
		public static explicit operator float[] (CommonColor color)
		{
			// Order is red, green, blue, alpha, matching the field order.
			float[] c = new float[4];
			c[0] = color.R;
			c[1] = color.G;
			c[2] = color.B;
			c[3] = color.A;
			return c;
		}

		/// <summary>
		/// Converts to the System.Drawing.Color.
		/// </summary>
		public static explicit operator Color (CommonColor color)
		{
			// Color.FromArgb takes alpha first, then red, green and blue.
			return Color.FromArgb(color.A255(), color.R255(), color.G255(), color.B255());
		}
		#endregion

		/// <summary>
		/// Parses string contatining values for R, G and B, as well as transparency. Example: [0.3; 0.97; 0.5099999904632568]
		/// </summary>
		/// <param name="s">Color string.</param>
		/// <returns></returns>
		public static CommonColor ParseFloatStr(string s)
		{
			try
			{
				// Trims any of the listed brackets from both ends and splits on ';'; at least four
				// parts are needed and any extra parts are ignored. float.Parse uses the current
				// culture and accepts the spaces left after each ';'.
				string[] spl = s.Trim(new[] {'[', ']', '<', '>', '(', ')'}).Split(new[] {';'});
				return new CommonColor(
					float.Parse(spl[0]), float.Parse(spl[1]), float.Parse(spl[2]), float.Parse(spl[3])
					);
			}
			catch (Exception)
			{
				// Any failure, whether a null string, too few parts or a bad number, is reported
				// as the same FormatException.
				throw new FormatException("Failed to parse " + s);
			}
		}

		/// <summary>
		/// Parses string like ARGB or RGB.
		/// </summary>
		/// <param name="argb"></param>
		/// <returns></returns>
		public static CommonColor ParseHexStr(string argb)
		{
			System.Text.RegularExpressions.Regex r =
				new System.Text.RegularExpressions.Regex(@"[abcdef\d]+",
				                                         System.Text.RegularExpressions.RegexOptions.Compiled |
				                                         System.Text.RegularExpressions.RegexOptions.IgnoreCase);
			// Only the first run of hex characters is used, so "#FF8000" yields "FF8000"; input
			// with no hex characters gives an empty match and falls through to Invalid.
			string m = r.Match(argb).Value;

			// Each single hex digit is doubled, so "F80" gives bytes 255, 136, 0.
			if (m.Length == 3)
			{
				// RGB integer sequence
				return new CommonColor(
					Convert.ToByte(new string(m[0], 2), 16),
					Convert.ToByte(new string(m[1], 2), 16),
					Convert.ToByte(new string(m[2], 2), 16));
			}
			// "FF8000" gives bytes 255, 128, 0 with alpha 255.
			if (m.Length == 6)
			{
				// RRGGBB integer sequence without alpha
				return new CommonColor(
					Convert.ToByte(m.Substring(0, 2), 16),
					Convert.ToByte(m.Substring(2, 2), 16),
					Convert.ToByte(m.Substring(4, 2), 16));
			}
			// The first digit is alpha, and each digit is again doubled.
			// "8F00" gives alpha 136 and red 255.
			if (m.Length == 4)
			{
				// ARGB
				return new CommonColor(
					Convert.ToByte(new string(m[1], 2), 16),
					Convert.ToByte(new string(m[2], 2), 16),
					Convert.ToByte(new string(m[3], 2), 16),
					Convert.ToByte(new string(m[0], 2), 16));
			}
			// "80FF0000" gives alpha 128 and red 255, with green and blue 0.
			if (m.Length == 8)
			{
				// AARRGGBB
				return new CommonColor(
					Convert.ToByte(m.Substring(2, 2), 16),
					Convert.ToByte(m.Substring(4, 2), 16),
					Convert.ToByte(m.Substring(6, 2), 16),
					Convert.ToByte(m.Substring(0, 2), 16));
			}
			// Any other run length, such as 5 or 7 characters, gives the NaN-based Invalid color
			// rather than an exception.
			return Invalid;
		}

		public static CommonColor ParseNameStr(string colorName)
		{
			try
			{
				Load();
				// The name is matched case-insensitively, so "darkblue" works; a null or unknown
				// name, or a number with no table entry, throws inside the try and returns
				// Invalid.
				return _dict[(CommonNamedColor) Enum.Parse(typeof (CommonNamedColor), colorName, true)];
			}
			catch
			{
				return Invalid;
			}
		}

		public static CommonColor FromRGB255(byte r, byte g, byte b)
		{
			return new CommonColor(r, g, b, 255);
		}

		/// <summary>
		/// Compares RGB of two colors.
		/// </summary>
		/// <param name="pedantic">If true - always compares 4 componnents of colors, if false - only compares RGB.</param>
		public static bool AreSame(CommonColor c1, CommonColor c2, bool pedantic)
		{
			// The pedantic path uses ==, so two colors that both hold NaN count as the same there.
			if (pedantic)
				return c1 == c2;
			else
				return c1.R == c2.R && c1.G == c2.G && c1.B == c2.B;
		}

		private static void Load()
		{
			// Builds the table only once; later calls return at once because _dict is already set.
			if (_dict != null) return;

			_dict = new Dictionary<CommonNamedColor, CommonColor>();
			// NaN red, green and blue mark this entry, which IsNaN detects.
			_dict.Add(CommonNamedColor.Invalid, new CommonColor(float.NaN, float.NaN, float.NaN, 1));
			
			// FromRGB255 passes alpha 255, so every entry below is fully opaque.
			_dict.Add(CommonNamedColor.Black, FromRGB255(0, 0, 0));
			_dict.Add(CommonNamedColor.Brown, FromRGB255(153, 51, 0));
			_dict.Add(CommonNamedColor.OliveGreen, FromRGB255(51, 51, 0));
			_dict.Add(CommonNamedColor.DarkGreen, FromRGB255(0, 51, 0));
		   _dict.Add(CommonNamedColor.DarkTeal, FromRGB255(0, 51, 102));
			_dict.Add(CommonNamedColor.DarkBlue, FromRGB255(0, 0, 128));
			_dict.Add(CommonNamedColor.Indigo, FromRGB255(51, 51, 153));
			_dict.Add(CommonNamedColor.Gray80, FromRGB255(51, 51, 51));

			_dict.Add(CommonNamedColor.DarkRed, FromRGB255(128, 0, 0));
			_dict.Add(CommonNamedColor.Orange, FromRGB255(255, 102, 0));
			_dict.Add(CommonNamedColor.DarkYellow, FromRGB255(128, 128, 0));
			_dict.Add(CommonNamedColor.Green, FromRGB255(0, 128, 0));
			_dict.Add(CommonNamedColor.Teal, FromRGB255(0, 128, 128));
			_dict.Add(CommonNamedColor.Blue, FromRGB255(0, 0, 255));
			_dict.Add(CommonNamedColor.BlueGray, FromRGB255(102, 102, 153));
			_dict.Add(CommonNamedColor.Gray, FromRGB255(128, 128, 128));

			_dict.Add(CommonNamedColor.Red, FromRGB255(255, 0, 0));
			_dict.Add(CommonNamedColor.LightOrange, FromRGB255(255, 153, 0));
			_dict.Add(CommonNamedColor.Lime, FromRGB255(153, 204, 0));
			_dict.Add(CommonNamedColor.SeaGreen, FromRGB255(51, 153, 102));
			_dict.Add(CommonNamedColor.Aqua, FromRGB255(51, 204, 204));
			_dict.Add(CommonNamedColor.LightBlue, FromRGB255(51, 102, 255));
			_dict.Add(CommonNamedColor.Violet, FromRGB255(128, 0, 128));
			_dict.Add(CommonNamedColor.Gray40, FromRGB255(153, 153, 153));

			_dict.Add(CommonNamedColor.Pink, FromRGB255(255, 0, 255));
			_dict.Add(CommonNamedColor.Gold, FromRGB255(255, 204, 0));
			_dict.Add(CommonNamedColor.Yellow, FromRGB255(255, 255, 0));
			_dict.Add(CommonNamedColor.BrightGreen, FromRGB255(0, 255, 0));
			_dict.Add(CommonNamedColor.Turquoise, FromRGB255(0, 255, 255));
			_dict.Add(CommonNamedColor.SkyBlue, FromRGB255(0, 204, 255));
			_dict.Add(CommonNamedColor.Plum, FromRGB255(153, 51, 102));
			_dict.Add(CommonNamedColor.Gray25, FromRGB255(192, 192, 192));

			_dict.Add(CommonNamedColor.Rose, FromRGB255(255, 153, 204));
			_dict.Add(CommonNamedColor.Tan, FromRGB255(255, 204, 153));
			_dict.Add(CommonNamedColor.LightYellow, FromRGB255(255, 255, 153));
			_dict.Add(CommonNamedColor.LightGreen, FromRGB255(204, 255, 204));
			_dict.Add(CommonNamedColor.LightTurquoise, FromRGB255(204, 255, 255));
			_dict.Add(CommonNamedColor.PaleBlue, FromRGB255(153, 204, 255));
			_dict.Add(CommonNamedColor.Lavender, FromRGB255(204, 153, 255));
			_dict.Add(CommonNamedColor.White, FromRGB255(255, 255, 255));
		}

		public void BinDeser(byte[] data)
		{
			int len = 4;
			// Exactly 16 bytes are required, four bytes per float for r, g, b and a.
			if (data.Length != len*4)
				throw new ArgumentException("data.length is incorrect");
			// Components are read at offsets 0, 4, 8 and 12 in the machine's byte order; Idx is
			// left unchanged.
			this.r = BitConverter.ToSingle(data, 0);
			this.g = BitConverter.ToSingle(data, 1*len);
			this.b = BitConverter.ToSingle(data, 2*len);
			this.a = BitConverter.ToSingle(data, 3*len);
		}

		public byte[] BinSer()
		{
			int len = 4;
			var array = new byte[len*4];
			// Writes the same layout BinDeser reads: r, g, b, a at offsets 0, 4, 8 and 12 in
			// machine byte order, with Idx not stored.
			BitConverter.GetBytes(this.r).CopyTo(array, 0);
			BitConverter.GetBytes(this.g).CopyTo(array, 1*len);
			BitConverter.GetBytes(this.b).CopyTo(array, 2*len);
			BitConverter.GetBytes(this.a).CopyTo(array, 3*len);
			return array;
		}
	}
}
