/*
 * Builds lookup tables on first use that link named colors, their localized display names and
 * color values, then uses them to turn colors into text and back. Every public member calls Load
 * first, directly or through the GetName overload. Parse tries a localized name with an optional
 * "[NN%]" alpha suffix, then an integer ARGB value, then semicolon-separated bytes. GetName works
 * the other way, using a stored index, then a lookup of the opaque color, then a generic text
 * form. The editor methods share one fixed palette order, addressed by position.
 */
using System;

namespace AlleVia.Common.Controls
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Linq;

    public static class CommonColorsHelper
    {
        /// <summary>
        /// Maps each color value to its named color, built by inverting CommonColor.Colors;
        /// Dictionary.Add throws if two names share one value.
        /// </summary>
        private static Dictionary<CommonColor, CommonNamedColor> _Cols;
        /// <summary>
        /// Localized display name for every CommonNamedColor value, read from the
        /// "AlleVia.Common.Base" resource section under the key "c_" plus the enum name.
        /// </summary>
        private static Dictionary<CommonNamedColor, String> _names;
        /// <summary>
        /// Maps localized name to color, but only for named colors that have an entry in
        /// CommonColor.Colors.
        /// </summary>
        private static Dictionary<string, CommonColor> _namesKey;
        /// <summary>
        /// Palette order shown by the editor; the position in this list is the index used by
        /// EditorGetName and GetColor.
        /// </summary>
        private static List<CommonNamedColor> _editList;

        private static void Load()
        {
            // A non-null _names marks the tables as already built, so Load runs its work only
            // once.
            if (_names != null)
                return;
            _names = new Dictionary<CommonNamedColor, string>();
            _editList = new List<CommonNamedColor>();

            _Cols = new Dictionary<CommonColor, CommonNamedColor>();

            foreach (var cm in CommonColor.Colors)
            {
                _Cols.Add(cm.Value, cm.Key);
            }

            foreach (CommonNamedColor cm in Enum.GetValues(typeof(CommonNamedColor)))
                _names.Add(cm, Singleton<LRS>.Instance["AlleVia.Common.Base", "c_" + cm.ToString(), "c_" + cm.ToString()]);
            
            // Adds 40 entries: index 0 is Black and index 39 is White.
            _editList.Add(CommonNamedColor.Black);
            _editList.Add(CommonNamedColor.Brown);
            _editList.Add(CommonNamedColor.OliveGreen);
            _editList.Add(CommonNamedColor.DarkGreen);
            _editList.Add(CommonNamedColor.DarkTeal);
            _editList.Add(CommonNamedColor.DarkBlue);
            _editList.Add(CommonNamedColor.Indigo);
            _editList.Add(CommonNamedColor.Gray80);
            _editList.Add(CommonNamedColor.DarkRed);
            _editList.Add(CommonNamedColor.Orange);
            _editList.Add(CommonNamedColor.DarkYellow);
            _editList.Add(CommonNamedColor.Green);
            _editList.Add(CommonNamedColor.Teal);
            _editList.Add(CommonNamedColor.Blue);
            _editList.Add(CommonNamedColor.BlueGray);
            _editList.Add(CommonNamedColor.Gray);
            _editList.Add(CommonNamedColor.Red);
            _editList.Add(CommonNamedColor.LightOrange);
            _editList.Add(CommonNamedColor.Lime);
            _editList.Add(CommonNamedColor.SeaGreen);
            _editList.Add(CommonNamedColor.Aqua);
            _editList.Add(CommonNamedColor.LightBlue);
            _editList.Add(CommonNamedColor.Violet);
            _editList.Add(CommonNamedColor.Gray40);
            _editList.Add(CommonNamedColor.Pink);
            _editList.Add(CommonNamedColor.Gold);
            _editList.Add(CommonNamedColor.Yellow);
            _editList.Add(CommonNamedColor.BrightGreen);
            _editList.Add(CommonNamedColor.Turquoise);
            _editList.Add(CommonNamedColor.SkyBlue);
            _editList.Add(CommonNamedColor.Plum);
            _editList.Add(CommonNamedColor.Gray25);
            _editList.Add(CommonNamedColor.Rose);
            _editList.Add(CommonNamedColor.Tan);
            _editList.Add(CommonNamedColor.LightYellow);
            _editList.Add(CommonNamedColor.LightGreen);
            _editList.Add(CommonNamedColor.LightTurquoise);
            _editList.Add(CommonNamedColor.PaleBlue);
            _editList.Add(CommonNamedColor.Lavender);
            _editList.Add(CommonNamedColor.White);

            _namesKey = new Dictionary<string, CommonColor>();

            // Names whose enum has no color are skipped; if two enums share one localized string,
            // the later one overwrites the earlier.
            foreach (var pair in _names)
            {
                if (CommonColor.Colors.ContainsKey(pair.Key))
                    _namesKey[pair.Value] = CommonColor.Colors[pair.Key];
            }
        }

        public static List<CommonNamedColor> EditorGetColors()
        {
            Load();
            return _editList;
        }

        public static Dictionary<CommonColor, CommonNamedColor> EditorGetEnums()
        {
            Load();
            return _Cols;
        }

        public static string EditorGetName(int index)
        {
            Load();
            // Any index outside 0 to 39 gives an empty string instead of throwing.
            if (index > -1 && index < _editList.Count)
                return _names[_editList[index]];
            return "";
        }
        public static CommonColor GetColor(int index)
        {
            Load();
            // Any index outside the palette gives CommonColor.Zero.
            if (index > -1 && index < _editList.Count)
                return CommonColor.Colors[_editList[index]];
            return CommonColor.Zero;
        }


        public static Dictionary<string, CommonColor> GetNames()
        {
            Load();
            return _namesKey;
        }

        /// <summary> 
        /// Parse a color 
        /// valid values are named color (english brown, brun, gelb) 
        /// integer value (as returned by FromArgb()) 
        /// Named color alpha values can be speciifed like this : Blanc [33%] or Lilas [99.3%] 
        /// </summary> 
        /// <param name="s">string to parse</param> 
        /// <returns>CommonColor or invalid</returns> 
        public static CommonColor Parse(string s)
        {
            Load();
            // A null s throws here, because Trim is called on it.
            s = s.Trim();

            //evaluate the alpha value 
            float alpha = -1;
            if (s.EndsWith("%]") && s.Contains("["))
            {
                var pos = s.LastIndexOf('[');
                // For "Blanc [33%]", pos is 6 and the length is 11 - 6 - 3 = 2, so avalue is "33"
                // and s becomes "Blanc".
                var avalue = s.Substring(pos + 1, s.Length - pos - 3);
                try
                {
                    // float.Parse follows the current culture; on failure alpha stays -1 and s
                    // keeps its suffix, so the name match below will not find it.
                    alpha = float.Parse(avalue);
                    s = s.Substring(0, pos).Trim();
                }
                catch (Exception)
                {

                }

            }

            foreach (var pair in _names) // try the named colors first 
            {
                // Case-insensitive match against the localized names; the percentage is stored as
                // a fraction, so 33 becomes 0.33.
                if (pair.Value.ToUpperInvariant() == s.ToUpperInvariant() && CommonColor.Colors.ContainsKey(pair.Key))
                {
                    var n = CommonColor.Colors[pair.Key];
                    if (alpha > -1)
                        n.A = alpha / 100;
                    return n;
                }
            }

            try
            {
                // try ARGB integer representation 
                var n = Convert.ToInt32(s);
                return new CommonColor(Color.FromArgb(n));
            }
            catch (Exception)
            {

            }
            try
            {
                // try rrr;ggg;bbb;aaa 
                var fields = s.Trim(new char[] { '[', ']', '<', '>', '(', ')' }).Split(new char[] { ';' });
                return new CommonColor(
                    byte.Parse(fields[0]), byte.Parse(fields[1]), byte.Parse(fields[2]), byte.Parse(fields[3])
                    );
            }
            catch (Exception)
            {
                return CommonColor.Invalid;
            }
        }

        /// <summary> 
        /// Get the proper name of a color, named color returned are localized 
        /// </summary> 
        /// <param name="c">CommonColor</param> 
        /// <returns>Name of the color</returns> 
        public static string GetName(CommonColor c)
        {
            return GetName(c, false);
        }



        /// <summary> 
        /// Get the proper name of a color, named color returned are localized 
        /// </summary> 
        /// <param name="c">CommonColor</param> 
        /// <param name="htmldisplay">use html display</param> 
        /// <returns>Name of the color</returns> 
        public static string GetName(CommonColor c, bool htmldisplay)
        {
            string cn = "";

            Load();

            // Invalid colors get the localized Invalid name.
            if (!c.IsValid())
                return _names[CommonNamedColor.Invalid];
            else
            {
                //check if idx value is positionned, if so, we know the color type 
                if (c.Idx > 0)
                    cn = _names[(CommonNamedColor)(c.Idx - 1)];
                else
                {
                    //idx not set, look for it 
                    var co = new CommonColor(c);
                    // Alpha is forced to 1 so a translucent named color still matches its opaque
                    // entry in _Cols.
                    co.A = 1f;
                    if (_Cols.ContainsKey(co))
                    {
                        // Records the found index on c, then returns straight away with the
                        // percentage added, e.g. A = 0.333 gives "Name [33%]".
                        c.Idx = (int)(_Cols[co]) + 1;
                        cn = _names[(CommonNamedColor)(c.Idx - 1)];
                        if (c.A < 1)
                            cn = string.Format("{0} [{1}%]", cn, Math.Round(c.A * 100d));
                        return cn;
                    }
                }
                // Adds the percentage on the path where Idx was already set.
                if (c.A < 1 && cn != "")
                    cn = string.Format("{0} [{1}%]", cn, Math.Round(c.A * 100d));

                if (cn != "")
                    return cn;
                else
                {
                    // Colors with no name fall back to the HTML form or the color's own text form.
                    if (htmldisplay)
                        return ColorTranslator.ToHtml((Color)c);
                    else
                        return c.ToString(true);
                }
            }
        }
    }
}
