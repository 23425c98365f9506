using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace AlleVia.SMAP.Base.Cad
{
	/// <summary>
	/// The members of a CAD document (configurations, iPart members, Content Center rows), each with
	/// its name, its file and its property values. The wizard lists them with a check box each.
	/// </summary>
	public class DocumentMembers
	{
		public class MemberProperty
		{
			public string Name;
			public string Value;
		}

		public class Member
		{
			public string Name;
			public string Path;
			public Dictionary<string, MemberProperty> PropertiesDictionary = new Dictionary<string, MemberProperty>();
		}

		private readonly List<Member> members;

		/// <summary>The document the members belong to.</summary>
		public string Path;

		public DocumentMembers(string path)
		{
			Path = path;
			members = new List<Member>();
		}

		public DocumentMembers(DocumentMembers source)
		{
			Path = source.Path;
			members = new List<Member>(source.members);
		}

		public int Count => members.Count;

		public Member this[int index] => members[index];

		public void RemoveAt(int index) => members.RemoveAt(index);

		public void Add(string name, string path, string[] propNames, string[] values)
		{
			var m = new Member { Name = name, Path = path };
			for (int i = 0; i < propNames.Length; i++)
				m.PropertiesDictionary[propNames[i]] = new MemberProperty { Name = propNames[i], Value = i < values.Length ? values[i] : "" };
			members.Add(m);
		}

		public string[] GetAllPropertyNames() => members.SelectMany(m => m.PropertiesDictionary.Keys).Distinct().ToArray();

		/// <summary>A check column (all checked), the name, then one column per property.</summary>
		public DataTable ToDataTable()
		{
			var t = new DataTable("Members");
			t.Columns.Add("Checked", typeof(bool));
			t.Columns.Add("Name", typeof(string));
			string[] names = GetAllPropertyNames();
			foreach (string n in names)
				if (!t.Columns.Contains(n))
					t.Columns.Add(n, typeof(string));
			foreach (Member m in members)
			{
				DataRow r = t.NewRow();
				r[0] = true;
				r[1] = m.Name;
				foreach (MemberProperty p in m.PropertiesDictionary.Values)
					if (t.Columns.Contains(p.Name) && t.Columns[p.Name].Ordinal > 1)
						r[p.Name] = p.Value;
				t.Rows.Add(r);
			}
			return t;
		}
	}
}
