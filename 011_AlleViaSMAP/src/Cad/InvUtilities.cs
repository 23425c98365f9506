using System;
using System.IO;
using Microsoft.VisualBasic;

namespace AlleVia.SMAP.Base.Cad
{
	/// <summary>
	/// Inventor for the wizard: the running program, the members of iPart factories and the parts of
	/// Content Center families.
	/// </summary>
	public static class InvUtilities
	{
		private static global::Inventor.Application app;

		/// <summary>The Inventor session, started on first use.</summary>
		public static global::Inventor.Application Instance()
		{
			if (app == null)
				app = (global::Inventor.Application)Interaction.CreateObject("Inventor.Application");
			return app;
		}

		public static void CloseInstance()
		{
			app = null;
		}

		/// <summary>Heading, data type and unit of a column of a Content Center family.</summary>
		public class ColumnInfo
		{
			public readonly string Heading;
			public readonly string DataType;
			public readonly string Units;

			public ColumnInfo(string heading, string dataType, string units)
			{
				Heading = heading;
				DataType = dataType;
				Units = units;
			}
		}

		/// <summary>The members of an iPart factory, each with the values of the factory's table.</summary>
		public class PartDocumentInfo : DocumentMembers
		{
			public PartDocumentInfo(string path) : base(path)
			{
			}

			public PartDocumentInfo(PartDocumentInfo source) : base(source)
			{
			}
		}

		/// <summary>Reads the table of the iPart factory at path; a part that is no factory throws.</summary>
		public static PartDocumentInfo GetIPartDocumentInfo(string path)
		{
			var doc = Instance().Documents.Open(path, false);
			try
			{
				var factory = doc.ComponentDefinition.iPartFactory;
				if (factory == null)
					throw new InvalidOperationException(path);
				var heads = new string[factory.TableColumns.Count];
				for (int c = 1; c <= heads.Length; c++)
					heads[c - 1] = factory.TableColumns[c].Heading;
				var info = new PartDocumentInfo(path);
				foreach (global::Inventor.iPartTableRow row in factory.TableRows)
				{
					var vals = new string[heads.Length];
					for (int c = 1; c <= heads.Length; c++)
						vals[c - 1] = row[c].Value;
					info.Add(row.MemberName, path, heads, vals);
				}
				return info;
			}
			finally
			{
				doc.Close(true);
			}
		}

		/// <summary>Turns the copy of an iPart factory at npath into the member of that name.</summary>
		public static void GenerateIPartMember(string npath, string memberName)
		{
			string member = null;
			var doc = Instance().Documents.Open(npath, false);
			try
			{
				var factory = doc.ComponentDefinition.iPartFactory;
				foreach (global::Inventor.iPartTableRow row in factory.TableRows)
					if (row.MemberName == memberName)
						member = factory.CreateMember(row);
			}
			finally
			{
				doc.Close(true);
			}
			if (member == null)
				throw new ArgumentException(memberName);
			File.Copy(member, npath, true);
		}

		/// <summary>Makes the part of row index (1-based) of a Content Center family; returns its file.</summary>
		public static string GetPartFromContentCenter(int index, global::Inventor.ContentFamily family)
		{
			return family.CreateMember(family.TableRows[index]);
		}
	}
}
