/*
 * Drives the Part Finder window in CAD mode against a catalogue built in the temporary folder.
 * Each test adds categories with Catalogue.AddCategory, opens a Finder in a licence mode, and then
 * acts as a user would: it selects categories, runs queries and executes commands. Modal windows
 * are answered through Finder.Answer, which must be scheduled before the command that opens the
 * window, because the window blocks that command until it closes. Results are checked on controls
 * reached by field name, on the files written, and, in two helpers, on the pixels the controls
 * draw. Where two Finders are opened one after the other on one catalogue, the test checks what
 * the Part Finder keeps between starts.
 */
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;
using Xunit;

namespace AlleVia.SMAP.PartFinderLib.Tests
{
    public class PartFinderTests
    {
        /// <summary>
        /// Three hex bolts, with the Length values 20, 30 and 40 that their names carry. Several
        /// tests rely on this order; for example, index 1 is Hex bolt M8x30 and M10x40 is the only
        /// bolt that does not match "M8".
        /// </summary>
        private static Category Bolts(Catalogue c) =>
            c.AddCategory(@"Fasteners\Bolts\Hex bolts", "Length", new[] { "Hex bolt M8x20", "Hex bolt M8x30", "Hex bolt M10x40" }, new[] { 20.0, 30, 40 });

        /// <summary>Choosing a category lists its parts; the first is selected with its picture and its properties.</summary>
        [Fact]
        public void CategoryListsItsPartsWithPreviewAndProperties()
        {
            using (var c = new Catalogue())
            {
                Category bolts = Bolts(c);
                c.AddCategory(@"Fasteners\Nuts\Hex nuts", "Width", new[] { "Hex nut M8" }, new[] { 13.0 });
                // The picture is named after the first part and saved before the Finder opens, so
                // that part's preview has an image to load.
                using (var pic = new Bitmap(8, 8))
                    pic.Save(Path.Combine(Settings.StandardFolder, "Hex bolt M8x20.png"));
                using (var f = new Finder(new PFRTviewMode()))
                {
                    // Counts the two categories added, not their branches Fasteners, Bolts and
                    // Nuts; counting branches as well would give more than 2.
                    Assert.Equal(2, f.Core.Categories.Count);
                    // FIRST selects the category's first part, Hex bolt M8x20.
                    f.Core.SelectCategory(bolts, PFCore.SelectIDEnum.FIRST);

                    Assert.Equal(3, f.Get<DocumentListView>("dlvStdParts").GetCount());
                    DBDocument doc = f.Form.SelectedDocument;
                    Assert.Equal("Hex bolt M8x20", doc.PartName);
                    Preview preview = f.Get<PreviewTab>("ptPart").PreviewControl;
                    Assert.Same(doc, preview.Document);
                    Assert.NotNull(Finder.Get<PictureBox>(preview, "pbPicture").Image);
                    DataTable props = Finder.Get<DocValsReport>(f.Get<DocumentCatProps>("dcpPart"), "dvrProps").Table;
                    // The value is matched by its leading digits, which leaves out whatever
                    // formatting follows the number.
                    Assert.Contains(props.Rows.Cast<DataRow>(), r => (string)r["Name"] == "Length" && ((string)r["StrVal"]).StartsWith("20"));
                }
            }
        }

        /// <summary>"Properties in lists" lists the file properties; one ticked on joins the part list, ticked off leaves it.</summary>
        [Fact]
        public void PropertyTickedOnAndOffJoinsAndLeavesThePartList()
        {
            using (var c = new Catalogue())
            {
                Category bolts = Bolts(c);
                using (var f = new Finder(new PFRTviewMode()))
                {
                    f.Core.SelectCategory(bolts, PFCore.SelectIDEnum.FIRST);
                    // tick first schedules the answer to the properties dialog, then executes the
                    // command that opens it. It returns the names the dialog listed, so the caller
                    // can check what was offered. MATERIAL is the only entry it switches.
                    System.Func<bool, string[]> tick = on =>
                    {
                        string[] listed = null;
                        Finder.Answer(d =>
                        {
                            var props = Finder.Get<CheckedListBox>(d, "clbProps");
                            listed = props.Items.Cast<string>().ToArray();
                            props.SetItemChecked(props.Items.IndexOf("MATERIAL"), on);
                            Finder.Get<Button>(d, "btnOK").PerformClick();
                        });
                        f.Get<AlleVia.Common.UserInterfaces.Controls.CommandC>("cmdDocPropsToViewCol").Execute();
                        return listed;
                    };
                    // Reads the column captions of the category report again on each call, so each
                    // assertion sees the current columns.
                    System.Func<string[]> columns = () => f.Get<DocGroupReport>("dgrStdCat").Table.Columns.Cast<DataColumn>().Select(x => x.Caption).ToArray();

                    Assert.DoesNotContain("MATERIAL", columns());
                    // The listed properties include AUTHOR, a file property, besides the
                    // category's characteristics.
                    Assert.Contains("AUTHOR", tick(true));
                    Assert.Contains("MATERIAL", columns());
                    // Adding a file property keeps the characteristic column.
                    Assert.Contains("Length", columns());
                    tick(false);
                    Assert.DoesNotContain("MATERIAL", columns());
                }
            }
        }

