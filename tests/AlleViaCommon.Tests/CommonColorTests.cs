/*
 * Checks CommonColor's string parsers for hex with or without alpha, colour names and bracketed
 * float lists, and its 16-byte binary round trip, comparing results channel by channel or with the
 * == operator.
 */
using System;
using AlleVia.Common.Controls;
using Xunit;

namespace AlleVia.Common.Tests
{
    public class CommonColorTests
    {
        [Fact]
        public void ParsesHexNameAndFloatStrings()
        {
            // Eight hex digits are read with alpha first: 80 gives A255 128, then FF gives red 255
            // and 00 gives green 0.
            CommonColor argb = CommonColor.ParseHexStr("#80FF0000");
            Assert.Equal(128, argb.A255());
            Assert.Equal(255, argb.R255());
            Assert.Equal(0, argb.G255());

            // With six digits there is no alpha, so A255 comes back as 255, fully opaque.
            CommonColor rgb = CommonColor.ParseHexStr("3366FF");
            Assert.Equal(new byte[] { 0x33, 0x66, 0xFF, 255 }, new[] { rgb.R255(), rgb.G255(), rgb.B255(), rgb.A255() });

            Assert.True(CommonColor.ParseNameStr("seagreen") == CommonColor.SeaGreen);
            // An unknown name does not throw; it gives a colour whose IsValid is false.
            Assert.False(CommonColor.ParseNameStr("NoSuchColour").IsValid());

            CommonColor f = CommonColor.ParseFloatStr("[" + string.Join(";", 0.25f, 0.5f, 1f, 0.75f) + "]");
            Assert.Equal(new[] { 0.25f, 0.5f, 1f, 0.75f }, (float[])f);
            // A list without the square brackets, and with only two values, is rejected with
            // FormatException.
            Assert.Throws<FormatException>(() => CommonColor.ParseFloatStr("0.1;0.2"));
        }

        [Fact]
        public void BinarySerialisationReadsBackTheSameColour()
        {
            CommonColor c = new CommonColor(0.1f, 0.2f, 0.3f, 0.4f);
            byte[] data = c.BinSer();
            // Four channels at four bytes each make 16 bytes, so a 15-byte buffer is refused with
            // ArgumentException.
            Assert.Equal(16, data.Length);

            CommonColor back = new CommonColor();
            back.BinDeser(data);
            Assert.True(back == c);
            Assert.Throws<ArgumentException>(() => back.BinDeser(new byte[15]));
        }
    }
}
