/*
 * Checks SmapVersion parsing, formatting, comparison and integer form, with an empty version and a
 * malformed string as edge cases.
 */
using System;
using Xunit;

namespace AlleVia.Common.Tests
{
    public class SmapVersionTests
    {
        [Fact]
        public void ParsesComparesAndConvertsToInteger()
        {
            var v = new SmapVersion("5.50");
            // "5.50" maps to 55000, and that integer builds the same "5.50" again.
            Assert.Equal(55000, v.ToInteger());
            Assert.Equal("5.50", new SmapVersion(v.ToInteger()).ToString());
            Assert.Equal("1.02.03", new SmapVersion(1, 2, 3).ToString());
            Assert.True(new SmapVersion("1.00").IsOlderThan(v));
            Assert.Equal(v, new SmapVersion(5, 50));
            // A version built without arguments gives -1 as its integer and an empty string as its
            // text.
            Assert.Equal(-1, new SmapVersion().ToInteger());
            Assert.Equal("", new SmapVersion().ToString());
            Assert.Throws<FormatException>(() => new SmapVersion("V5.x"));
        }
    }
}
