using System;
using System.Windows.Forms;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using Xunit;

namespace AlleVia.SMAP.Controls.Tests
{
	public class DbTestTests
	{
		/// <summary>The database test of the selection control passes a freshly made catalogue.</summary>
		[Fact]
		public void NewCatalogueTestsAsACatalogue()
		{
			using (var c = new Catalogue())
			using (var form = new Form())
			{
				var sel = new MysqlDbSelect();
				form.Controls.Add(sel);
				form.Show();
				sel.SetUp(Catalogue.Server, DBType.MySQL, "", null);
				Assert.Equal(Administrative.eDBtestResult.Noerror, sel.TestDB(Catalogue.Server, c.Name));
				// The database is tested on the server passed in, not on the one the control shows.
				sel.SetUp("nosuchserver", DBType.MySQL, "", null);
				Assert.Equal(Administrative.eDBtestResult.Noerror, sel.TestDB(Catalogue.Server, c.Name));
			}
		}
	}
}
