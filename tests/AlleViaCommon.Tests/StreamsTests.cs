/*
 * Tests how SMAPInfo writes and reads its parts data in a compound file that already holds a CAD
 * stream, using both the single-stream and the multi-part layouts. The same file also exercises
 * InfoPropMan's characteristic handling and UnitMan's unit conversions. Each test gets a new .par
 * file, which the constructor creates with one stream named CadBody and Dispose deletes.
 * StreamBaseProbe opens the file directly to confirm that CadBody survives every write and
 * DeleteAll.
 */
using System;
using System.IO;
using AlleVia.Common.Streams;
using OpenMcdf;
using Xunit;

namespace AlleVia.Common.Tests
{
    public class StreamsTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own file name.
        /// </summary>
        private readonly string part = Path.Combine(Path.GetTempPath(), "streams-" + Guid.NewGuid().ToString("N") + ".par");

        public StreamsTests()
        {
            // A part file as the CAD system leaves it: a compound file with a stream of its own.
            using (var root = RootStorage.Create(part))
            using (var s = root.CreateStream("CadBody"))
                s.Write(new byte[] { 1, 2, 3 }, 0, 3);
        }

        public void Dispose() => File.Delete(part);

        private static PropItem Diameter(string value)
        {
            // The GUID is written as 32 lower-case hex digits. The later lookup uses upper case
            // and still finds the item, so FindPropGUID ignores case.
            var p = new PropItem { strName = "Diameter", strUnitClass = "Length", strUnit = "mm", nLangID = Language.English, guidProp = "5f1b0c2a9d8e4f7a8b6c5d4e3f2a1b0c" };
            // The value text may carry its own unit: "0.5 in" is held in the item's unit mm and
            // later reads back as 12.7 mm.
            p.setDisplayValue(value);
            return p;
        }

        [Fact]
        public void WrittenPartInfoReadsBackWithBranchLanguagesPropertiesAndGuids()
        {
            var si = new SMAPInfo { nStreamType = STREAM_TYPE.SINGLE_STREAM };
            si.ss.SH.guidCat = "0a1b2c3d4e5f60718293a4b5c6d7e8f9";
            si.ss.SH.PartVersion = new SmapVersion(2, 10);
            si.ss.SH.nNormID = (NORM_ID)2;
            si.ss.SD.guidPart = "ffeeddccbbaa99887766554433221100";
            // Catalogue paths are separated by backslashes, and getCatLevels splits them into one
            // entry per level.
            si.ss.LH(Language.English).strCatPath = @"Fasteners\Bolts\Hex bolts";
            si.ss.LH(Language.German).strCatPath = @"Verbindungselemente\Schrauben\Sechskantschrauben";
            si.ss.LD(Language.English).strPartName = "Hex bolt M10x40";
            si.ss.LD(Language.German).strPartName = "Sechskantschraube M10x40";
            var p = Diameter("0.5 in");
            si.pm.AddItem(ref p);
            // setName uses the item's iProp, which is index 0 here, as the read-back of the German
            // name at index 0 shows.
            si.pm.setName(Language.German, p.iProp, "Durchmesser");
            Assert.True(si.Check());
            si.Write(part);

            var back = new SMAPInfo();
            back.Read(part, true, false, false);
            Assert.Equal(STREAM_TYPE.SINGLE_STREAM, back.nStreamType);
            // Only the languages that were given texts come back, English and German.
            Assert.Equal(new[] { Language.English, Language.German }, back.Langs);
            Assert.Equal(new[] { "Fasteners", "Bolts", "Hex bolts" }, back.ss.LH(Language.English).getCatLevels());
            Assert.Equal("Sechskantschraube M10x40", back.ss.LD(Language.German).strPartName);
            Assert.Equal("2.10", back.ss.SH.PartVersion.ToString());
            Assert.Equal((NORM_ID)2, back.ss.SH.nNormID);
            // The category GUID is read through the stream member as well, and it matches the one
            // set through ss.
            Assert.Equal("0a1b2c3d4e5f60718293a4b5c6d7e8f9", back.stream.SH.guidCat);
            Assert.Equal("ffeeddccbbaa99887766554433221100", back.ss.SD.guidPart);
            Assert.Equal(0, back.pm.FindPropGUID("5F1B0C2A9D8E4F7A8B6C5D4E3F2A1B0C"));
            Assert.Equal("Durchmesser", back.pm.strName(Language.German, 0));
            var d = back.pm.GetItem(0, 0, Language.English);
            // 0.5 × 25.4 gives 12.7, compared to nine decimals; the display text adds the unit mm.
            Assert.Equal(12.7, d.numVal(0), 9);
            Assert.Equal("12.7 mm", d.strDisplayValueWithUnit);
            // After Write, the parts data is found and the constructor's CadBody stream is still
            // in the file.
            Assert.True(back.HasStream(part));
            Assert.True(StreamBaseProbe.Has(part, "CadBody"));
        }

