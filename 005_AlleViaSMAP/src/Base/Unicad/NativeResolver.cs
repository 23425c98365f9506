using System;
using System.IO;
using System.Reflection;

namespace AlleVia.SMAP.Base.Unicad
{
	/// <summary>
	/// Finds the CAD-specific libraries that the program does not find by itself: an assembly the
	/// runtime asks for is loaded from this library's folder, or from its x64/x86 subfolder for the
	/// running process. Disposing stops the search.
	/// </summary>
	public class NativeResolver : IDisposable
	{
		private readonly string xFolder = Path.GetDirectoryName(typeof(NativeResolver).Assembly.Location);

		public NativeResolver()
		{
			AppDomain.CurrentDomain.AssemblyResolve += Resolve;
		}

		private Assembly Resolve(object sender, ResolveEventArgs args)
		{
			string sFile = new AssemblyName(args.Name).Name + ".dll";
			foreach (string sFolder in new[] { xFolder, Path.Combine(xFolder, Environment.Is64BitProcess ? "x64" : "x86") })
			{
				string sPath = Path.Combine(sFolder, sFile);
				if (File.Exists(sPath))
					return Assembly.LoadFrom(sPath);
			}
			return null;
		}

		public void Dispose()
		{
			AppDomain.CurrentDomain.AssemblyResolve -= Resolve;
		}
	}
}
