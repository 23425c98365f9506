using System;
using System.Linq;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>
	/// Query by property values: one clause per property of the chosen categories (use, comparator
	/// such as "=" or "&lt;=", value). Search announces the new filter (FilterChanged, PropertyTerm).
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public class QueryBuilder : AlleVia.SMAP.Controls.Visibility.UserControl
	{
		internal QueryReport_NEW qrReport = new QueryReport_NEW();
		internal EditPropertyGrid epgTerm = new EditPropertyGrid { Dock = DockStyle.Fill, ValueColumn = "StrVal" };
		internal PriorityCombo pcPriority = new PriorityCombo { Dock = DockStyle.Top, DropDownStyle = ComboBoxStyle.DropDownList };
		protected AlleVia.Common.UserInterfaces.Controls.ButtonC btnSearch = new AlleVia.Common.UserInterfaces.Controls.ButtonC { Dock = DockStyle.Bottom, Name = "btnSearch" };

		public event EventHandler FilterChanged;

		public QueryBuilder()
		{
			btnSearch.Text = LocalLRS.GetStr("strSearch", "Search");
			Controls.Add(epgTerm);
			Controls.Add(pcPriority);
			Controls.Add(btnSearch);
			qrReport.EndLoadData += (s, e) => InitClauses();
			btnSearch.Click += (s, e) => FilterChanged?.Invoke(this, e);
		}

		public FilterTerm PropertyTerm => qrReport.CreateFilterTerm(true);

		/// <summary>Gives the query one term and every property a clause, unused until the user ticks it.</summary>
		protected void InitClauses()
		{
			ReportQuerySet ds = qrReport.DataSet;
			ReportQuerySet.TermRow term = ds.Term.Count > 0 ? ds.Term[0] : ds.Term.AddTermRow(false);
			foreach (ReportQuerySet.PropRow prop in ds.Prop)
				if (!term.GetClauseRows().Any(c => c.PropRow == prop))
					ds.Clause.AddClauseRow(term, prop, false, "=", "");
			epgTerm.DataSource = ds.Clause;
		}
	}
}
