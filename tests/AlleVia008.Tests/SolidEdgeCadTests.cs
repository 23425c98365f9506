/*
 * Tests of the Solid Edge CAD client, each with a fresh temp folder and a client that must connect
 * in the constructor. Documents are empty files made by NewFile. Most tests open an assembly,
 * place one part in it, and then check occurrence counts, how replace failures are reported, the
 * visibility event or opening a file that does not exist. Dispose closes every open document
 * without saving and then deletes the folder.
 */
using System;
using System.IO;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Unicad;
using Xunit;
using CadSolidEdge = AlleVia.SMAP.Base.Cad.SolidEdge;

// Part 008's CAD client for Solid Edge (Cad.SolidEdge) as the CAD layer drives it, connected to the
// Solid Edge stand-in; the documents are files in a fresh temp folder.
public class SolidEdgeCadTests : IDisposable
{
    private readonly string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
    private readonly CadSolidEdge cad = new CadSolidEdge();

    public SolidEdgeCadTests()
    {
        Directory.CreateDirectory(dir);
        // Every test needs the connection, so a failed Connect fails the test before its body
        // runs.
        Assert.True(cad.Connect());
    }

    public void Dispose()
    {
        // The loop closes the active document once for each open document, counted at the start,
        // and saves nothing.
        for (int i = cad.DocumentsCount; i > 0; i--) cad.ActDocClose(false, DisplayAlerts.CADApp);
        Directory.Delete(dir, true);
    }

    private string NewFile(string name)
    {
        string path = Path.Combine(dir, name);
        // An empty file is enough for the path to exist. The test that opens a file that does not
        // exist depends on that difference.
        File.WriteAllText(path, "");
        return path;
    }

    [Fact]
    public void PlacedOccurrenceIsListed()
    {
        string part = NewFile("nut.par");
        cad.DocumentOpen(NewFile("frame.asm"), false, 0);
        var err = UNICAD_ADD_DOCUMENT_ERRORS.NONE;
        // Placing the first part into the new assembly is expected to return 1, and the assembly
        // then lists one occurrence.
        Assert.Equal(1, cad.pf_Place(part, false, false, ref err));
        Assert.Equal(1, cad.OccurrenceCount(1));
    }

    [Fact]
    public void ReplacingByAnIndexWithNoOccurrenceReportsAnError()
    {
        cad.DocumentOpen(NewFile("frame.asm"), false, 0);
        var err = UNICAD_ADD_DOCUMENT_ERRORS.NONE;
        Assert.Equal(1, cad.pf_Place(NewFile("nut.par"), false, false, ref err));
        // Only one occurrence exists, so index 2 has none. The failure comes back through err, not
        // as an exception.
        cad.ActDocOccurrenceReplace(2, NewFile("bolt.par"), false, false, ref err);
        Assert.NotEqual(UNICAD_ADD_DOCUMENT_ERRORS.NONE, err);
    }

    [Fact]
    public void ReplacingByAnUnknownNameThrows()
    {
        cad.DocumentOpen(NewFile("frame.asm"), false, 0);
        var err = UNICAD_ADD_DOCUMENT_ERRORS.NONE;
        Assert.Equal(1, cad.pf_Place(NewFile("nut.par"), false, false, ref err));
        // Replacing by a name that matches no occurrence throws instead of setting an error code.
        Assert.ThrowsAny<Exception>(() => cad.ActDocOccurrenceReplace("washer.par:1", NewFile("bolt.par"), false, false));
    }

    [Fact]
    public void ComponentVisibilityEventTellsWhetherTheComponentIsNowVisible()
    {
        cad.DocumentOpen(NewFile("frame.asm"), false, 0);
        var err = UNICAD_ADD_DOCUMENT_ERRORS.NONE;
        Assert.Equal(1, cad.pf_Place(NewFile("nut.par"), false, false, ref err));
        // The occurrence is taken from the active assembly document, so the event receives the
        // same object that was placed.
        object occ = ((SolidEdge.Assembly.Interop.AssemblyDocument)AlleVia.SMAP.Base.Unicad.SolidEdge.Instance.ActiveDocument).Occurrences.Item(1);

        var sink = new SEServerEmulator();
        var seen = new System.Collections.Generic.List<bool>();
        sink.evAfterComponentVisibilityChanged += (o, visible) => seen.Add(visible);
        sink.AfterChange(null, occ, default(SolidEdge.Framework.Interop.ObjectType), SolidEdge.Framework.Interop.seAssemblyChangeEventsConstants.seAssemblyComponentHide);
        sink.AfterChange(null, occ, default(SolidEdge.Framework.Interop.ObjectType), SolidEdge.Framework.Interop.seAssemblyChangeEventsConstants.seAssemblyComponentShow);
        // Hide and then show must raise false and then true, in call order.
        Assert.Equal(new[] { false, true }, seen);
    }

    [Fact]
    public void OpeningAMissingFileOpensNothingAndKeepsTheActiveDocument()
    {
        string part = NewFile("washer.par");
        cad.DocumentOpen(part, false, 0);
        cad.DocumentOpen(Path.Combine(dir, "missing.par"), false, 0);
        Assert.Equal(1, cad.DocumentsCount);
        // The failed open leaves one document and keeps the washer part active.
        Assert.Equal(part, cad.ActDocFullName);
    }
}