        [Fact]
        public void FileWithoutPartsDataIsReportedAsNoStream()
        {
            var si = new SMAPInfo();
            // The constructor's file holds only CadBody. No parts data is found, Read throws
            // StreamReadException, nStreamType stays NONE and ss stays null.
            Assert.False(si.HasStream(part));
            Assert.Throws<StreamReadException>(() => si.Read(part, true, false, false));
            Assert.Equal(STREAM_TYPE.NONE, si.nStreamType);
            Assert.Null(si.ss);

            // Plain text is not a compound file. Both SMAPInfo.Read and BCStream.Read report this
            // as exactly StreamReadException, not as another exception type.
            File.WriteAllText(part, "not a compound file");
            Assert.Throws<StreamReadException>(() => new SMAPInfo().Read(part));
            Assert.Throws<StreamReadException>(() => new BCStream().Read(part, false));
        }

        [Fact]
        public void MultiStreamSeparatesOnePartAndDeleteAllKeepsTheCadData()
        {
            // The MULTI layout keeps several parts in one stream. gs is set so that thread data is
            // written and read back with the parts.
            var si = new SMAPInfo(STREAM_TYPE.MULTI) { gs = new GenStream() };
            si.ms.LH(Language.English).strCatPath = @"Fasteners\Nuts";
            for (int j = 0; j < 2; j++)
            {
                // Part j gets a PartInfo row, an English name, a diameter and a thread. For j = 1
                // that gives "Nut M10", diameter 10 and thread M10.
                si.ids.PartInfo.AddPartInfoRow(j, 1, "guid" + j);
                si.ids.PartLangInfo.AddPartLangInfoRow(j, (int)Language.English, "Nut M" + (8 + 2 * j), "", "");
                var p = Diameter((8 + 2 * j).ToString());
                // iProp 0 with iPart j puts both diameters in one characteristic, with one value
                // per part.
                p.iProp = 0;
                p.iPart = j;
                si.pm.SetItem(p);
                si.gs.gds.Threads.AddThreadsRow(j, "Thread", "M" + (8 + 2 * j));
            }
            si.Write(part);

            var back = new SMAPInfo();
            back.Read(part);
            Assert.Equal(2, back.ms.nPartCount);
            Assert.Equal("guid1", back.ms.SD(1).guidPart);
            // Separate turns part 1 into a SINGLE_STREAM SMAPInfo of its own. Its name, GUID,
            // value and thread are carried over and now sit at part index 0.
            var one = back.ms[1].Separate();
            Assert.Equal(STREAM_TYPE.SINGLE_STREAM, one.nStreamType);
            Assert.Equal("Nut M10", one.ss.LD(Language.English).strPartName);
            Assert.Equal("guid1", one.ss.SD.guidPart);
            Assert.Equal("10", one.pm[0, 0].strDisplayValue());
            Assert.Equal("M10", one.gs.GetThreadValues(0)["Thread"]);

            // DeleteAll removes both the parts data and the GenStream data but leaves CadBody in
            // place.
            SMAPInfo.DeleteAll(part);
            Assert.False(back.HasStream(part));
            Assert.False(new GenStream().HasStream(part));
            Assert.True(StreamBaseProbe.Has(part, "CadBody"));
        }

