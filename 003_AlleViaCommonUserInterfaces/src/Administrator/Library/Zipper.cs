using System;
using System.IO;
using System.Text.RegularExpressions;
using Ionic.Zip;

namespace AlleVia.Common.UserInterfaces.Administrator.Library
{
	/// <summary>
	/// Extracts the entries of a (password-protected) ZIP archive that match FilesToProcess into
	/// UnzipToFolder. Unzip returns 0 on success or one of the result codes below; reading the
	/// archive is left to DotNetZip.
	/// </summary>
	public class Zipper
	{
		public const int Success = 0;
		public const int ZipFileNotFound = 1;
		public const int NothingToDo = 2;
		public const int BadPassword = 3;
		public const int BadZipFile = 4;
		public const int CannotWrite = 5;

		public string ZipFilename { get; set; }
		/// <summary>
		/// A file name or a wildcard pattern (* and ?); without a folder part it is matched against
		/// the entries' file names only.
		/// </summary>
		public string FilesToProcess { get; set; }
		public string UnzipToFolder { get; set; }
		public string EncryptionPassword { get; set; }
		/// <summary>
		/// False extracts every entry straight into UnzipToFolder, dropping its folders.
		/// </summary>
		public bool PreservePaths { get; set; }

		public int Unzip()
		{
			if (!File.Exists(ZipFilename)) return ZipFileNotFound;
			string pattern = FilesToProcess == "*.*" ? "*" : FilesToProcess ?? "*";
			Regex match = new Regex("^" + Regex.Escape(pattern.Replace('\\', '/')).Replace("\\*", ".*").Replace("\\?", ".") + "$", RegexOptions.IgnoreCase);
			int extracted = 0;
			try
			{
				using (ZipFile zip = ZipFile.Read(ZipFilename))
				{
					foreach (ZipEntry entry in zip)
					{
						string name = entry.FileName.Replace('\\', '/');
						if (entry.IsDirectory || !match.IsMatch(pattern.Contains("/") ? name : Path.GetFileName(name))) continue;
						string target = Path.Combine(UnzipToFolder, PreservePaths ? name : Path.GetFileName(name));
						Directory.CreateDirectory(Path.GetDirectoryName(target));
						try
						{
							using (FileStream output = File.Create(target))
							{
								entry.ExtractWithPassword(output, EncryptionPassword);
							}
						}
						// ZipCrypto tests a password by one byte, so a wrong one gets past that 1 time in 256 and
						// then fails on the data.
						catch (Exception e) when (e is BadPasswordException || (e is Ionic.Zlib.ZlibException || e is BadCrcException) && entry.UsesEncryption)
						{
							File.Delete(target);
							return BadPassword;
						}
						extracted++;
					}
				}
			}
			catch (ZipException)
			{
				return BadZipFile;
			}
			catch (IOException)
			{
				return CannotWrite;
			}
			catch (UnauthorizedAccessException)
			{
				return CannotWrite;
			}
			return extracted == 0 ? NothingToDo : Success;
		}

		/// <summary>
		/// Describes a result of Unzip; ValueType 0 is the only kind of value Unzip returns.
		/// </summary>
		public string GetErrorDescription(int ValueType, int Value)
		{
			switch (Value)
			{
				case Success: return "Success";
				case ZipFileNotFound: return "The zip file was not found";
				case NothingToDo: return "No file in the zip file matches " + FilesToProcess;
				case BadPassword: return "Wrong password";
				case BadZipFile: return "The zip file is damaged or not a zip file";
				case CannotWrite: return "Cannot write to " + UnzipToFolder;
				default: return Value.ToString();
			}
		}
	}
}
