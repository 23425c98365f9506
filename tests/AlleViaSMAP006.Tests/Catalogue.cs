using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP
{
	/// <summary>Filled with standard parts: each part file carries its parts data (category, part name) and custom properties.</summary>
	partial class Catalogue
	{
		partial void Setup()
		{
			Settings.StandardFolder = Folder;
			Settings.GUIDServer = Server;
			nameLength = 10;
		}

		/// <summary>Adds a standard part of the category; custom holds name/value pairs. Returns the category.</summary>
		public Category Part(string catPath, string partName, params string[] custom)
		{
			string path = PartFile(partName + ".par", custom);
			var si = Info(STREAM_TYPE.SINGLE_STREAM, catPath);
			si.ss.LD(Settings.DefaultLanguage).strPartName = partName;
			si.ss.SD.nPriority = 1;
			si.Write(path);
			return Synchronized(path);
		}
	}
}
