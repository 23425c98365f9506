using Microsoft.VisualBasic;
using System;

namespace AlleVia.SMAP.Document
{

    /// <summary>
     /// Class responsible for the generation of names of generated parts, which are not yet present in the database.
    /// </summary>
    public class FileGener
    {
       /// <summary>
       /// Lower-case alphabet that Resolve steps through when a wildcard position holds a
       /// lower-case letter; the case of the current character decides which alphabet is used.
       /// </summary>
       const string MC = "abcdefghijklmnopqrstuvwxyz";
       /// <summary>
       /// Upper-case alphabet for Resolve; after Z the position wraps to A and carries into the
       /// next wildcard on the left.
       /// </summary>
       const string VC = "ABCDEFGHIJKLMNOPQRSTUVWXYZ";
       /// <summary>
       /// Digit alphabet for Resolve; after 9 the position wraps to 0 and carries, so "09" with
       /// template "??" becomes "10".
       /// </summary>
       const string NC = "0123456789";
       
       /// <summary>
        /// exception thrown when leaving the allowed range of names to be generated.
       /// </summary>
       public class GeneratorOverflowException : AlleVia.Common.MultiLangException {}
       
        /// <summary>
        /// Exception which may occur within the methods which search for a generated name (e.g. GetFileName and GetFileNameDB).
        /// </summary>
       public class GeneratorNoFilenameException : AlleVia.Common.MultiLangException {}

        /// <summary>
        /// Wildcard character in the meaning of Visual Basic.
        /// </summary>
        private static char WildC = '?';
        /// <summary>
        /// Static setting shared by every caller of Test_Template and Resolve; changing it changes
        /// which template characters count as wildcards for all later calls.
        /// </summary>
        public static char WildCharacter {
            get{return WildC; }
            set{WildC = value;}
        }
        /// <summary>
        ///  The function tests if the value of the InitialValue met requirements of the template during generating. InitialValue (or value generated from it) may occur in database (eg. actual variant has not yet generated or part is being modified), but must not conflict with the template. This method is basis for GetFileName, GetFileNameDB. For instance to compare a template property "ABCD????" value "ABCD0001" method will return True, "ABCD000" or "ACCD0001" returns false.
        ///  </summary>
        ///  <param name="Template"></param> 
        ///  <param name="Value"></param> 
        public static bool Test_Template(string Template, string Value)
        {

            //Initial adjustment
            int i = 0;
            // Both strings are upper-cased so that fixed template characters match regardless of
            // case; wildcard positions are only checked to be letters or digits.
            Template = Strings.UCase(Template);
            Value = Strings.UCase(Value);


            //Test the Length
            if (Strings.Len(Template) != Strings.Len(Value))
            {
                // Resolve indexes Template and Value by the same position, so a length mismatch is
                // rejected here, before any indexing.
                return false;
            }
            {//test string
                i = 0;
                for (; i <= Strings.Len(Template) - 1; i++)
                {
                    // A fixed position must hold exactly the template character, e.g. "ACCD0001"
                    // fails against "ABCD????" at position 1.
                    if ((Template[i] != WildC) && (Template[i] != Value[i]))
                    {
                        return false;
                    }
                    // A wildcard position must hold a letter or digit, because Resolve can only
                    // step through the three alphabets and throws on anything else.
                    if ((Template[i] == WildC) && (!(char.IsLetterOrDigit(Value[i]))))
                    {
                        return false;
                    }
                }
            }
            return true;
        }
                
       /// <summary>
        /// Generates a name for which no file exists in the folder.
       /// </summary>
       /// <param name="Template"></param>
       /// <param name="InitValue"></param>
        /// <returns>Returns empty string if InitValue does not meet the template, otherwise the first value proposed by Resolve for which no file exists.</returns>
        public static string GetFileName(string Template, string InitValue, string GUIDprop, string PropertyName, string Folder, bool bUseFolderOn1level)
        {
            string s = null;
            string Val = null;

            // Trimming happens before the template test, so padded input is compared by its
            // visible characters only.
            Template = Template.Trim();
            InitValue = InitValue.Trim();

            if (!Test_Template(Template, InitValue))
            {
                return "";
            }

            // The largest stored name for this property is taken as the start; "#" or a value of
            // the wrong length means no usable entry, so the caller's InitValue is used.
            s = AlleVia.SMAP.Base.DB.DBDoc.Gener_Get_MaxName_byProp(Template, GUIDprop, PropertyName);
            if (s == "#" | s.Length != Template.Length)
            {
                s = InitValue;
            }

            // Resolve always advances at least once, so the starting value itself is never
            // returned; e.g. a maximum of "ABCD0007" yields "ABCD0008".
            Val = Resolve(Template, s);


            // Each candidate is advanced until no file with that base name and any extension
            // exists in the folder; running past the last value ends in
            // GeneratorOverflowException.
            while (AlleVia.SMAP.Base.FileServer.GetFiles(Folder, Val + ".*", bUseFolderOn1level).Length != 0)
            {
                if (Template.IndexOf(WildC) < 0) throw new GeneratorNoFilenameException();
                Val = Resolve(Template, Val);
            }
            return Val;
        }

