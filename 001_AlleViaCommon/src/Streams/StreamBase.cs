using System;
using System.Data;
using System.IO;
using OpenMcdf;

namespace AlleVia.Common.Streams
{
	/// <summary>
	/// One set of parts data kept as a named stream in the structured storage (OLE compound file) of a
	/// part file. The stream holds the rows of a DataSet as XML.
	/// </summary>
	public abstract class StreamBase : IDisposable
	{
		protected abstract string StreamName { get; }

		protected abstract DataSet Data { get; }

		public bool HasStream(string path) => HasStream(path, StreamName);

		/// <summary>Reads the stream of the file; a file without it throws StreamReadException.</summary>
		public virtual void Read(string path, bool bQuiet = false)
		{
			Data.Clear();
			Load(Data, ReadStream(path, StreamName));
		}

		public virtual void Write(string path) => WriteStream(path, StreamName, Save(Data));

		public void Dispose() => Data.Dispose();

		/// <summary>Fills the data set from the XML rows of a stream.</summary>
		internal static void Load(DataSet ds, byte[] data)
		{
			using (var s = new MemoryStream(data)) ds.ReadXml(s, XmlReadMode.IgnoreSchema);
		}

		internal static byte[] Save(DataSet ds)
		{
			using (var s = new MemoryStream())
			{
				ds.WriteXml(s, XmlWriteMode.IgnoreSchema);
				return s.ToArray();
			}
		}

		internal static bool HasStream(string path, string name)
		{
			try
			{
				using (var root = RootStorage.OpenRead(path))
					return root.ContainsEntry(name);
			}
			catch (Exception)
			{
				return false;
			}
		}

		internal static byte[] ReadStream(string path, string name)
		{
			try
			{
				using (var root = RootStorage.OpenRead(path))
				using (var s = root.OpenStream(name))
				{
					var b = new byte[s.Length];
					int n = 0;
					while (n < b.Length) n += s.Read(b, n, b.Length - n);
					return b;
				}
			}
			catch (Exception e)
			{
				throw new StreamReadException(path + ": " + name, e);
			}
		}

		/// <summary>Replaces the stream; a missing file is created as a compound file.</summary>
		internal static void WriteStream(string path, string name, byte[] data)
		{
			using (var root = File.Exists(path) ? RootStorage.Open(path, FileMode.Open) : RootStorage.Create(path))
			{
				if (root.ContainsEntry(name)) root.Delete(name);
				using (var s = root.CreateStream(name))
					s.Write(data, 0, data.Length);
			}
		}

		internal static void RemoveStream(string path, string name)
		{
			using (var root = RootStorage.Open(path, FileMode.Open))
				if (root.ContainsEntry(name)) root.Delete(name);
		}
	}
}
