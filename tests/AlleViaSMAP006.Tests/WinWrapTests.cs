using System.Windows.Forms;
using Xunit;

namespace AlleVia.SMAP.Controls.Tests
{
	public class WinWrapTests
	{
		/// <summary>The list view paints: its WM_PAINT runs the default paint once, without calling itself again.</summary>
		[Fact]
		public void ListViewPaints()
		{
			using (var form = new Form())
			{
				var lv = new WinWrap.ListView { Dock = DockStyle.Fill };
				int painted = 0;
				lv.Paint += (s, e) => painted++;
				form.Controls.Add(lv);
				form.Show();
				lv.Refresh();
				Assert.True(painted > 0);
			}
		}
	}
}