        /// <summary>Find first and find next go through the parts whose names match, category by category, and start again.</summary>
        [Fact]
        public void FindGoesThroughMatchingParts()
        {
            using (var c = new Catalogue())
            {
                Bolts(c);
                c.AddCategory(@"Fasteners\Nuts\Hex nuts", "Width", new[] { "Hex nut M8", "Hex nut M10" }, new[] { 13.0, 17 });
                using (var f = new Finder(new PFRTviewMode()))
                {
                    // "M8" matches Hex bolt M8x20, Hex bolt M8x30 and Hex nut M8, but not M10x40
                    // or Hex nut M10, so three results are found and FindFirst selects the first
                    // of them.
                    var e = new FindManagerItem.FindEventArgs { Query = "M8" };
                    f.Core.FindFirst(null, e);
                    Assert.Equal(3, e.ResultsFound);
                    var names = new[] { f.Form.SelectedDocument.PartName }.ToList();
                    // Three FindNext calls go to M8x30, then Hex nut M8 in the next category, then
                    // back to M8x20 after the last match.
                    for (int i = 0; i < 3; i++)
                    {
                        f.Core.FindNext(null, e);
                        names.Add(f.Form.SelectedDocument.PartName);
                    }
                    Assert.Equal(new[] { "Hex bolt M8x20", "Hex bolt M8x30", "Hex nut M8", "Hex bolt M8x20" }, names);
                }
            }
        }
    

        /// <summary>
        /// Quick view is enabled for a part the query finds, opens its window on that part (the last of ten) with its
        /// name and picture, and is disabled with the preview off.
        /// </summary>
        [Fact]
        public void QuickViewOpensOnAFoundPart()
        {
            using (var c = new Catalogue())
            {
                // Ten parts, Dowel pin 8x40 to 8x49, each with diameter 8. The query finds all
                // ten, and the last one lies far down the quick-view window.
                var names = Enumerable.Range(0, 10).Select(i => "Dowel pin 8x4" + i).ToArray();
                Category pins = c.AddCategory(@"Fasteners\Dowel pins", "Diameter", names, names.Select(n => 8.0).ToArray());
                using (var f = new Finder(new PFRTviewMode()))
                {
                    var results = f.Query(pins);
                    // The last visible result is chosen, so the window has to bring a part at its
                    // far end into view.
                    results.SelectDoc(results.GetVisibleIDs().Last());
                    string name = f.Form.SelectedDocument.PartName;
                    // The picture is saved only after the selection, because the part's name is
                    // known only then.
                    using (var pic = new Bitmap(8, 8))
                        pic.Save(Path.Combine(Settings.StandardFolder, name + ".png"));
                    var quickView = f.Get<AlleVia.Common.UserInterfaces.Controls.CommandC>("cmdDocQuickView");
                    Assert.True(quickView.Enabled);

                    Preview shown = null;
                    Rectangle view = Rectangle.Empty;
                    // The answer finds the Preview whose only label shows the selected name,
                    // records the client area of the window's first control and closes the window.
                    // It is scheduled before Execute because the quick-view window opens modally.
                    Finder.Answer(q =>
                    {
                        shown = q.Controls[0].Controls.OfType<Preview>().Single(p => p.Controls.OfType<Label>().Single().Text == name);
                        view = q.Controls[0].ClientRectangle;
                        q.Close();
                    });
                    quickView.Execute();
                    // Fails when the selected part's preview lies outside the area the window
                    // shows.
                    Assert.True(view.Contains(shown.Bounds), "the selected part is out of sight");
                    Assert.NotNull(Finder.Get<PictureBox>(shown, "pbPicture").Image);

                    // Choosing the NONE preview style turns the preview off, which must disable
                    // quick view.
                    Finder.Get<ComboBox>(f.Get<PreviewTab>("ptPart").PreviewControl, "cmbStyle").SelectedItem = Preview.StyleEnum.NONE;
                    Assert.False(quickView.Enabled);
                }
            }
        }

