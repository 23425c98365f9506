/*
 * Checks two user-interface pieces. The About dialog, answered through Dialogs.Answer, must report
 * exactly one text that names the program. ExtProgram must build its command line from the
 * workflow function, with the status names quoted and looked up through StatusResolver.
 */
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.Document;
using Xunit;

namespace AlleVia.SMAP.Utilities.Tests
{
    /// <summary>
    /// The About dialog of the Part Finder and the arguments of an external workflow program.
    /// </summary>
    [Collection("Settings")]
    public class UITests
    {
        [Fact]
        public void AboutNamesTheProgram()
        {
            var said = Dialogs.Answer(() => UIFactory.ShowAbout(null, "Part Finder", new[] { new LicenseClient(true) }, null, null));
            Assert.Single(said);
            Assert.Contains("Part Finder", said[0]);
        }

        [Fact]
        public void ExtProgramArgumentsFollowTheWorkflowFunction()
        {
            // Status names are looked up rather than written out, so the expected strings follow
            // whatever StatusResolver returns. CheckOut expects a quoted "None", then the art
            // status and "None 0 None 0". Reject expects the visa status, then the art status.
            // VIEWERS expects two quoted "None"s.
            string art = "\"" + StatusResolver.GetStatus(STATUS.STATUS_ART) + "\"";
            string visa = "\"" + StatusResolver.GetStatus(STATUS.STATUS_VISA) + "\"";
            Assert.Equal("\"None\" " + art + " None 0 None 0", new ExtProgram(FunctionTypes.CheckOut).CreateCML());
            Assert.Equal(visa + " " + art + " None None None None", new ExtProgram(FunctionTypes.Reject).CreateCML());
            Assert.Equal("\"None\" \"None\" None None None None", new ExtProgram(FunctionTypes.VIEWERS).CreateCML());
        }
    }
}