        /// <summary>
        /// Generate file name from database.
        /// </summary>
        public static string GetFileNameDB(string Template, string InitValue)
        {
            string s = null;
            Template = Template.Trim();
            InitValue = InitValue.Trim();

            if (!Test_Template(Template, InitValue))
            {
                return "";
            }

            // The maximum is looked up by template and initial value; the same "#" and length
            // rules as in GetFileName decide whether it is used.
            s = AlleVia.SMAP.Base.DB.DBDoc.Gener_Get_MaxName(Template, InitValue);
            if (s == "#" | s.Length != Template.Length)
            {
                s = InitValue;
            }
          
            // No file-system check is made here; uniqueness rests only on the value being one step
            // past the stored maximum.
            return Resolve(Template, s);
        }
        /// <summary>
        /// Generates file name according to database as in SMAP2D v.12.
        /// </summary>
        public static string GetFileNameDB(string Template, string InitValue, string GUIDprop, string PropertyName)
        {
            string s = null;


            Template = Template.Trim();
            InitValue = InitValue.Trim();

            if (!Test_Template(Template, InitValue))
            {
                return "";
            }

            s = AlleVia.SMAP.Base.DB.DBDoc.Gener_Get_MaxName_byProp(Template, GUIDprop, PropertyName);
            // "#" or a length different from the template means the lookup gave no usable name, so
            // numbering restarts from InitValue.
            if (s == "#" | s.Length != Template.Length)
            {
                s = InitValue;
            }


            return Resolve(Template, s);
        }


        /// <summary>
        /// method used in catalogs.
        /// </summary>
        public static string GetFileNameFolder(string Template, string InitValue, string Folder, bool bUseFolderOn1level)
        {
            string s = null;
            string Val = null;

            Template = Template.Trim();
            InitValue = InitValue.Trim();

            if (!Test_Template(Template, InitValue))
            {
                return "";
            }

            // Only the folder is consulted, not the database, so the search always starts one step
            // after InitValue.
            s = InitValue;

            Val = Resolve(Template, s);

            while (AlleVia.SMAP.Base.FileServer.GetFiles(Folder, Val + ".*", bUseFolderOn1level).Length != 0)
            {
                if (Template.IndexOf(WildC) < 0) throw new GeneratorNoFilenameException();
                Val = Resolve(Template, Val);
            }
            return Val;

        }



        /// <summary>
        /// Instance method that checks every folder and a list of forbidden names; a candidate is
        /// returned only when it is free in all of them.
        /// </summary>
        public string GetFilename(string Template, string initValue, bool bUseFolderOn1Level, System.Collections.Specialized.StringCollection cllFolders, System.Collections.Specialized.StringCollection cllProhibitNames)
        {

            string s = null;
            string Val = null;

            Template = Template.Trim();
            initValue = initValue.Trim();

            if (!Test_Template(Template, initValue))
            {
                return "";
            }

            s = initValue;

            Val = Resolve(Template, s);

            // bEx stays true only when no folder has a matching file and the name is not
            // forbidden.
            bool bEx = false;
            while (true)
            {
                bEx = true;
                foreach (string sFolder in cllFolders)
                {
                    // The forbidden list is compared with the upper-cased candidate, so its
                    // entries must be stored in upper case to match; with an empty folder list
                    // nothing is checked and the first candidate is returned.
                    if (AlleVia.SMAP.Base.FileServer.GetFiles(sFolder, Val + ".*", bUseFolderOn1Level).Length != 0 || cllProhibitNames.Contains(Strings.UCase(Val)))
                    {
                        bEx = false;
                        break;
                    }
                }
                if (bEx)
                {
                    return Val;
                }
                if (Template.IndexOf(WildC) < 0) throw new GeneratorNoFilenameException();
                // The loop ends by returning a free name or by GeneratorOverflowException from
                // Resolve once all values are used.
                Val = Resolve(Template, Val);
            }

        }

       private readonly Microsoft.VisualBasic.Collection c = new Microsoft.VisualBasic.Collection();


        /// <summary>
        /// Adjust InitialValue to the template. For instance Template "A??D?" InitValue "ACED4" will be adjusted to "ACED5" (the last wildcard position is increased, with carry to the previous ones).
       /// </summary>
        /// <param name="Template">Requirements</param>
        /// <param name="InitValue">Initial value for adjusting</param>
        /// <returns>Adjusted value.</returns>
        public static string Resolve(string Template, string InitValue)
        {

            char[] c = null;
            int i = 0;
            int j = 0;
            bool k = false;
            string s = null;
            // InitValue must be at least as long as Template would require; Template is indexed at
            // every position of InitValue.
            c = InitValue.ToCharArray();
            i = c.Length - 1;


            // Positions are walked from right to left, like counting up, so the rightmost wildcard
            // changes fastest.
            for (; i >= 0; i += -1)
            {
                if (Template[i] == WildC)
                {

                    // The alphabet is taken from the character already there, so a position keeps
                    // its kind; "A9" with "??" becomes "B0", not a letter in the second place.
                    if (char.IsUpper(c[i]))
                    {
                        s = VC;
                    }
                    if (char.IsNumber(c[i]))
                    {
                        s = NC;
                    }
                    if (char.IsLower(c[i]))
                    {
                        s = MC;
                    }
                    // Only letters and digits can be stepped, so other characters are rejected
                    // before s is used.
                    if (!char.IsLetterOrDigit(c[i]))
                    {
                        throw new System.Exception("SmapTool.FileGener.GetFileName : Wrong InitValue name");
                    }
                    j = s.IndexOf(c[i]);
                    // At the end of its alphabet the position wraps to the first character and the
                    // carry moves on to the next wildcard to the left.
                    if (j == Strings.Len(s) - 1)
                    {
                        k = true;
                        c[i] = s[0];
                    }
                    else
                    {
                        c[i] = s[j + 1];
                        k = false;
                        // Without a carry no further position changes, so the loop stops here.
                        break;
                    }
                }
            }
            // A carry still pending after the leftmost wildcard means every wildcard was at its
            // maximum, e.g. "ZZ" for "??", so no further name exists.
            if (k)
            {
                throw new FileGener.GeneratorOverflowException();
            }
            return string.Concat(c);
        }
    }
}
