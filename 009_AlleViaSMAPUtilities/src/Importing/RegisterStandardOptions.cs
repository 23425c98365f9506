using System.IO;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Utilities.Importing
{
	/// <summary>
	/// How far a registration of standard parts got: ProgressPosition, the 1-based index of the
	/// last path registered, is kept in a file of the working folder (or the temporary folder), so
	/// that a stopped run can start again behind it as Import_STD's startIndex. DeleteDefaultFiles
	/// removes the file once a run went through.
	/// </summary>
	public static class RegisterStandardOptions
	{
		private static string PositionFile => Path.Combine(string.IsNullOrEmpty(Settings.WorkingFolder) ? Path.GetTempPath() : Settings.WorkingFolder, "RegisterStandard.pos");

		public static int ProgressPosition
		{
			get { return File.Exists(PositionFile) ? int.Parse(File.ReadAllText(PositionFile)) : 0; }
			set { File.WriteAllText(PositionFile, value.ToString()); }
		}

		public static void DeleteDefaultFiles()
		{
			File.Delete(PositionFile);
		}
	}
}
