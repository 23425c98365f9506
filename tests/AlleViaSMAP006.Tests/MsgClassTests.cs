using System.IO;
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
	}
}