        /// <summary>
        /// "Show in category view" on a query result, right after the start with no category shown, shows its category
        /// in the tree and the part selected in the part pane (the value matrix, a new user's default).
        /// </summary>
        [Fact]
        public void ShowInCategoryViewSelectsTheResultsCategoryAndPart()
        {
            using (var c = new Catalogue())
            {
                Category pins = c.AddCategory(@"Fasteners\Dowel pins", "Diameter", new[] { "Dowel pin 6x32", "Dowel pin 8x40" }, new[] { 6.0, 8 });
                // Its part files made, as in a catalogue in use: the pane stayed blank only for a part whose file exists.
                Catalogue.Generate(pins);
                Bolts(c);
                // A first start: no split between categories and parts kept from an earlier run, no part recalled.
                FormSet.SaveIt(Branding.AppName, "spcStd.ratio", "");
                // False shows the value matrix as the part pane instead of the part list. The last
                // standard document is cleared so that no part is recalled.
                FormSet.SaveIt(Branding.AppName, "sbStdPartVPMBtns.chkShowParts", "False");
                RegServer.SaveUserSetting(PFCore.AppName, "LastStdDoc", "");
                using (var f = new Finder(new PFRTviewMode()))
                {
                    // A category ID of zero or less means no category is shown after the start.
                    Assert.True(f.Get<Category>("cStdCat").ID <= 0);
                    var results = f.Query(pins);
                    // The second visible result is used, so the check cannot pass merely because a
                    // category's first part is selected by default.
                    results.SelectDoc(results.GetVisibleIDs()[1]);
                    DBDocument doc = f.Form.SelectedDocument;

                    f.Get<AlleVia.Common.UserInterfaces.Controls.CommandC>("cmdDocShowInCatView").Execute();
                    var tree = f.Get<AlleVia.SMAP.Controls.Visibility.CatViewer>("cvStdCats");
                    var matrix = f.Get<NewVPM>("vpmStdParts");
                    // The command must switch the left pane from the query builder to the category
                    // tree and select the pins category there. The selection must stay visible
                    // while the tree lacks focus. The value matrix must select the same part and
                    // actually draw it.
                    Assert.Same(tree, f.Get<SwitchContainer>("swcStdCatQuery").SelectedControl);
                    Assert.Equal(pins.ID, tree.SelectedNode.ID);
                    Assert.False(tree.HideSelection);
                    Assert.Equal(doc.ID, matrix.SelectedID);
                    Assert.True(OnScreen(matrix), "the part pane is blank");
                }
            }
        }

        /// <summary>Whether the control shows anything on the screen: more than one colour where it lies.</summary>
        private static bool OnScreen(Control control)
        {
            // Lets the message loop run for about 200 ms in all, so pending painting reaches the
            // screen before the capture.
            for (int i = 0; i < 10; i++)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
            Rectangle r = control.RectangleToScreen(control.ClientRectangle);
            // The capture covers the control's client area in screen coordinates.
            using (var shot = new Bitmap(r.Width, r.Height))
            {
                using (var g = Graphics.FromImage(shot))
                    g.CopyFromScreen(r.Location, Point.Empty, r.Size);
                // Compares every pixel with the top-left one. A single different pixel counts as
                // something drawn, while a pane of one colour only returns false.
                for (int x = 0; x < r.Width; x++)
                    for (int y = 0; y < r.Height; y++)
                        if (shot.GetPixel(x, y) != shot.GetPixel(0, 0)) return true;
            }
            return false;
        }

