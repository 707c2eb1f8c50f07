using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyCatalog.Addresses;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.CyCatalog.Tests
{
    /// <summary>
    /// The catalog's jobs in the program's window: its shipped folders, symbols and object groups dropped from it on
    /// a plan, the addresses view. The test folder is the catalog root (App.config), with the shipped folders.
    /// </summary>
    public class CatalogJobTests
    {
        /// <summary>Each content tab shows its shipped folder, and the folder, opened by a double click, the item the
        /// program wrote.</summary>
        [Fact]
        public void TheCatalogListsItsShippedFolders()
        {
            ProgramWindow.Run(window =>
            {
                foreach (var shipped in new[] { new[] { "Objects", "Box.cyg" }, new[] { "Graphics2D", "Square.cys" }, new[] { "ObjectGroups", "Square.cyo" } })
                {
                    CatalogListView list = ShowCategory(window, shipped[0]);
                    CatalogListViewItem folder = list.Items.Cast<CatalogListViewItem>().Single(item => !item.IsDirUp && item.IsDir && Path.GetFileName(item.FileName) == "Basics");
                    Assert.Equal(Path.Combine(Root, shipped[0], "Basics"), Path.GetFullPath(folder.FileName));
                    folder.Selected = true;
                    typeof(Control).GetMethod("OnDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(list, new object[] { EventArgs.Empty });
                    Assert.Equal(Path.Combine(Root, shipped[0], "Basics"), Path.GetFullPath(list.CurrentPath));
                    Assert.Contains(shipped[1], Files(list));
                }
            });
        }

        /// <summary>The catalog tab's list fills the catalog beside its toolbars; the producer and address views
        /// stay hidden behind it.</summary>
        [Fact]
        public void TheCatalogListFillsItsPlace()
        {
            ProgramWindow.Run(window =>
            {
                CatalogListView list = ShowCategory(window, "Objects");
                Catalog catalog = ProgramWindow.AllControls(window).OfType<Catalog>().Single();
                UltraToolbarsDockArea[] areas = catalog.Controls.OfType<UltraToolbarsDockArea>().ToArray();
                Func<DockStyle, Rectangle> area = dock => areas.Single(a => a.Dock == dock).Bounds;
                Assert.Equal(Rectangle.FromLTRB(area(DockStyle.Left).Right, area(DockStyle.Top).Bottom, area(DockStyle.Right).Left, area(DockStyle.Bottom).Top), list.Bounds);
                Assert.Equal(new Control[] { list }, catalog.Controls.Cast<Control>().Where(c => c.Visible && !(c is UltraToolbarsDockArea)));
            });
        }

        /// <summary>The materials and textures tabs list their shipped folders' material and texture; dropped on a plan
        /// neither is placed (a material or texture replaces the one of a construction element under the cursor,
        /// and a plan shows no materials).</summary>
        [Fact]
        public void MaterialsAndTexturesAreListedInTheirTabsAndNotPlacedOnAPlan()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewPlan(window);
                int objects = view.ActiveFoil.BaseObjectList.Count;
                foreach (var shipped in new[] { new[] { "Materials", "BrickRed.mat" }, new[] { "Textures", "Bricks.jpg" } })
                {
                    CatalogListView list = ShowCategory(window, shipped[0]);
                    list.CurrentPath = Path.Combine(Root, shipped[0], "Basics");
                    Assert.Equal(shipped[1], Assert.Single(Files(list)));

                    Assert.Equal(DragDropEffects.Copy, Drop(view, Path.Combine(list.CurrentPath, shipped[1])));
                    Assert.True(view.Document.ToolStack.IsEmpty);
                    Assert.Equal(objects, view.ActiveFoil.BaseObjectList.Count);
                }
            });
        }

        /// <summary>Objects selected on a plan are saved as a symbol into the 2D graphics folder; the catalog lists
        /// the symbol, and dropped from there on the plan it is placed at the point clicked.</summary>
        [Fact]
        public void ASavedSymbolIsListedAndPlacedByDrop()
        {
            string symbol = Path.Combine(Root, "Graphics2D", "Basics", "Saved" + Guid.NewGuid().ToString("N") + ".cys");
            try
            {
                ProgramWindow.Run(window =>
                {
                    View2D view = NewPlan(window);
                    Document doc = view.Document;
                    var lines = new SelectionList();
                    foreach (double x in new[] { 0.0, 2.0 })
                    {
                        var line = new BaseLine(doc, true, new CyMath.Vector3(x, 0, 0), new CyMath.Vector3(x + 1, 1, 0), new Line2DProperties(typeof(BaseLine)));
                        doc.InsertExclusively(line, view.ViewMap, "Line");
                        lines.Add(new Selection(line, 0.0));
                    }
                    doc.SelectObjects(lines, true);
                    ((ViewMan2D)((ViewMap2D)view.ViewMap).ViewMan).SaveSelectedObjectsAsSymbol(symbol, null);

                    CatalogListView list = ShowCategory(window, "Graphics2D");
                    list.CurrentPath = Path.GetDirectoryName(symbol);
                    string listed = list.Items.Cast<CatalogListViewItem>().Single(item => !item.IsDirUp && Path.GetFullPath(item.FileName) == symbol).FileName;

                    Drop(view, listed);
                    Assert.IsType<ToolPlaceSymbol>(doc.ToolStack.Peek());
                    ProgramWindow.Point(10, 5);
                    BSymbol placed = view.ActiveFoil.BaseObjectList.Cast<object>().OfType<BSymbol>().Single();
                    Assert.Equal(symbol, placed.FileName);
                    Assert.Equal(2, placed.V2DObjects.Cast<object>().Count(o => o.GetType().Name == "V2DLine"));
                });
            }
            finally
            {
                File.Delete(symbol);
            }
        }

        /// <summary>The shipped object group, listed in its tab and dropped on a plan, places its lines where the
        /// user clicks, each placement a copy of its own.</summary>
        [Fact]
        public void AnObjectGroupIsPlacedByDrop()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewPlan(window);
                CatalogListView list = ShowCategory(window, "ObjectGroups");
                list.CurrentPath = Path.Combine(Root, "ObjectGroups", "Basics");

                Drop(view, Assert.Single(Files(list).Select(file => Path.Combine(list.CurrentPath, file))));
                Assert.IsType<ToolPlaceObjectGroup>(view.Document.ToolStack.Peek());
                ProgramWindow.Point(20, 10);
                BaseLine[] placed = view.ActiveFoil.BaseObjectList.Cast<object>().OfType<BaseLine>().ToArray();
                Assert.Equal(5, placed.Length);
                Assert.Contains(placed, line => line.StartPoint == new CyMath.Vector3(19.5, 9.5, 0));
                // placed again: Undo takes back the last placement (both carried the file's object identities)
                ProgramWindow.Point(30, 10);
                window.InvokeToolClickEvent("Undo");
                Assert.Equal(placed.Select(line => line.StartPoint), view.ActiveFoil.BaseObjectList.Cast<object>().OfType<BaseLine>().Select(line => line.StartPoint));
            });
        }

        /// <summary>The shipped object group (2D lines only), double-clicked in its tab, opens its info page with
        /// its name and file.</summary>
        [Fact]
        public void AnObjectGroupsInfoPageShowsItsData()
        {
            ProgramWindow.Run(window =>
            {
                CatalogListView list = ShowCategory(window, "ObjectGroups");
                list.CurrentPath = Path.Combine(Root, "ObjectGroups", "Basics");
                CatalogListViewItem group = list.Items.Cast<CatalogListViewItem>().Single(item => !item.IsDirUp && !item.IsDir && Path.GetFileName(item.FileName) == "Square.cyo");
                group.Selected = true;
                Control[] page = null;
                ProgramWindow.Answering(form =>
                {
                    page = ProgramWindow.AllControls(form).ToArray();
                    return (Button)form.CancelButton;
                }, () => typeof(Control).GetMethod("OnDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(list, new object[] { EventArgs.Empty }));
                Assert.Equal(group.Text, page.Single(c => c.Name == "lblProductValue").Text);
                Assert.Equal(group.FileName, page.Single(c => c.Name == "lblPathValue").Text);
            });
        }

        /// <summary>The shipped object, double-clicked in the objects tab, opens its info page with its name and
        /// file.</summary>
        [Fact]
        public void AnObjectsInfoPageShowsItsData()
        {
            ProgramWindow.Run(window =>
            {
                CatalogListView list = ShowCategory(window, "Objects");
                list.CurrentPath = Path.Combine(Root, "Objects", "Basics");
                CatalogListViewItem box = list.Items.Cast<CatalogListViewItem>().Single(item => !item.IsDirUp && !item.IsDir && Path.GetFileName(item.FileName) == "Box.cyg");
                box.Selected = true;
                Control[] page = null;
                ProgramWindow.Answering(form =>
                {
                    page = ProgramWindow.AllControls(form).ToArray();
                    return (Button)form.CancelButton;
                }, () => typeof(Control).GetMethod("OnDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(list, new object[] { EventArgs.Empty }));
                Assert.NotNull(page);
                Assert.Equal(box.Text, page.Single(c => c.Name == "lblProductValue").Text);
                Assert.Equal(box.FileName, page.Single(c => c.Name == "lblPathValue").Text);
            });
        }

        /// <summary>The shipped object, which has no roof panel data, in the objects tab: on the roof panel page of its
        /// data dialog (the context menu's Edit data...) the user adds the first contour point (New, the point dialog confirmed); the
        /// point list shows it. The page had no contour yet, and the point was lost (NullReferenceException).</summary>
        [Fact]
        public void TheFirstContourPointOfARoofPanelIsAdded()
        {
            ProgramWindow.Run(window =>
            {
                CatalogListView list = ShowCategory(window, "Objects");
                list.CurrentPath = Path.Combine(Root, "Objects", "Basics");
                list.Items.Cast<CatalogListViewItem>().Single(item => !item.IsDirUp && !item.IsDir && Path.GetFileName(item.FileName) == "Box.cyg").Selected = true;
                bool added = false;
                string[] points = null;
                ProgramWindow.Answering(form =>
                {
                    if (!(form is ChunkEditDialog))
                        return ProgramWindow.Confirm(form);
                    // the dialog waits while the point dialog is open
                    if (System.Windows.Forms.Application.OpenForms.Cast<Form>().Count(f => f.Modal && f.Visible) > 1)
                        return null;
                    if (!added)
                    {
                        ComboBox types = ProgramWindow.AllControls(form).OfType<ComboBox>().Single(c => c.Name == "cboChunkType");
                        types.SelectedIndex = types.Items.Cast<ChunkData.ChunkDataComboBoxItem>().ToList().FindIndex(item => item.Text == "Roof panel");
                        added = true;
                        return ProgramWindow.AllControls(form).OfType<Button>().Single(b => b.Name == "btnNew");
                    }
                    points = ProgramWindow.AllControls(form).OfType<ListBox>().Single(c => c.Name == "contourPointList").Items.Cast<string>().ToArray();
                    return (Button)form.CancelButton;
                }, ContextMenuItem(window, "Edit data...").PerformClick);
                Assert.Equal(new[] { string.Format("{0}, {1}", 0.0.ToString("f16"), 0.0.ToString("f16")) }, points);
            });
        }

        /// <summary>A file of no kind the plan takes is refused: the drag over the plan shows no drop, and nothing
        /// is started or added.</summary>
        [Fact]
        public void ADroppedTextFileIsRefused()
        {
            string text = Path.Combine(Root, "Notes" + Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllText(text, "not a drawing");
            try
            {
                ProgramWindow.Run(window =>
                {
                    View2D view = NewPlan(window);
                    int objects = view.ActiveFoil.BaseObjectList.Count;
                    Assert.Equal(DragDropEffects.None, Drop(view, text));
                    Assert.True(view.Document.ToolStack.IsEmpty);
                    Assert.Equal(objects, view.ActiveFoil.BaseObjectList.Count);
                });
            }
            finally
            {
                File.Delete(text);
            }
        }

        /// <summary>The addresses view lists the address of the shipped address database that its search dialog
        /// finds.</summary>
        [Fact]
        public void TheAddressesViewListsTheAddressItsSearchFinds()
        {
            ProgramWindow.Run(window =>
            {
                window.ShowCatalogPage();
                Catalog catalog = ProgramWindow.AllControls(window).OfType<Catalog>().Single();
                Click(catalog, "Architects");
                Click(catalog, "SearchPlaner");
                Form search = window.OwnedForms.Single(form => form.GetType().Name == "AddressSearchForm");
                ProgramWindow.AllControls(search).OfType<Button>().Single(button => button.Name == "btnStartSearch").PerformClick();
                ListView addresses = ProgramWindow.AllControls(catalog).OfType<AdressDataInfoControl>().Single().Controls.OfType<ListView>().Single();
                Assert.Contains(addresses.Items.Cast<ListViewItem>(), item => item.Text == "Example Planning Office" && item.SubItems[3].Text == "Example Town");
                search.Close();
                Click(catalog, "Catalog");
            });
        }

        /// <summary>A symbol's name changed through the 2D graphics tab's context menu (its dialog, the name typed, OK)
        /// is written into the symbol's file.</summary>
        [Fact]
        public void ASymbolsChangedNameIsWritten()
        {
            string symbol = Path.Combine(Root, "Graphics2D", "Basics", "Renamed" + Guid.NewGuid().ToString("N") + ".cys");
            File.Copy(Path.Combine(Root, "Graphics2D", "Basics", "Square.cys"), symbol);
            try
            {
                ProgramWindow.Run(window =>
                {
                    CatalogListView list = ShowCategory(window, "Graphics2D");
                    list.CurrentPath = Path.GetDirectoryName(symbol);
                    list.Items.Cast<CatalogListViewItem>().Single(item => !item.IsDirUp && Path.GetFullPath(item.FileName) == symbol).Selected = true;
                    ContextMenu menu = ProgramWindow.AllControls(window).OfType<Catalog>().Single().ContextMenu;
                    typeof(Menu).Assembly.GetType("System.Windows.Forms.ContextMenu").GetMethod("OnPopup", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(menu, new object[] { EventArgs.Empty });
                    MenuItem rename = menu.MenuItems.Cast<MenuItem>().Single(item => item.Text == "Change symbol name...");
                    ProgramWindow.Answering(form =>
                    {
                        ProgramWindow.AllControls(form).Single(c => c.Name == "txtLogicalName").Text = "Renamed square";
                        return (Button)form.AcceptButton;
                    }, rename.PerformClick);
                });
                TorvolioFile file = new TorvolioFile();
                file.Read(symbol);
                string name = null;
                foreach (FileChunk chunk in file.Chunks)
                    if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW)
                        TorvolioFile.DecodePreviewChunk(chunk, out name);
                Assert.Equal("Renamed square", name);
            }
            finally
            {
                File.Delete(symbol);
            }
        }

        /// <summary>In a symbol's data dialog (the 2D graphics tab's context menu) an info is added and the PDF the
        /// symbol holds is added again; the user cancels the question whether to add it, then confirms again and
        /// answers it with No (replace): the symbol holds the info once.</summary>
        [Fact]
        public void ASymbolsDataAddedBeforeACancelledQuestionIsWrittenOnce()
        {
            string symbol = Path.Combine(Root, "Graphics2D", "Basics", "Data" + Guid.NewGuid().ToString("N") + ".cys");
            File.Copy(Path.Combine(Root, "Graphics2D", "Basics", "Square.cys"), symbol);
            TorvolioFile file = new TorvolioFile();
            file.Read(symbol);
            file.Chunks.Add(new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_PDF) { ChunkData = new byte[] { 1, 2, 3 } });
            file.Write(symbol);
            try
            {
                ProgramWindow.Run(window =>
                {
                    CatalogListView list = ShowCategory(window, "Graphics2D");
                    list.CurrentPath = Path.GetDirectoryName(symbol);
                    list.Items.Cast<CatalogListViewItem>().Single(item => !item.IsDirUp && Path.GetFullPath(item.FileName) == symbol).Selected = true;
                    var answers = new System.Collections.Generic.Queue<string>(new[] { "Cancel", "No" });
                    bool chosen = false;
                    ProgramWindow.Answering(form =>
                    {
                        if (!(form is SymbolChunkEditDialog))
                        {
                            string answer = answers.Dequeue();
                            return form.Controls.Cast<Control>().Concat(ProgramWindow.AllControls(form)).OfType<Button>().First(b => b.Text.Replace("&", "") == answer);
                        }
                        // the dialog waits while its question is open
                        if (System.Windows.Forms.Application.OpenForms.Cast<Form>().Count(f => f.Modal && f.Visible) > 1)
                            return null;
                        if (!chosen)
                        {
                            ComboBox types = ProgramWindow.AllControls(form).OfType<ComboBox>().Single(c => c.Name == "cboChunkType");
                            ComboBox operations = ProgramWindow.AllControls(form).OfType<ComboBox>().Single(c => c.Name == "cboOperation");
                            foreach (int type in new[] { 0, 1 })
                            {
                                types.SelectedIndex = type;
                                operations.SelectedIndex = 1;
                            }
                            chosen = true;
                        }
                        return ProgramWindow.Confirm(form);
                    }, ContextMenuItem(window, "Edit data...").PerformClick);
                    Assert.Empty(answers);
                });
                file = new TorvolioFile();
                file.Read(symbol);
                int infos = 0;
                foreach (FileChunk chunk in file.Chunks)
                    if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
                        infos++;
                Assert.Equal(1, infos);
            }
            finally
            {
                File.Delete(symbol);
            }
        }

        /// <summary>The shipped texture, double-clicked in the textures tab, opens its info page with its name, size and
        /// file; its context menu's Assign image size asks to assign the texture's size.</summary>
        [Fact]
        public void ATexturesInfoPageOpensAndItsImageSizeIsOffered()
        {
            ProgramWindow.Run(window =>
            {
                CatalogListView list = ShowCategory(window, "Textures");
                list.CurrentPath = Path.Combine(Root, "Textures", "Basics");
                CatalogListViewItem bricks = list.Items.Cast<CatalogListViewItem>().Single(item => !item.IsDirUp && Path.GetFileName(item.FileName) == "Bricks.jpg");
                bricks.Selected = true;
                Control[] page = null;
                ProgramWindow.Answering(form =>
                {
                    page = ProgramWindow.AllControls(form).ToArray();
                    return (Button)form.CancelButton;
                }, () => typeof(Control).GetMethod("OnDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(list, new object[] { EventArgs.Empty }));
                Assert.NotNull(page);
                Assert.Equal(bricks.FileName, page.Single(c => c.Name == "lblPathValue").Text);
                Assert.Equal("Bricks", page.Single(c => c.Name == "txtName").Text);
                Assert.Equal(1.0, ((NumericEditor)page.Single(c => c.Name == "numWidth")).Value);

                // the user thinks better of it: Cancel leaves the folder's image data as it is
                Assert.Equal(new[] { "Assign image size: Assign the image size 1 x 1 to the texture?" },
                    ProgramWindow.Answering("Cancel", ContextMenuItem(window, "Assign image size").PerformClick));
            });
        }

        /// <summary>The snap dialog of the shipped box (the objects tab's context menu) lists its corners once each;
        /// OK without a change writes them so: opened again it lists the same points.</summary>
        [Fact]
        public void TheSnapDialogsOkKeepsTheObjectsSnapPoints()
        {
            string box = Path.Combine(Root, "Objects", "Basics", "Snapped" + Guid.NewGuid().ToString("N") + ".cyg");
            File.Copy(Path.Combine(Root, "Objects", "Basics", "Box.cyg"), box);
            try
            {
                ProgramWindow.Run(window =>
                {
                    CatalogListView list = ShowCategory(window, "Objects");
                    list.CurrentPath = Path.GetDirectoryName(box);
                    list.Items.Cast<CatalogListViewItem>().Single(item => !item.IsDirUp && Path.GetFullPath(item.FileName) == box).Selected = true;
                    var shown = new System.Collections.Generic.List<string[]>();
                    for (int time = 0; time < 2; time++)
                        ProgramWindow.Answering(form =>
                        {
                            shown.Add(ProgramWindow.AllControls(form).OfType<ListBox>().Single().Items.Cast<string>().ToArray());
                            return ProgramWindow.Confirm(form);
                        }, ContextMenuItem(window, "Edit snap points...").PerformClick);
                    // the box's 8 corners, each once, and after the OK the same
                    Assert.Equal(new[] { 8, 8 }, shown.Select(points => points.Length));
                    Assert.Equal(shown[0].Distinct(), shown[1]);
                });
            }
            finally
            {
                File.Delete(box);
            }
        }

        /// <summary>A folder's name changed through its properties (the objects tab's context menu, the name typed, OK)
        /// is written into the folder's path file, also when the folder has no image.</summary>
        [Fact]
        public void AFoldersChangedNameIsWrittenWithoutAnImage()
        {
            string folder = Path.Combine(Root, "Objects", "Folder" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                ProgramWindow.Run(window =>
                {
                    CatalogListView list = ShowCategory(window, "Objects");
                    list.Items.Cast<CatalogListViewItem>().Single(item => !item.IsDirUp && Path.GetFullPath(item.FileName) == folder).Selected = true;
                    ProgramWindow.Answering(form =>
                    {
                        ProgramWindow.AllControls(form).Single(c => c.Name == "txtName").Text = "Renamed folder";
                        return (Button)form.AcceptButton;
                    }, ContextMenuItem(window, "Folder properties...").PerformClick);
                });
                using (PathFile file = new PathFile())
                {
                    Assert.True(file.Read(folder + ".path"));
                    Assert.Equal("Renamed folder", file.Name);
                }
            }
            finally
            {
                Directory.Delete(folder);
                File.Delete(folder + ".path");
            }
        }

        /// <summary>The data dialog of an object file that does not load (the objects tab's context menu) opens, with
        /// no object in its preview, and is cancelled.</summary>
        [Fact]
        public void TheDataDialogOfAnObjectThatDoesNotLoadOpens()
        {
            string broken = Path.Combine(Root, "Objects", "Basics", "Broken" + Guid.NewGuid().ToString("N") + ".cyg");
            File.WriteAllText(broken, "not an object");
            try
            {
                ProgramWindow.Run(window =>
                {
                    CatalogListView list = ShowCategory(window, "Objects");
                    list.CurrentPath = Path.GetDirectoryName(broken);
                    list.Items.Cast<CatalogListViewItem>().Single(item => !item.IsDirUp && Path.GetFullPath(item.FileName) == broken).Selected = true;
                    Assert.Single(ProgramWindow.Answering(form => (Button)form.CancelButton, ContextMenuItem(window, "Edit data...").PerformClick));
                });
            }
            finally
            {
                File.Delete(broken);
            }
        }

        /// <summary>The producer search (the database view's search dialog) finds the shipped producer by a part of
        /// its name.</summary>
        [Fact]
        public void TheProducerSearchFindsTheShippedProducer()
        {
            ProgramWindow.Run(window =>
            {
                window.ShowCatalogPage();
                Catalog catalog = ProgramWindow.AllControls(window).OfType<Catalog>().Single();
                Click(catalog, "ShowProducer");
                Click(catalog, "btnSearchProducer");
                Form search = window.OwnedForms.Single(form => form.GetType().Name == "ProducerSearchForm");
                ProgramWindow.AllControls(search).Single(c => c.Name == "edtSearchFor").Text = "Example";
                ProgramWindow.AllControls(search).OfType<Button>().Single(button => button.Name == "btnStartSearch").PerformClick();
                TreeView producers = ProgramWindow.AllControls(catalog).OfType<Torvolio.CyGUI.Controls.CatalogTreeView.CatalogTreeView>().Single(tree => tree.Visible);
                Assert.Equal(new[] { "ExampleProducer" }, producers.Nodes.Cast<TreeNode>().Select(node => node.Text));
                search.Close();
                Click(catalog, "Catalog");
            });
        }

        /// <summary>The producer found by the search, double-clicked in the producer tree, opens below it with its
        /// entries, as a double click on it in the producer list does.</summary>
        [Fact]
        public void ADoubleClickOnAFoundProducerInTheTreeOpensIt()
        {
            ProgramWindow.Run(window =>
            {
                window.ShowCatalogPage();
                Catalog catalog = ProgramWindow.AllControls(window).OfType<Catalog>().Single();
                Click(catalog, "ShowProducer");
                Click(catalog, "btnSearchProducer");
                Form search = window.OwnedForms.Single(form => form.GetType().Name == "ProducerSearchForm");
                ProgramWindow.AllControls(search).Single(c => c.Name == "edtSearchFor").Text = "Example";
                ProgramWindow.AllControls(search).OfType<Button>().Single(button => button.Name == "btnStartSearch").PerformClick();
                search.Close();
                TreeView producers = ProgramWindow.AllControls(catalog).OfType<Torvolio.CyGUI.Controls.CatalogTreeView.CatalogTreeView>().Single(tree => tree.Visible);
                TreeNode producer = producers.Nodes.Cast<TreeNode>().Single();
                typeof(TreeView).GetMethod("OnNodeMouseDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic)
                    .Invoke(producers, new object[] { new TreeNodeMouseClickEventArgs(producer, MouseButtons.Left, 2, producer.Bounds.X + 1, producer.Bounds.Y + 1) });
                Assert.Contains("Cupboards", producer.Nodes.Cast<TreeNode>().Select(node => node.Text));
                Click(catalog, "Catalog");
            });
        }

        /// <summary>The catalog root: the test folder (App.config), to which the shipped folders are copied.</summary>
        static string Root
        {
            get { return Path.GetDirectoryName(typeof(CatalogJobTests).Assembly.Location); }
        }

        /// <summary>File/New: a new document in a 2D view.</summary>
        static View2D NewPlan(MDIParent window)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            System.Windows.Forms.Application.DoEvents();
            return window.MdiChildren.OfType<View2D>().Single(v => v.Document == CyApp.ActiveDocument);
        }

        /// <summary>Shows a content tab of the catalog with its button on the catalog's toolbar; returns its list,
        /// brought to the tab's folder.</summary>
        static CatalogListView ShowCategory(MDIParent window, string key)
        {
            // the user brings the catalog's panel to the front (File/New shows the documents' one)
            window.ShowCatalogPage();
            Catalog catalog = ProgramWindow.AllControls(window).OfType<Catalog>().Single();
            Click(catalog, "Catalog");
            Click(catalog, key);
            System.Windows.Forms.Application.DoEvents();
            CatalogListView list = ProgramWindow.AllControls(catalog).OfType<CatalogListView>().Single(l => l.Visible);
            // the tab shows its folder, or the sub-folder last visited in it: the user goes up to the folder
            string folder = Path.Combine(Root, key);
            Assert.StartsWith(folder, Path.GetFullPath(list.CurrentPath));
            list.CurrentPath = folder;
            return list;
        }

        /// <summary>The item of the catalog's context menu (for the selected item) as it pops up.</summary>
        static MenuItem ContextMenuItem(MDIParent window, string text)
        {
            ContextMenu menu = ProgramWindow.AllControls(window).OfType<Catalog>().Single().ContextMenu;
            typeof(ContextMenu).GetMethod("OnPopup", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(menu, new object[] { EventArgs.Empty });
            return menu.MenuItems.Cast<MenuItem>().Single(item => item.Text == text);
        }

        /// <summary>Clicks the button of a catalog toolbar tool.</summary>
        static void Click(Catalog catalog, string key)
        {
            ToolStripItem item = Item(catalog, key);
            if (item is ToolStripSplitButton)
                ((ToolStripSplitButton)item).PerformButtonClick();
            else
                item.PerformClick();
        }

        /// <summary>The item that shows a catalog toolbar tool.</summary>
        static ToolStripItem Item(Catalog catalog, string key)
        {
            ToolStripItem[] items = ProgramWindow.AllControls(catalog).OfType<ToolStrip>().SelectMany(strip => strip.Items.Cast<ToolStripItem>())
                .Where(i => i.Tag is ToolBase && ((ToolBase)i.Tag).Key == key).ToArray();
            Assert.True(items.Length > 0, key);
            return items.FirstOrDefault(i => i is ToolStripSplitButton) ?? items[0];
        }

        static string[] Files(CatalogListView list)
        {
            return list.Items.Cast<CatalogListViewItem>().Where(item => !item.IsDirUp && !item.IsDir).Select(item => Path.GetFileName(item.FileName)).ToArray();
        }

        /// <summary>Drags a file (its name, as the catalog drags it) onto a view and drops it there; returns the
        /// effect the view shows while dragging.</summary>
        static DragDropEffects Drop(View2D view, string file)
        {
            var data = new DataObject(DataFormats.StringFormat, file);
            var enter = new DragEventArgs(data, 0, 100, 100, DragDropEffects.All, DragDropEffects.None);
            Raise(view, "OnDragEnter", enter);
            // as on the desktop, a drag the view shows no effect for is not dropped there
            if (enter.Effect != DragDropEffects.None)
                Raise(view, "OnDragDrop", new DragEventArgs(data, 0, 100, 100, DragDropEffects.All, enter.Effect));
            return enter.Effect;
        }

        static void Raise(Control control, string method, DragEventArgs args)
        {
            typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(DragEventArgs) }, null).Invoke(control, new object[] { args });
        }
    }
}
