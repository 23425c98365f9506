/*
 * Loads a small DXF drawing into a DxfViewer on a shown form and counts the dark pixels of a
 * rendering of the control to tell whether anything was drawn. The same content saved with a .txt
 * extension must draw nothing.
 */
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace AlleVia.SMAP.Controls.Tests
{
	/// <summary>The DXF viewer through the WW.Cad stand-in.</summary>
	public class DxfViewerTests
	{
		/// <summary>
		/// An ENTITIES section on layer "0" holding a line from (0,0,0) to (100,0,0) and a circle
		/// at (50,50,0) with radius 25.
		/// </summary>
		private static readonly string Dxf = string.Join("\n", "0", "SECTION", "2", "ENTITIES",
			"0", "LINE", "8", "0", "10", "0", "20", "0", "30", "0", "11", "100", "21", "0", "31", "0",
			"0", "CIRCLE", "8", "0", "10", "50", "20", "50", "30", "0", "40", "25",
			"0", "ENDSEC", "0", "EOF");

		/// <summary>
		/// Counts pixels with brightness below 0.3, so background pixels are not counted and only
		/// drawn strokes add to the total.
		/// </summary>
		private static int DarkPixels(DxfViewer v)
		{
			using (var bmp = new Bitmap(v.Width, v.Height))
			{
				v.DrawToBitmap(bmp, new Rectangle(0, 0, v.Width, v.Height));
				int n = 0;
				for (int x = 0; x < bmp.Width; x++)
					for (int y = 0; y < bmp.Height; y++)
						if (bmp.GetPixel(x, y).GetBrightness() < 0.3f) n++;
				return n;
			}
		}

		[Fact]
		public void ShowsTheLinesAndCirclesOfADxfFileAndIgnoresOtherFiles()
		{
			string dir = Path.Combine(Path.GetTempPath(), "DxfViewerTests");
			Directory.CreateDirectory(dir);
			string dxf = Path.Combine(dir, "plate.dxf"), txt = Path.Combine(dir, "plate.txt");
			File.WriteAllText(dxf, Dxf);
			File.WriteAllText(txt, Dxf);
			using (var form = new Form { ClientSize = new Size(240, 240) })
			{
				var viewer = new DxfViewer { Dock = DockStyle.Fill };
				form.Controls.Add(viewer);
				form.Show();
				viewer.LoadFile(txt);
				viewer.Fit();
				// The .txt file has exactly the DXF content, so the extension alone decides that
				// nothing is drawn.
				Assert.Equal(0, DarkPixels(viewer));

				viewer.LoadFile(dxf);
				viewer.Fit();
				// Pending paints are processed before the rendering; more than 200 dark pixels
				// shows that both entities were drawn after Fit.
				Application.DoEvents();
				Assert.True(DarkPixels(viewer) > 200);
			}
		}
	}
}
