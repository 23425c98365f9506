using System.Xml;
using AlleVia.SMAP.Base.Streams;
using Xunit;

// Part 005 without the CAD program: a mirror object (QuickStart mirror data of a CS stream) over xml.
public class MirrorObjectTests
{
    [Fact]
    public void MirrorObjectKeepsPartAndFileNameOverXml()
    {
        var mirror = new MirrorObject { PartName = "DIN 933 M8x20", FileName = @"C:\parts\din933.par", Category = "Screws", SymmetryAxis = MirrorObject.SYMMETRYAXISTYPE.Y_AXIS };
        var doc = new XmlDocument();
        XmlNode node = mirror.Serialize(doc);

        var back = (MirrorObject)new MirrorObject().Deserialize(node);
        Assert.Equal("DIN 933 M8x20", back.PartName);
        Assert.Equal(@"C:\parts\din933.par", back.FileName);
        Assert.Equal("Screws", back.Category);
        Assert.Equal(MirrorObject.SYMMETRYAXISTYPE.Y_AXIS, back.SymmetryAxis);
    }
}
