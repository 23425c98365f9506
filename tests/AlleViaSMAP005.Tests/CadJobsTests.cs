/*
 * Runs the CAD layer against files in a per-test temp folder. CADClient, from CadServer.CADMan,
 * connects, opens, saves, closes and reads or writes properties. CADMaster, from PDMCad.CADMaster,
 * builds assemblies, places occurrences, handles slave events and stores coordinate-system
 * streams. The constructor sets the CAD type to UCCT_SOLIDEDGE before any client or master is
 * used, and Dispose closes documents still open and deletes the folder. Further tests cover
 * material libraries, streams with an XML declaration, characteristics per language, CAD types
 * that cannot be created and the filtering of custom properties.
 */
using System;
using System.IO;
using System.Linq;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
using AlleVia.SMAP.Base.Streams;
using AlleVia.SMAP.Base.Unicad;
using Xunit;

// Part 005's CAD layer as the suite joins it (CadServer.CADMan, PDMCad.CADMaster) over the Solid Edge
// stand-in; documents are files in a fresh temp folder.
public class CadJobsTests : IDisposable
{
    /// <summary>
    /// A new Guid gives each test instance its own folder.
    /// </summary>
    private readonly string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));

    public CadJobsTests()
    {
        // Every test starts with UCCT_SOLIDEDGE, including after a test that switched the type and
        // failed before switching back.
        BaseSettings.CADType = (int)CAD_TYPE.UCCT_SOLIDEDGE;
        Directory.CreateDirectory(dir);
    }

    public void Dispose()
    {
        // While the client is connected, documents are closed one at a time until none is left,
        // and only then is the folder deleted.
        CADClient cm = CadServer.CADMan;
        while (cm.IsConnected() && cm.DocumentsCount > 0) cm.ActDocClose(false);
        Directory.Delete(dir, true);
    }

    private string NewFile(string name)
    {
        string path = Path.Combine(dir, name);
        // The file is created empty, so its path exists for the CAD calls.
        File.WriteAllText(path, "");
        return path;
    }

    [Fact]
    public void ClientConnectsOpensSavesAndCloses()
    {
        CADClient cm = CadServer.CADMan;
        string part = NewFile("bolt.par");
        Assert.True(cm.Connect(false));
        cm.DocumentOpen(part);
        Assert.True(cm.IsDocOpen(part));
        cm.ActDocSetCustomPropByName("Norm", "DIN 933");
        // The custom property is set on the active document and saved; after close it is read from
        // the file by path.
        Assert.True(cm.ActDocSave());
        cm.ActDocClose(false);
        Assert.False(cm.IsDocOpen(part));
        Assert.Equal("DIN 933", cm.GetCustomProperty(part, "Norm"));
    }

    [Fact]
    public void ConnectingFillsTheMaterialDropDownsFromTheCadMaterialLibraries()
    {
        // Material libraries are read from SolidEdge/Preferences/Materials under
        // LocalApplicationData. Each .mtl file is one library, named after the file without its
        // extension.
        string lib = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SolidEdge", "Preferences", "Materials");
        Directory.CreateDirectory(lib);
        string file = Path.Combine(lib, "TestSteels.mtl");
        // Each line holds one material, with tab-separated fields and the name first.
        File.WriteAllText(file, "S235JR\tSteel\t7850\tStructural steel\n");
        // The finally block deletes the library file even when an assert fails.
        try
        {
            // Connect loads the libraries, and the lookup by name finds TestSteels even in lower
            // case.
            Assert.True(CadServer.CADMan.Connect(false));
            Assert.Equal("TestSteels", Materials.GetMaterialLibraryNameByMaterialName("s235jr"));
            Assert.Contains("S235JR", Materials.GetMaterialsCombo(new System.Windows.Forms.Control()).Items.Cast<string>());
        }
        finally { File.Delete(file); }
    }

    [Fact]
    public void PropertiesReadIntoManagerAndWrittenBackSurviveReopen()
    {
        CADClient cm = CadServer.CADMan;
        string part = NewFile("washer.par");
        Assert.True(cm.Connect(false));
        cm.DocumentOpen(part);
        cm.ActDocSetCustomPropByName("Norm", "DIN 125");
        Assert.True(cm.ActDocSave());

        var pm = new AlleVia.SMAP.Document.PropMan();
        // ReadAllProps fills the PropMan with the file's standard and custom properties, including
        // Norm just saved.
        Assert.True(cm.ReadAllProps(pm, part));
        Assert.Equal("DIN 125", pm.GetCustom("Norm"));
        pm.NewStd(FILE_ID.siFileSummTitle, "Washer A 8,4");
        pm.NewStd(FILE_ID.AUTHOR, "K. Weber");
        Assert.True(cm.WriteAllProps(part, pm, false));
        cm.ActDocClose(true);

        // After reopening, the two new standard properties are present and the earlier custom one
        // is still kept.
        cm.DocumentOpen(part);
        var back = new AlleVia.SMAP.Document.PropMan();
        Assert.True(cm.ReadAllProps(back, part));
        Assert.Equal("Washer A 8,4", back.GetStd(FILE_ID.siFileSummTitle));
        Assert.Equal("K. Weber", back.GetStd(FILE_ID.AUTHOR));
        Assert.Equal("DIN 125", back.GetCustom("Norm"));
    }

    [Fact]
    public void ActiveAssemblyListsOccurrencesWithTheirVirtualCharacteristics()
    {
        CADMaster master = PDMCad.CADMaster;
        Assert.True(master.CreateCADApplication());
        string bolt = NewFile("bolt.par");
        var asm = (CADAsmDocument)master.OpenTopLevelDocument(NewFile("frame.asm"));
        var err = UNICAD_ADD_DOCUMENT_ERRORS.NONE;
        // AddOccurrence returns the new occurrence and reports problems through err.
        Assert.NotNull(asm.AddOccurrence(bolt, false, ref err));

        // The assembly opened as top level is also the active document, which lists the one
        // occurrence.
        var active = (CADAsmDocumentBase)master.ActiveDocument;
        CADOccurrence occ = Assert.Single(active.GetAllOccurrences());
        // The third argument makes the path comparison ignore case.
        Assert.Equal(bolt, occ.FullName, true);
        Assert.True(occ.VirtualCharacteristics.PutCharacteristic("d", "8", Language.English));
        Assert.Equal("8", occ.VirtualCharacteristics.GetCharacteristic("d", Language.English).ActiveValue);
        // Characteristics are kept per language, and after one put only English is listed.
        Assert.Equal(Language.English, Assert.Single(occ.VirtualCharacteristics.GetLanguages()));
    }

    [Fact]
    public void PlacingAtAPositionMarksTheSubassemblyDirty()
    {
        CADMaster master = PDMCad.CADMaster;
        Assert.True(master.CreateCADApplication());
        string bolt = NewFile("bolt.par");
        var asm = (CADAsmDocument)master.OpenTopLevelDocument(NewFile("frame.asm"));
        var err = UNICAD_ADD_DOCUMENT_ERRORS.NONE;
        CADOccurrence sub = asm.AddOccurrence(NewFile("clamp.asm"), false, ref err);
        // A newly added subassembly occurrence starts clean, and placing a part into it marks it
        // Dirty.
        Assert.False(sub.Dirty);

        Assert.NotNull(sub.AddOccurrenceToPosition(bolt, 10, 0, 0, 0, 0, 90, false, ref err));
        Assert.True(sub.Dirty);
    }

    [Fact]
    public void OccurrencePlacedSimplifiedByGuiAsksTheCadForTheSimplifiedDesign()
    {
        CADMaster master = PDMCad.CADMaster;
        Assert.True(master.CreateCADApplication());
        string bolt = NewFile("bolt.par");
        var asm = (CADAsmDocument)master.OpenTopLevelDocument(NewFile("frame.asm"));
        var commands = new System.Collections.Generic.List<int>();
        OnPlacePartUIEventHandler pick = (ref string file, ref string title) => file = bolt;
        // Collects every command id the slave reports as run.
        AfterCommandRunEventHandler ran = id => commands.Add(id);
        var slave = (AlleVia.SMAP.Base.Unicad.SolidEdge)master.CADSlave;
        slave.OnPlacePartUI += pick; // the file the user picks in the place dialog
        master.CADSlave.AfterCommandRun += ran;
        // The finally block removes both handlers, so they do not stay attached after this test.
        try
        {
            var err = UNICAD_ADD_DOCUMENT_ERRORS.NONE;
            Assert.NotNull(asm.AddOccurrenceByGUI(bolt, true, false, ref err));
        }
        finally
        {
            slave.OnPlacePartUI -= pick;
            master.CADSlave.AfterCommandRun -= ran;
        }
        Assert.Contains(33140, commands); // the command that switches a part occurrence to its simplified design
    }

    [Fact]
    public void AssemblyWithEventsHandlingReportsADeleteInTheHost()
    {
        CADMaster master = PDMCad.CADMaster;
        Assert.True(master.CreateCADApplication());
        var asm = (CADAsmDocument)master.OpenTopLevelDocument(NewFile("frame.asm"));
        string deleted = null;
        // The handler keeps only the object name and ignores the document and the type.
        asm.BeforeDelete += (doc, name, type) => deleted = name;
        // EventsHandling is switched on before the slave call and off again in finally.
        asm.EventsHandling = true;
        try
        {
            // as the host's delete sink reaches the slave: document file, object name, object type
            ((AlleVia.SMAP.Base.Unicad.SolidEdge)master.CADSlave).SEBeforeDelete(asm.FullName, "bolt.par:1", -1879909117);
        }
        finally
        {
            asm.EventsHandling = false;
        }
        Assert.Equal("bolt.par:1", deleted);
    }

    [Fact]
    public void CoordinateSystemStreamSavedAndLoaded()
    {
        CADMaster master = PDMCad.CADMaster;
        string part = NewFile("flange.par");
        // Systems are keyed by FullName, which the read-back looks up as "Pipe_1".
        var stream = new CSStream();
        var cs = new CS("Pipe_1") { Type = "PIPE" };
        cs.Position.X = 10; cs.Position.Rz = 90;
        stream.CSystems.Add(cs, cs.FullName);
        stream.Mirror.PartName = "Flange DN50";
        // The stream is saved into the part file, together with its mirror data.
        Assert.True(master.SaveCSStream(part, stream));

        CSStream back = master.LoadCSStream(part);
        var csBack = (CS)back.CSystems["Pipe_1"];
        Assert.Equal("PIPE", csBack.Type);
        Assert.Equal("Pipe", csBack.DispName);
        Assert.Equal(10, csBack.Position.X);
        Assert.Equal(90, csBack.Position.Rz);
        Assert.Equal("Flange DN50", back.Mirror.PartName);
        // A file with no saved stream gives null, not an empty CSStream.
        Assert.Null(master.LoadCSStream(NewFile("empty.par")));
    }

    [Fact]
    public void StreamTextWithXmlDeclarationKeepsItsCoordinateSystems()
    {
        var stream = new CSStream();
        var cs = new CS("Pipe_1") { Type = "PIPE" };
        cs.Position.X = 10;
        stream.CSystems.Add(cs, cs.FullName);
        // An XML declaration is put before the serialized element. XMLDeserialization takes the
        // text by ref and still finds the system.
        string text = "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + stream.XMLSerialization().OuterXml;

        CSStream back = new CSStream().XMLDeserialization(ref text);
        Assert.Equal(10, ((CS)back.CSystems["Pipe_1"]).Position.X);
    }

    [Fact]
    public void NewCoordinateSystemReportsTheGivenCoordinates()
    {
        CADMaster master = PDMCad.CADMaster;
        Assert.True(master.CreateCADApplication());
        CADDocumentBase doc = master.OpenTopLevelDocument(NewFile("plate.par"));
        // Coordinates are given as x, y, z, then rx, ry, rz, and GetCoordinates returns them in
        // the same order.
        CADCoordinateSystem cs = doc.CoordinateSystems.CreateNew("Pipe", 10, 20, 30, 0, 0, 90);

        double x = 0, y = 0, z = 0, rx = 0, ry = 0, rz = 0;
        Assert.True(cs.GetCoordinates(ref x, ref y, ref z, ref rx, ref ry, ref rz));
        Assert.Equal(new[] { 10d, 20, 30, 0, 0, 90 }, new[] { x, y, z, rx, ry, rz });
        // Creating the system also puts it into the document's stream, so LoadCSStream finds
        // exactly one system with z 30.
        Assert.True(doc.LoadCSStream());
        Assert.Equal(30, doc.CSStream.CSystems.Cast<CS>().Single().Position.Z);
    }

    [Fact]
    public void CharacteristicDeletedByIndexInTheLocalLanguage()
    {
        CADMaster master = PDMCad.CADMaster;
        Assert.True(master.CreateCADApplication());
        CADDocumentBase doc = master.OpenTopLevelDocument(NewFile("nut.par"));
        // other is German unless the local language is German, in which case it is English.
        Language other = LocalLRS.Lang == Language.German ? Language.English : Language.German;
        Assert.True(doc.VirtualCharacteristics.PutCharacteristic("d", "8", Language.Default));
        Assert.True(doc.VirtualCharacteristics.PutCharacteristic("d", "8", other));

        // Deleting index 0 in Default leaves the characteristic put in other untouched.
        doc.VirtualCharacteristics.DeleteCharacteristic(0, Language.Default);
        Assert.Empty(doc.VirtualCharacteristics.GetCharacteristics(Language.Default));
        Assert.Single(doc.VirtualCharacteristics.GetCharacteristics(other));
    }

    [Fact]
    public void BackEndNotInTheBuildFailsTheWayTheCodeReports()
    {
        BaseSettings.CADType = (int)CAD_TYPE.UCCT_SOLIDWORKS;
        // With UCCT_SOLIDWORKS the client throws CADException with this message, and the master
        // throws exactly System.Exception.
        Assert.Equal("Cannot create instance of SolidWorks", Assert.Throws<CADException>(() => new CADClient()).Message);
        Assert.Throws<System.Exception>(() => new CADMaster());
        BaseSettings.CADType = (int)CAD_TYPE.UCCT_EMPTY;
        // UCCT_EMPTY still creates a client, reporting that type.
        Assert.Equal(CAD_TYPE.UCCT_EMPTY, new CADClient().nCadType);
        // An unknown CAD name is rejected with CADException.
        Assert.Throws<CADException>(() => CadServer.CadFromString("Catia"));
        // The type is put back for later tests; the constructor also sets it again for each test.
        BaseSettings.CADType = (int)CAD_TYPE.UCCT_SOLIDEDGE;
    }

    [Fact]
    public void OnlyCustomPropertiesWithForbiddenNamesAreDropped()
    {
        var props = new System.Collections.Generic.List<CADProperty>
        {
            new CADProperty { PropClass = (int)PROP_CLASS.CUSTOM, Name = "CSStream" },
            new CADProperty { PropClass = (int)PROP_CLASS.STANDARD, Name = "CSSTREAM" },
            new CADProperty { PropClass = (int)PROP_CLASS.CUSTOM, Name = "Norm" },
        };
        // Only the CUSTOM entry named CSStream is dropped. The STANDARD entry with the same name
        // in upper case stays, as does the custom Norm.
        PDMCad.CADMaster.DeleteForbiddenCustomPropertiesFromList(props);
        Assert.Equal(new[] { "CSSTREAM", "Norm" }, props.ConvertAll(p => p.Name));
    }
}