        /// <summary>The options dialog keeps what the user chose for the next time.</summary>
        [Fact]
        public void OptionsKeepTheirValues()
        {
            using (var c = new Catalogue())
            using (var f = new Finder(new PFRTviewMode()))
            {
                Finder.Answer(o =>
                {
                    // Recall is unchecked and the first page-size entry is chosen. The Show radio
                    // button is clicked through its OnClick, invoked by reflection because the
                    // method is protected, so its click handlers run as they would for a user.
                    Finder.Get<AlleVia.Common.UserInterfaces.Controls.CheckBoxC>(o, "chkRecall").Checked = false;
                    var show = Finder.Get<AlleVia.Common.UserInterfaces.Controls.RadioButtonC>(o, "rbShow");
                    typeof(Control).GetMethod("OnClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(show, new object[] { System.EventArgs.Empty });
                    Finder.Get<AlleVia.Common.UserInterfaces.Controls.ComboC>(o, "cmbDocPerPage").SelectedIndex = 0;
                    Finder.Get<AlleVia.Common.UserInterfaces.Controls.ButtonC>(o, "btnOK").PerformClick();
                });
                f.Get<AlleVia.Common.UserInterfaces.Controls.CommandC>("cmdToolOptions").Execute();

                // A new Options dialog reads the saved choices back. Index 0 of the page-size list
                // is expected to be 50.
                using (var back = new Options())
                {
                    Assert.False(Finder.Get<AlleVia.Common.UserInterfaces.Controls.CheckBoxC>(back, "chkRecall").Checked);
                    Assert.Equal(Options.AfterActionEnum.SHOW, back.AfterAction);
                    Assert.Equal(50, back.DocPerPage);
                }
            }
        }
    

        /// <summary>With Recall ticked, the part selected when the Part Finder closes is selected again at its next start.</summary>
        [Fact]
        public void LastPartIsRecalledAtTheNextStart()
        {
            using (var c = new Catalogue())
            {
                Category bolts = Bolts(c);
                // The part list shown, not the value matrix.
                FormSet.SaveIt(Branding.AppName, "sbStdPartVPMBtns.chkShowParts", "True");
                using (var f = new Finder(new PFRTviewMode()))
                {
                    // Recall is ticked through the options dialog before a part is chosen, so
                    // closing this Finder keeps the selection.
                    Finder.Answer(o =>
                    {
                        Finder.Get<AlleVia.Common.UserInterfaces.Controls.CheckBoxC>(o, "chkRecall").Checked = true;
                        Finder.Get<AlleVia.Common.UserInterfaces.Controls.ButtonC>(o, "btnOK").PerformClick();
                    });
                    f.Get<AlleVia.Common.UserInterfaces.Controls.CommandC>("cmdToolOptions").Execute();
                    f.Core.SelectCategory(bolts, PFCore.SelectIDEnum.FIRST);
                    var parts = f.Get<DocumentListView>("dlvStdParts");
                    // Index 1 is Hex bolt M8x30, not the part FIRST selects, so the second Finder
                    // can show it only by recalling it.
                    parts.SelectDoc(parts.GetVisibleIDs()[1]);
                    Assert.Equal("Hex bolt M8x30", f.Form.SelectedDocument.PartName);
                }
                // The first Finder's Dispose has closed the Part Finder. This second Finder starts
                // again on the same catalogue.
                using (var f = new Finder(new PFRTviewMode()))
                {
                    Assert.Equal("Hex bolt M8x30", f.Form.SelectedDocument.PartName);
                    var tree = f.Get<AlleVia.SMAP.Controls.Visibility.CatViewer>("cvStdCats");
                    var parts = f.Get<DocumentListView>("dlvStdParts");
                    Assert.Equal(bolts.ID, tree.SelectedNode.ID);
                    Assert.Equal(f.Form.SelectedDocument.ID, parts.SelectedID);
                    // The recalled row must also be drawn highlighted, checked through the pixel
                    // colour of its first shown cell.
                    Assert.Equal(SystemColors.Highlight.ToArgb(), CellColor(parts));

                    // A parent branch empties the part list; the category chosen again fills it.
                    var branch = tree.SelectedNode;
                    tree.SelectedNode = (AlleVia.SMAP.Base.CatNode)branch.Parent;
                    Assert.Same(branch.Parent, tree.SelectedNode);
                    tree.SelectedNode = branch;
                    // After the category is chosen again, the flag must be false and all three
                    // bolts listed again.
                    Assert.False(f.Get<bool>("_VPMControlCollapsed"));
                    Assert.Equal(3, parts.GetCount());
                }
            }
        }

        /// <summary>The colour a grid shows at the left of its current row's first shown cell.</summary>
        private static int CellColor(C1.Win.C1FlexGrid.C1FlexGrid grid)
        {
            // The first visible column at or to the right of the fixed columns.
            int col = grid.Columns.Cast<DataGridViewColumn>().First(x => x.Visible && x.Index >= grid.Cols.Fixed).Index;
            Rectangle cell = grid.GetCellDisplayRectangle(col, grid.Row, false);
            // Fails when the row is scrolled out of view, because the sample would then read some
            // other part of the grid.
            Assert.True(grid.ClientRectangle.Contains(cell), "the row is out of sight");
            using (var shot = new Bitmap(grid.Width, grid.Height))
            {
                grid.DrawToBitmap(shot, new Rectangle(Point.Empty, grid.Size));
                // The pixel is sampled two pixels right of the cell's left edge, at half its
                // height.
                return shot.GetPixel(cell.X + 2, cell.Y + cell.Height / 2).ToArgb();
            }
        }

        /// <summary>A part is bookmarked once and listed with the bookmarks until it is removed again.</summary>
        [Fact]
        public void PartBookmarksAreAddedAndRemoved()
        {
            using (var c = new Catalogue())
            {
                Category bolts = Bolts(c);
                using (var f = new Finder(new PFRTviewMode()))
                {
                    f.Core.SelectCategory(bolts, PFCore.SelectIDEnum.FIRST);
                    DBDocument doc = f.Form.SelectedDocument;
                    var bookmarks = f.Get<DocumentListView>("dlvBookmarks");
                    // CanDocBookmark is true before the part is added and false after, so a part
                    // cannot be bookmarked twice. RemoveDocBookmarks then empties the list.
                    Assert.True(f.Core.CanDocBookmark());

                    f.Get<AlleVia.Common.UserInterfaces.Controls.CommandC>("cmdDocAddBookmark").Execute();
                    Assert.Equal(new[] { doc.ID }, bookmarks.GetVisibleIDs());
                    Assert.False(f.Core.CanDocBookmark());

                    f.Core.RemoveDocBookmarks(new[] { doc.ID });
                    Assert.Empty(bookmarks.GetVisibleIDs());
                }
            }
        }

        /// <summary>The part list is exported to HTML and text, where the licence mode allows export.</summary>
        [Fact]
        public void PartListIsExportedWhereTheModeAllows()
        {
            using (var c = new Catalogue())
            {
                Category bolts = Bolts(c);
                using (var f = new Finder(new PFRTviewMode()))
                {
                    f.Core.SelectCategory(bolts, PFCore.SelectIDEnum.FIRST);
                    // The view mode disables export. The second Finder, in PFSmode, enables it.
                    Assert.False(f.Get<AlleVia.Common.UserInterfaces.Controls.CommandC>("cmdDocExport").Enabled);
                }
                using (var f = new Finder(new PFSmode()))
                {
                    f.Core.SelectCategory(bolts, PFCore.SelectIDEnum.FIRST);
                    Assert.True(f.Get<AlleVia.Common.UserInterfaces.Controls.CommandC>("cmdDocExport").Enabled);
                    // Mono's dialog opens in the folder it remembers from an earlier run, else on the desktop.
                    Directory.CreateDirectory(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory));
                    // For each format, the answer types the target path into the save dialog's
                    // editable combo box and clicks Save. It is scheduled before the export
                    // command opens the dialog. The file must then contain the last bolt, M10x40.
                    foreach (string ext in new[] { "html", "txt" })
                    {
                        string file = Path.Combine(c.Folder, "parts." + ext);
                        Finder.Answer(d =>
                        {
                            d.Controls.OfType<ComboBox>().First(x => x.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
                            d.Controls.OfType<Button>().First(b => b.Text == "Save").PerformClick();
                        });
                        f.Get<AlleVia.Common.UserInterfaces.Controls.CommandC>(ext == "html" ? "cmdDocExportHTML" : "cmdDocExportText").Execute();
                        Assert.Contains("Hex bolt M10x40", File.ReadAllText(file));
                    }
                }
            }
        }
    

        /// <summary>
        /// A query on a characteristic of the checked categories lists the matching parts page by
        /// page, with the number of parts per page the options give.
        /// </summary>
        [Fact]
        public void QueryByPropertyListsTheMatchesPageByPage()
        {
            using (var c = new Catalogue())
            {
                var names = Enumerable.Range(1, 60).Select(i => "Pin 4x" + i).ToArray();
                Category pins = c.AddCategory(@"Fasteners\Pins", "Length", names, Enumerable.Range(1, 60).Select(i => (double)i).ToArray());
                using (var f = new Finder(new PFRTviewMode()))
                {
                    // Sets the page size directly on the options PFCore holds, without the dialog.
                    // Index 0 is 50 per page.
                    Finder.Get<AlleVia.Common.UserInterfaces.Controls.ComboC>(f.Core.PFCoreOptions, "cmbDocPerPage").SelectedIndex = 0;
                    // The lengths run from 1 to 60, and Length <= 55 keeps 55 parts. Page 1 shows
                    // 50 of them and page 2 the remaining 5, so there are two pages.
                    var results = f.Query(pins, "Length", "<=", "55");
                    Pager pages = f.Get<Pager>("pgStdQueryRes");
                    Assert.Equal(2, pages.PageCount);
                    Assert.Equal(50, results.GetCount());
                    pages.NextPage();
                    Assert.Equal(5, results.GetCount());
                }
            }
        }

        /// <summary>A query on a file property (the author, which generation writes) lists only the checked category's parts.</summary>
        [Fact]
        public void QueryByAuthorListsOnlyTheCheckedCategory()
        {
            using (var c = new Catalogue())
            {
                Category pins = c.AddCategory(@"Fasteners\Dowel pins", "Diameter", new[] { "Dowel pin 4", "Dowel pin 5" }, new[] { 4.0, 5 });
                Category springs = c.AddCategory(@"Springs\Compression springs", "FreeLength", new[] { "Spring 20" }, new[] { 20.0 });
                // Both categories are generated, so both have the author property. The spring then
                // has the same author as the pins and must still be left out.
                Catalogue.Generate(pins);
                Catalogue.Generate(springs);
                using (var f = new Finder(new PFRTviewMode()))
                {
                    var results = f.Query(pins, "AUTHOR", "=", SystemInformation.UserName);
                    // The result must hold exactly the IDs of the pins category. Both ID lists are
                    // sorted before the comparison, so the order of the results does not matter.
                    Assert.Equal(pins.DocbyID.Keys.Cast<object>().Select(System.Convert.ToInt32).OrderBy(i => i), results.GetVisibleIDs().OrderBy(i => i));
                }
            }
        }
    

        /// <summary>
        /// The CAD actions against the Solid Edge stand-in: a part is opened; placed into the active
        /// assembly with the variant values the user confirms written into its file; the selected
        /// occurrence is replaced by another part, and its variant is modified.
        /// </summary>
        [Fact]
        public void PartIsOpenedPlacedReplacedAndModifiedInTheCad()
        {
            using (var c = new Catalogue())
            {
                // The last argument names the CAD variable L. Length then becomes a variable
                // characteristic, and placing a part asks for its variant values.
                Category bolts = c.AddCategory(@"Fasteners\Bolts\Hex bolts", "Length", new[] { "Hex bolt M8x20", "Hex bolt M8x30" }, new[] { 20.0, 30 }, "L");
                Catalogue.Generate(bolts);
                string asm = Path.Combine(Settings.WorkingFolder, "frame.asm");
                File.WriteAllText(asm, "");
                var cad = AlleVia.SMAP.Base.Cad.CadServer.CADMan;
                using (var f = new Finder(new PFSmode()))
                {
                    var act = (ActionCAD)f.Form.ActionControl;
                    var parts = f.Get<DocumentListView>("dlvStdParts");
                    System.Func<string, AlleVia.SMAP.Base.Controls.ToolTip.Button> button = name => Finder.Get<AlleVia.SMAP.Base.Controls.ToolTip.Button>(act, name);
                    // variant schedules the answer to the EditVariant dialog. Given a value, it
                    // types that value into the value cell of the first non-fixed row before
                    // clicking OK. Given null, it accepts the values shown.
                    System.Action<string> variant = value => Finder.Answer(d =>
                    {
                        var v = (EditVariant)d;
                        if (value != null)
                        {
                            var grid = Finder.Get<EditPropertyGrid>(v, "epgVariant");
                            grid.StartEditing(grid.Rows.Fixed, grid.Cols[grid.ValueColumn].Index);
                            grid.Editor.Text = value;
                        }
                        Finder.Get<AlleVia.Common.UserInterfaces.Controls.ButtonC>(v, "btnOK").PerformClick();
                    });
                    // Reads the Length custom property written into a part file.
                    System.Func<string, string> length = file => { var pm = new PropMan(); pm.ReadFile(file); return pm.GetCustom("Length"); };
                    // A part with variants is placed as a copy in the working folder.
                    System.Func<string, string> copy = file => Path.Combine(Settings.WorkingFolder, Path.GetFileName(file));

                    f.Core.SelectCategory(bolts, PFCore.SelectIDEnum.FIRST);
                    string m8x20 = f.Form.SelectedDocument.FilePath;
                    // Open makes the selected part the active CAD document. The path comparison
                    // ignores case.
                    button("btnOpen").PerformClick();
                    Assert.Equal(m8x20, cad.ActDocFullName, true);

                    // With the assembly open, RefreshButtons updates the action buttons. Placing
                    // then adds a single occurrence, a copy in the working folder whose Length
                    // starts with 20.
                    cad.DocumentOpen(asm);
                    act.RefreshButtons();
                    variant(null);
                    button("btnPlace").PerformClick();
                    var asmDoc = (AlleVia.SMAP.Base.Unicad.CADAsmDocumentBase)AlleVia.SMAP.Base.PDMCad.CADMaster.ActiveDocument;
                    var occ = Assert.Single(asmDoc.GetAllOccurrences());
                    Assert.Equal(copy(m8x20), occ.FullName, true);
                    Assert.StartsWith("20", length(occ.FullName));

                    // With the occurrence selected and the second bolt chosen, Replace swaps the
                    // part. The assembly still holds one occurrence, now the M8x30 copy.
                    occ.AddToSelectSet(true);
                    parts.SelectDoc(parts.GetVisibleIDs()[1]);
                    string m8x30 = f.Form.SelectedDocument.FilePath;
                    act.RefreshButtons();
                    variant(null);
                    button("btnReplace").PerformClick();
                    occ = Assert.Single(asmDoc.GetAllOccurrences());
                    Assert.Equal(copy(m8x30), occ.FullName, true);

                    occ.AddToSelectSet(true);
                    // Makes the action panel take up the CAD selection, which is expected to put
                    // it into modify mode.
                    f.Form.OnCADRefresh();
                    Assert.True(act.IsModify);
                    // Typing 35 in the variant dialog must rewrite the Length of the placed file.
                    variant("35");
                    button("btnModify").PerformClick();
                    Assert.StartsWith("35", length(Assert.Single(asmDoc.GetAllOccurrences()).FullName));
                }
            }
        }

        /// <summary>The Part Editor command edits the selected part where the licence mode allows editing.</summary>
        [Fact]
        public void PartEditorCommandFollowsTheMode()
        {
            using (var c = new Catalogue())
            {
                Category bolts = Bolts(c);
                Catalogue.Generate(bolts);
                using (var f = new Finder(new PFRTviewMode()))
                {
                    f.Core.SelectCategory(bolts, PFCore.SelectIDEnum.FIRST);
                    // The view mode disables the Part Editor command.
                    Assert.False(f.Get<AlleVia.Common.UserInterfaces.Controls.CommandC>("cmdToolPartEd").Enabled);
                }
                using (var f = new Finder(new PFSmode()))
                {
                    f.Core.SelectCategory(bolts, PFCore.SelectIDEnum.FIRST);
                    var edit = f.Get<AlleVia.Common.UserInterfaces.Controls.CommandC>("cmdToolPartEd");
                    Assert.True(edit.Enabled);
                    Form editor = null;
                    // Each modal window that comes is closed. The answer keeps waiting until the
                    // closed window is the EditorForm, passing over any windows before it, and
                    // then records that window.
                    Finder.Answer(e =>
                    {
                        e.Close();
                        if (!(e is AlleVia.SMAP.PartEditor.EditorForm)) return false;
                        editor = e;
                        return true;
                    });
                    edit.Execute();
                    // editor stays null if the Part Editor's window never opened.
                    Assert.NotNull(editor);
                }
            }
        }
    }
}
