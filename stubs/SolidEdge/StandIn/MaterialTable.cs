// Stand-in for Solid Edge's material table (Framework MatTable). Each *.mtl file of the stand-in's
// Preferences\Materials folder is a library: one material a line, "name<TAB>face style<TAB>density<TAB>description".
// Applying a material records its name in the document.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    public class MaterialTable : MatTable
    {
        private static string Folder { get { return Install.Folder(@"Preferences\Materials"); } }

        private static string[] LibraryFiles()
        {
            string local = DocumentFile.LocalPath(Folder);
            return Directory.Exists(local) ? Directory.GetFiles(local, "*.mtl").OrderBy(f => f).ToArray() : new string[0];
        }

        private static string[][] Materials(string library)
        {
            string file = LibraryFiles().FirstOrDefault(f => string.Equals(Path.GetFileNameWithoutExtension(f), Path.GetFileNameWithoutExtension(library), StringComparison.OrdinalIgnoreCase));
            if (file == null) throw new ArgumentException("No material library " + library);
            return File.ReadAllLines(file).Where(l => l.Trim().Length > 0).Select(l => l.Split('\t')).ToArray();
        }

        private static object Value(string[] material, MatTablePropIndex index)
        {
            switch (index)
            {
                case MatTablePropIndex.seMatFaceStyle: return material.ElementAtOrDefault(1) ?? "";
                case MatTablePropIndex.seMatDensity: return double.Parse(material.ElementAtOrDefault(2) ?? "0", CultureInfo.InvariantCulture);
                // Every index other than face style and density gives the description field,
                // unlike Solid Edge, whose table returns the property that the index names.
                default: return material.ElementAtOrDefault(3) ?? "";
            }
        }

        public void GetMaterialsFolderPath(out string bstrMtlFolderPath) { bstrMtlFolderPath = Folder; }

        public void GetMaterialList(out int plNumMaterials, out object listOfMaterials)
        {
            string[] names = LibraryFiles().SelectMany(f => Materials(f).Select(m => m[0])).ToArray();
            plNumMaterials = names.Length;
            listOfMaterials = names;
        }

        public void GetMaterialListFromLibrary(string Library, out int Count, out object Materials)
        {
            object[] names = MaterialTable.Materials(Library).Select(m => (object)m[0]).ToArray();
            Count = names.Length;
            Materials = names;
        }

        public void GetMaterialLibraryList(out object Libraries, out int Count)
        {
            object[] names = LibraryFiles().Select(f => (object)Path.GetFileNameWithoutExtension(f)).ToArray();
            Libraries = names;
            Count = names.Length;
        }

        public void GetMaterialLibraryFileList(ref object Libraries, ref int Count)
        {
            object[] files = LibraryFiles().Select(f => (object)f).ToArray();
            Libraries = files;
            Count = files.Length;
        }

        /// <summary>The stand-in keeps no favourites.</summary>
        public void GetFavoriteMaterialList(out object Materials, out object Libraries, out int Count)
        {
            Materials = new object[0];
            Libraries = new object[0];
            Count = 0;
        }

        public void GetMaterialPropValueFromLibrary(string Material, string Library, MatTablePropIndex Index, ref object Value)
        {
            string[] m = Materials(Library).FirstOrDefault(x => x[0] == Material);
            if (m == null) throw new ArgumentException("No material " + Material + " in " + Library);
            Value = MaterialTable.Value(m, Index);
        }

        public void GetMatPropValue(string Material, MatTablePropIndex Index, ref object Value)
        {
            string[] m = LibraryFiles().SelectMany(Materials).FirstOrDefault(x => x[0] == Material);
            if (m == null) throw new ArgumentException("No material " + Material);
            Value = MaterialTable.Value(m, Index);
        }

        public void ApplyMaterial(object Document, string Material) { ((Document)Document).Data.Material = Material; }

        public void ApplyMaterialToDoc(object Document, string Material, string Library)
        {
            if (!Materials(Library).Any(m => m[0] == Material)) throw new ArgumentException("No material " + Material + " in " + Library);
            ApplyMaterial(Document, Material);
        }

        public void ApplyMaterialToFile(string File, string Material, string Library)
        {
            // Library is never read, and the material is not checked against it as
            // ApplyMaterialToDoc does, whereas Solid Edge takes the material from the named
            // library.
            DocumentFile data = DocumentFile.Load(File);
            data.Material = Material;
            data.Save(File);
        }
    }
}
