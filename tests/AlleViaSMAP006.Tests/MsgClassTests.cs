using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AlleVia.SMAP.UI;
using Xunit;

namespace AlleVia.SMAP.Controls.Tests
{
	public class MsgClassTests
	{
		/// <summary>A message to the file board is written to its log (FileName plus ".log"), with the application name.</summary>
		[Fact]
		public void ShowMessageWritesToTheLogBoard()
		{
			string log = Path.Combine(Path.GetTempPath(), "MsgClassTests");
			File.Delete(log + ".log");
			using (var msg = new MsgClass(MSGBOARD_CLASSTYPE.FILE_MSGBOARD, FileName: log, UseDateInLogFile: false))
			{
				msg.ShowMessage("Part saved", MSGBOARD_TEXTFORMAT.MSGBRD_TEXT_MAIN, "Editor");
				msg.CloseAllLogFiles();
			}
			Assert.Contains("Part saved  [Editor]", File.ReadAllText(log + ".log"));
		}

		/// <summary>A message on the fixed board takes its colour from its first character on, not the previous message's.</summary>
		[Fact]
		public void FixedBoardColoursTheWholeMessage()
		{
			using (var msg = new MsgClass(MSGBOARD_CLASSTYPE.FIXED_MSGBOARD))
			{
				msg.ShowMessage("Part saved", MSGBOARD_TEXTFORMAT.MSGBRD_TEXT_MAIN, "Editor");
				msg.ShowMessage("File missing", MSGBOARD_TEXTFORMAT.MSGBRD_TEXT_ERROR, "Editor");
				var rtb = (RichTextBox)Application.OpenForms.OfType<frmMsgFixed>().Last().Controls[0];
				Color ColourAt(int i) { rtb.Select(i, 1); return rtb.SelectionColor; }
				int start = rtb.Text.IndexOf('\n') + 1;
				Assert.NotEqual(ColourAt(0).ToArgb(), ColourAt(start + 5).ToArgb());
				Assert.Equal(ColourAt(start + 5).ToArgb(), ColourAt(start).ToArgb());
			}
		}

		/// <summary>A fixed board whose window the user closed opens again as a fixed board with the next message.</summary>
		[Fact]
		public void ClosedFixedBoardShowsTheNextMessage()
		{
			using (var msg = new MsgClass(MSGBOARD_CLASSTYPE.FIXED_MSGBOARD))
			{
				msg.ShowMessage("Part saved", MSGBOARD_TEXTFORMAT.MSGBRD_TEXT_MAIN, "Editor");
				Application.OpenForms.OfType<frmMsgFixed>().Last().Close();
				msg.ShowMessage("File missing", MSGBOARD_TEXTFORMAT.MSGBRD_TEXT_ERROR, "Editor");
				Assert.Contains("File missing", Application.OpenForms.OfType<frmMsgFixed>().Last().Controls[0].Text);
			}
		}
	}
}
