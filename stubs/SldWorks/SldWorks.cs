// Stand-in for the SolidWorks application (ProgId "SldWorks.Application") and its interface interop.sldWorks.SldWorks.
// Its program folder is SolidWorks under the user's local application data. Documents are compound files; a
// document's configurations and their custom properties are the stream "Configurations": a line of headings
// (the configuration, then the property names), then one line per configuration.
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using OpenMcdf;

namespace interop.sldWorks
{
    public interface SldWorks
    {
        bool Visible { get; set; }
        string GetExecutablePath();
        void ExitApp();
        ModelDoc2 OpenDoc6(string FileName, int Type, int Options, string Configuration, ref int Errors, ref int Warnings);
        void CloseDoc(string Name);
    }

    [ProgId("SldWorks.Application")]
    public class SldWorksClass : SldWorks
    {
        public bool Visible { get; set; }
        public string GetExecutablePath() { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SolidWorks"); }
        public void ExitApp() { }

        /// <summary>Null, with Errors 2 (file not found) or 1 (no SolidWorks document), when it cannot be opened.</summary>
        public ModelDoc2 OpenDoc6(string FileName, int Type, int Options, string Configuration, ref int Errors, ref int Warnings)
        {
            Errors = File.Exists(FileName) ? 0 : 2;
            if (Errors != 0) return null;
            try
            {
                using (var root = RootStorage.OpenRead(FileName))
                using (var s = root.OpenStream("Configurations"))
                using (var r = new StreamReader(s))
                    return new ModelDoc2(r.ReadToEnd().Split('\n').Select(l => l.TrimEnd('\r')).Where(l => l.Length > 0).Select(l => l.Split(',')).ToArray());
            }
            catch (Exception)
            {
                Errors = 1;
                return null;
            }
        }

        public void CloseDoc(string Name) { }
    }

    public class ModelDoc2
    {
        internal readonly string[][] Lines;
        internal ModelDoc2(string[][] lines) { Lines = lines; }
        public object GetConfigurationNames() { return Lines.Skip(1).Select(l => l[0]).ToArray(); }
        public ModelDocExtension Extension { get { return new ModelDocExtension(this); } }
    }

    public class ModelDocExtension
    {
        private readonly ModelDoc2 doc;
        internal ModelDocExtension(ModelDoc2 doc) { this.doc = doc; }
        public CustomPropertyManager get_CustomPropertyManager(string ConfigName) { return new CustomPropertyManager(doc.Lines[0], doc.Lines.Skip(1).First(l => l[0] == ConfigName)); }
    }

    public class CustomPropertyManager
    {
        private readonly string[] names, values;
        internal CustomPropertyManager(string[] heads, string[] line) { names = heads.Skip(1).ToArray(); values = line.Skip(1).ToArray(); }
        public object GetNames() { return names; }
        public string Get(string FieldName) { int i = Array.IndexOf(names, FieldName); return i >= 0 && i < values.Length ? values[i] : ""; }
    }
}
