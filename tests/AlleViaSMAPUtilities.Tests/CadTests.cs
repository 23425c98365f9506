using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using Xunit;

namespace AlleVia.SMAP.Utilities.Tests
{
    [Collection("Settings")]
    public class CadTests
    {
        /// <summary>The CAD program a start checks for is found through the Solid Edge stand-in.</summary>
        [Fact]
        public void CheckCADVersionFindsSolidEdge()
        {
            BaseSettings.CADType = (int)CAD_TYPE.UCCT_SOLIDEDGE;
            Assert.True(AppStarter.CheckCADVersion(true, true));
        }
    }
}