        [Fact]
        public void RemovingACharacteristicMovesTheLaterOnesUp()
        {
            var pm = new InfoPropMan();
            foreach (var n in new[] { "A", "B", "C" })
            {
                var p = Diameter("1");
                p.strName = n;
                p.guidProp = Guids.EMPTY_GUID;
                pm.AddItem(ref p);
            }
            // Removing B at index 1 leaves two items and moves C to index 1, and B's name no
            // longer resolves, giving -1.
            pm.RemoveItem(pm.GetItem(1, 0, Language.English));
            Assert.Equal(2, pm.nPropSum);
            Assert.Equal("C", pm.strName(Language.English, 1));
            Assert.Equal(-1, pm.GetIDByName("B", Language.English));
            Assert.Throws<ArgumentException>(() => pm.setName(Language.English, 1, "a"));
        }

        [Fact]
        public void UnitManConvertsBetweenTheUnitsItsCallersUse()
        {
            VAL_FORMAT f = VAL_FORMAT.GENERAL;
            // The text has no unit, so it is read in the given INCH and returned in mm: 1 becomes
            // 25.4.
            Assert.Equal(25.4, (double)UnitMan.ValueFromStringAndUnit("1", UNIT_CLASS.uccDistance, UNIT.INCH, ref f), 9);
            // A unit in the text wins over the given one: "1 1/2 in" is 1.5 × 25.4 = 38.1 mm, and
            // f becomes VF_SUFFIXED.
            Assert.Equal(38.1, (double)UnitMan.ValueFromStringAndUnit("1 1/2 in", UNIT_CLASS.uccDistance, UNIT.MM, ref f), 9);
            Assert.Equal(VAL_FORMAT.VF_SUFFIXED, f);
            // ValueToString takes mm and writes the target unit: 50.8 / 25.4 = 2 for INCH_GER.
            Assert.Equal("2", UnitMan.ValueToString(50.8, UNIT_CLASS.uccDistance, UNIT.INCH_GER, f));
            // Angles are held in radians, so π/2 becomes 90 degrees and "180" read in DEGREE_GER
            // returns π.
            Assert.Equal(90.0, (double)UnitMan.ValueToUnit(Math.PI / 2, UNIT_CLASS.uccAngle, UNIT.DEGREE), 9);
            Assert.Equal(Math.PI, (double)UnitMan.ValueFromStringAndUnit("180", UNIT_CLASS.uccAngle, UNIT.DEGREE_GER, ref f), 9);
            // The SI value is in metres: 0.0125 m is 12.5 mm.
            Assert.Equal(12.5, UnitMan.ValueFromSI(0.0125, UNIT_CLASS.uccDistance), 9);
            Assert.Equal("mm", UnitMan.UnitToString(UNIT_CLASS.uccDistance, UNIT.STANDARD));

            UNIT_CLASS uc = UNIT_CLASS.UC_UNDEFINED;
            UNIT u = UNIT.UNKNOWN_UNIT;
            // ValueFromString fills in the class and unit from the text, so "5 mm" gives
            // uccDistance and MM.
            Assert.Equal(5.0, (double)UnitMan.ValueFromString("5 mm", ref uc, ref u, ref f), 9);
            Assert.Equal((UNIT_CLASS.uccDistance, UNIT.MM), (uc, u));
            // An unknown unit name and a division by zero in a fraction both throw
            // InvalidFractionException.
            Assert.Throws<InvalidFractionException>(() => UnitMan.UnitFromString("furlong", ref uc, ref u));
            Assert.Throws<InvalidFractionException>(() => UnitMan.ValueFromStringAndUnit("1/0", UNIT_CLASS.uccDistance, UNIT.MM, ref f));
            Assert.Equal(UNIT_CLASS.uccAngle, UnitMan.UnitClassFromString(UnitMan.UnitClassToString(UNIT_CLASS.uccAngle)));
        }
    }

    /// <summary>
    /// Opens the compound file read-only and reports whether its root storage has an entry of the
    /// given name.
    /// </summary>
    internal static class StreamBaseProbe
    {
        public static bool Has(string path, string name)
        {
            using (var root = RootStorage.OpenRead(path))
                return root.ContainsEntry(name);
        }
    }
}
