/*
 * Checks how DataGuide hands out GUIDs for parts data built by NewInfo: once from a MySQL GUID
 * database, where two infos for one category must get the same category and property GUIDs, and
 * once without a database, where GUIDs drawn on the first call must stay through the second.
 * NewInfo is also what DocumentTests use to build a category with one distance characteristic, as
 * a single or multi stream.
 */
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB.Executive;
using Xunit;

namespace AlleVia.SMAP.Document.Tests
{
    [Collection("Settings")]
    public class GuidTests
    {
        /// <summary>
        /// Address of the MySQL server that holds the GUID database.
        /// </summary>
        internal const string Server = "127.0.0.1";

        /// <summary>The parts data of one part of a category with one characteristic, named in the default language.</summary>
        internal static SMAPInfo NewInfo(string catPath, string charName, STREAM_TYPE type = STREAM_TYPE.SINGLE_STREAM)
        {
            Language l = Settings.DefaultLanguage;
            SMAPInfo si = new SMAPInfo(type);
            si.stream.SH.PartVersion = new SmapVersion(1, 0);
            si.stream.LH(l).strCatPath = catPath;
            PropItem p = si.pm.NewItem(0, l);
            p.strName = charName;
            p.nUnitClass = UNIT_CLASS.uccDistance;
            si.pm.SetItem(p);
            // A single-stream info keeps its part data in ss, a multi-stream one in ms at member
            // index 0; either way the part is named after the characteristic plus 8 and gets
            // priority 1.
            if (type == STREAM_TYPE.SINGLE_STREAM)
            {
                si.ss.LD(l).strPartName = charName + " 8";
                si.ss.SD.nPriority = 1;
            }
            else
            {
                si.ms.LD(l, 0).strPartName = charName + " 8";
                si.ms.SD(0).nPriority = 1;
            }
            return si;
        }

        [Fact]
        public void GuidsComeFromTheGuidDatabase()
        {
            string errs = "";
            // User and password are set for both the server and the GUID database before the
            // database is checked for or created.
            Settings.DBServerUser = Settings.GUIDUserName = "smap";
            Settings.DBServerPwd = Settings.GUIDPassword = "smap";
            if (!new MySQLDBCreator().GuidDBExists(Server))
                Assert.True(new MySQLDBCreator().CreateGuiddb(Server, ref errs), errs);
            Settings.GUIDServer = Server;
            Settings.GUIDDBName = "xCP_localGUIDdb95";
            // The random suffix gives a category path not used before, so the second AssignGUIDs
            // call must match what the first one received.
            string cat = @"Fasteners\Pins " + System.Guid.NewGuid().ToString("N");
            using (GUIDS.DataGuide dg = new GUIDS.DataGuide(GUID_AUTHORITY.GUID_DB_AUTHORITY, GUID_DB.MYSQL))
            {
                Assert.Equal(GUID_AUTHORITY.GUID_DB_AUTHORITY, dg.Authority);
                SMAPInfo a = NewInfo(cat, "Length"), b = NewInfo(cat, "Length");
                dg.AssignGUIDs(a, new EmptyLogMan(false), true);
                dg.AssignGUIDs(b, new EmptyLogMan(false), true);
                Assert.False(GeneralBase.IsEmptyGuid(a.stream.SH.guidCat));
                // Two separate infos with the same category path and characteristic name must get
                // equal category GUIDs and equal GUIDs for property 0.
                Assert.Equal(a.stream.SH.guidCat, b.stream.SH.guidCat);
                Assert.Equal(a.pm.guidProp(0), b.pm.guidProp(0));
            }
        }

        /// <summary>Without a database, new GUIDs are drawn once and kept afterwards.</summary>
        [Fact]
        public void MyGuidAuthorityKeepsTheGuidsItGives()
        {
            using (GUIDS.DataGuide dg = new GUIDS.DataGuide(GUID_AUTHORITY.TEST_AUTHORITY, GUID_DB._NOTCONNECTED))
            {
                Assert.Equal(GUID_AUTHORITY.TEST_AUTHORITY, dg.Authority);
                SMAPInfo si = NewInfo(@"Fasteners\Nuts", "Width");
                // The first call returns false and the second true, while the GUIDs stay the same,
                // so the flag tells a call that drew new GUIDs from one that found them set.
                Assert.False(dg.AssignGUIDs(si, new EmptyLogMan(false)));
                string guidCat = si.stream.SH.guidCat, guidPart = si.ss.SD.guidPart;
                Assert.False(GeneralBase.IsEmptyGuid(guidCat));
                Assert.True(dg.AssignGUIDs(si, new EmptyLogMan(false)));
                Assert.Equal(guidCat, si.stream.SH.guidCat);
                Assert.Equal(guidPart, si.ss.SD.guidPart);
            }
        }
    }
}
