using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;
using WallParts = Torvolio.PlugIns.ConstructionalParts.ResourceHelper;

namespace Torvolio.PlugIns.PowerPlan.Tests
{
    /// <summary>The "Equip rooms" wizard on two rooms drawn with the wall tools in the program's window.</summary>
    public class EquipRoomsTests
    {
        /// <summary>A tool of the constructional parts' category clicked as the window hands the click on: to the
        /// handler of the "how" tool, with the id of the "what" tool it belongs to.</summary>
        static void ClickWallTool(MDIParent window, string what, string how)
        {
            Hashtable categories = (Hashtable)typeof(MDIParent).GetField("categoriesById", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(window);
            Guid howId = WallParts.GetGuid(how);
            ToolsData howTool = categories.Values.OfType<CategoryToolsData>().SelectMany(c => All(c.CategoryTools)).First(t => t.ToolID == howId);
            howTool.ToolClickHandler(CyApp.ActiveView, WallParts.GetGuid(what));
        }

        static IEnumerable<ToolsData> All(ToolsDataList tools)
        {
            foreach (ToolsData tool in tools ?? new ToolsDataList())
            {
                yield return tool;
                foreach (ToolsData sub in All(tool.SubOrHowTools))
                    yield return sub;
            }
        }

        /// <summary>The text of a message box as the user reads it.</summary>
        static string BoxText(Form box)
        {
            return box.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic)?.GetValue(box) as string;
        }

        /// <summary>Starts the wizard as a user clicks "Equip rooms", checks every room it lists and finishes;
        /// returns the rooms listed.</summary>
        static List<string> EquipAllRooms(MDIParent window, ToolBase equip)
        {
            List<string> listed = new List<string>();
            ProgramWindow.Answering(form =>
            {
                TreeView tree = ProgramWindow.AllControls(form).OfType<TreeView>().Single();
                foreach (TreeNode room in tree.Nodes.Cast<TreeNode>().SelectMany(b => b.Nodes.Cast<TreeNode>()).SelectMany(s => s.Nodes.Cast<TreeNode>()))
                {
                    listed.Add(room.Text);
                    room.Checked = true;
                }
                return ((CyWizard)form).btnNext;
            }, () => window.InvokeToolClickEvent(equip.Key));
            return listed;
        }

        static ToolBase EquipTool(MDIParent window)
        {
            return window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager.Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Equip rooms");
        }

        /// <summary>A new document with two rooms side by side: outer walls around 8 m x 5 m and an inner wall
        /// across at x = 4, drawn with the wall tools ("multi two points") in the view File/New opens.</summary>
        static BStory DrawTwoRooms(MDIParent window)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            // building elements are drawn in a plan view (Window > New 2D view)
            window.InvokeToolClickEvent("New2DView");
            System.Windows.Forms.Application.DoEvents();
            ClickWallTool(window, "WallOuter", "WallHow1");
            foreach (Vector2 p in new[] { new Vector2(0, 0), new Vector2(8, 0), new Vector2(8, 5), new Vector2(0, 5), new Vector2(0, 0) })
                ProgramWindow.Point(p.x, p.y);
            CyApp.ActiveDocument.ToolStack.AbortAllTools();
            ClickWallTool(window, "WallNotCarryingInner", "WallHow1");
            ProgramWindow.Point(4, 0);
            ProgramWindow.Point(4, 5);
            CyApp.ActiveDocument.ToolStack.AbortAllTools();
            return AECManager.GetEnvironment(CyApp.ActiveDocument).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().First();
        }

        /// <summary>"Equip rooms" clicked in the view File/New opens (not a plan view) says that rooms are equipped in
        /// a 2D top view. The walls drawn in a new 2D view (Window) close two rooms; there the wizard lists both rooms,
        /// the user checks them and finishes, and each room gets the default equipment of a room type the
        /// equipment file does not name (of the shipped power items: a socket, a switch and a ceiling lamp), placed
        /// inside it on the story's power symbol foil.</summary>
        [Fact]
        public void WizardEquipsTwoDrawnRooms()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                ToolBase equip = EquipTool(window);
                List<string> said = new List<string>();
                ProgramWindow.Answering(box => { said.Add(BoxText(box)); return ProgramWindow.Confirm(box); }, () => window.InvokeToolClickEvent(equip.Key));
                Assert.Equal(new[] { "The rooms can only be equipped in a 2D top view." }, said);

                BStory story = DrawTwoRooms(window);
                List<BRoom> rooms = story.Rooms.Cast<BRoom>().ToList();
                Assert.Equal(2, rooms.Count);
                List<string> listed = EquipAllRooms(window, equip);
                Assert.Equal(rooms.Select(r => r.Props.ObjectName).OrderBy(n => n), listed.OrderBy(n => n));

                List<PowerSymbol> symbols = CyApp.ActiveDocument.FindBaseObjectsByType<PowerSymbol>(true);
                foreach (BRoom room in rooms)
                {
                    List<PowerSymbol> inRoom = symbols.Where(s => s.ReferencedGuids.Contains(room.ObjectGuid)).ToList();
                    Assert.Equal(new[] { PowerSymbolType.Socket1, PowerSymbolType.Lamp, PowerSymbolType.Switch }.OrderBy(t => t), inRoom.Select(s => s.PowerSymbolType).OrderBy(t => t));
                    Assert.All(inRoom, s => Assert.True(room.Contour.IsPointInside(new Vector2(s.Transformation.ExtractTranslate())), s.PowerSymbolType + " outside " + room.Props.ObjectName));
                    Assert.All(inRoom, s => Assert.IsType<BFoilPowerSymbols>(s.Foil));
                }
                Assert.Equal(6, symbols.Count);
            });
        }

        /// <summary>A plan view that hides floors (its visibility of types) still lists both rooms in the wizard,
        /// and each is equipped as the user checks it.</summary>
        [Fact]
        public void RoomsWhoseFloorsThePlanHidesAreEquipped()
        {
            ProgramWindow.Run(window =>
            {
                BStory story = DrawTwoRooms(window);
                System.Windows.Forms.Application.DoEvents();
                ViewMan plan = CyApp.ActiveView.ViewMap.ViewMan;
                plan.ViewVisibilities.SetBaseObjectTypeInvisible(typeof(Torvolio.CaltaRa.Elements.BaseFloor));
                plan.AdjustVisibility();

                Assert.Equal(2, EquipAllRooms(window, EquipTool(window)).Count);
                List<PowerSymbol> symbols = CyApp.ActiveDocument.FindBaseObjectsByType<PowerSymbol>(true);
                Assert.All(story.Rooms.Cast<BRoom>(), room => Assert.Equal(3, symbols.Count(s => s.ReferencedGuids.Contains(room.ObjectGuid))));
            });
        }

        /// <summary>In the wizard the user frees the symbols' aspect ratio and types a symbol width of 6 m, wider than
        /// the room shown, then checks both rooms and finishes: the symbols are laid out in one column and each room
        /// is equipped.</summary>
        [Fact]
        public void SymbolsWiderThanTheRoomAreLaidOutAndPlaced()
        {
            ProgramWindow.Run(window =>
            {
                BStory story = DrawTwoRooms(window);
                System.Windows.Forms.Application.DoEvents();
                List<string> said = new List<string>();
                ProgramWindow.Answering(form =>
                {
                    if (!(form is CyWizard))
                    {
                        said.Add(BoxText(form));
                        return ProgramWindow.Confirm(form);
                    }
                    List<Control> controls = ProgramWindow.AllControls(form).ToList();
                    controls.OfType<CheckBox>().Single(c => c.Name == "chkDistorted").Checked = true;
                    TextBox width = ProgramWindow.AllControls(controls.Single(c => c.Name == "numSymbolWidth")).OfType<TextBox>().Single();
                    width.Focus();
                    width.Text = "6";
                    try { ProgramWindow.Key(width, Keys.Tab); }
                    catch (Exception e)
                    {
                        said.Add(e.Message);
                        return ((CyWizard)form).btnCancel;
                    }
                    TreeView tree = controls.OfType<TreeView>().Single();
                    foreach (TreeNode room in tree.Nodes.Cast<TreeNode>().SelectMany(b => b.Nodes.Cast<TreeNode>()).SelectMany(s => s.Nodes.Cast<TreeNode>()))
                        room.Checked = true;
                    return ((CyWizard)form).btnNext;
                }, () => window.InvokeToolClickEvent(EquipTool(window).Key));

                Assert.Empty(said);
                List<PowerSymbol> symbols = CyApp.ActiveDocument.FindBaseObjectsByType<PowerSymbol>(true);
                Assert.All(story.Rooms.Cast<BRoom>(), room => Assert.Equal(3, symbols.Count(s => s.ReferencedGuids.Contains(room.ObjectGuid))));
            });
        }

        /// <summary>The wizard run again on equipped rooms and finished replaces each room's symbols (the rooms
        /// start checked, the one shown is rebuilt): each room keeps one set.</summary>
        [Fact]
        public void EquippingAgainKeepsOneSetPerRoom()
        {
            ProgramWindow.Run(window =>
            {
                BStory story = DrawTwoRooms(window);
                System.Windows.Forms.Application.DoEvents();
                EquipAllRooms(window, EquipTool(window));
                ProgramWindow.Answering(form => ((CyWizard)form).btnNext, () => window.InvokeToolClickEvent(EquipTool(window).Key));

                List<PowerSymbol> symbols = CyApp.ActiveDocument.FindBaseObjectsByType<PowerSymbol>(true);
                Assert.All(story.Rooms.Cast<BRoom>(), room => Assert.Equal(3, symbols.Count(s => s.ReferencedGuids.Contains(room.ObjectGuid))));
            });
        }

        /// <summary>The wizard opened on the two rooms lies on the screen: its title, its page's building tree, equipment
        /// and preview, and its Back, Finish and Cancel buttons with their texts. (Its page was 1134 pixels high, so on
        /// a 1024 pixel screen the wizard's header and buttons lay off the screen.)</summary>
        [Fact]
        public void TheWizardLiesOnTheScreen()
        {
            ProgramWindow.Run(window =>
            {
                DrawTwoRooms(window);
                System.Windows.Forms.Application.DoEvents();
                List<string> shown = new List<string>();
                ProgramWindow.Answering(form =>
                {
                    CyWizard wizard = (CyWizard)form;
                    Control[] parts = { wizard.Controls.Find("lblText", true).Single(), wizard.Controls.Find("grpBuildingTree", true).Single(),
                        wizard.Controls.Find("groupBox1", true).Single(), wizard.btnBack, wizard.btnNext, wizard.btnCancel };
                    shown.AddRange(parts.Where(p => Screen.PrimaryScreen.Bounds.Contains(p.RectangleToScreen(p.ClientRectangle))).Select(p => p.Text));
                    return wizard.btnCancel;
                }, () => window.InvokeToolClickEvent(EquipTool(window).Key));
                Assert.Equal(new[] { "Electrical installation wizard", "Building tree", "Room equipment", "< Back", "Finish", "Cancel" }, shown);
            });
        }

        /// <summary>Tools > Plug-ins > Power Plan on the equipped rooms, the report dialog OK'd: the file dialog asks
        /// where, and the report is written there with each room's equipment (the writer never asked for the file,
        /// so it wrote nothing and said nothing).</summary>
        [Fact]
        public void ThePowerPlanReportIsWrittenWhereTheUserSays()
        {
            string folder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            System.IO.Directory.CreateDirectory(folder);
            try
            {
                ProgramWindow.Run(window =>
                {
                    DrawTwoRooms(window);
                    System.Windows.Forms.Application.DoEvents();
                    EquipAllRooms(window, EquipTool(window));
                    PopupMenuTool plugIns = (PopupMenuTool)((PopupMenuTool)EquipTool(window).ToolbarsManager.Tools["ToolsMenu"]).Tools["PlugIns"];
                    ToolBase report = plugIns.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Power Plan");
                    ProgramWindow.Answering(form =>
                    {
                        foreach (CheckBox launch in ProgramWindow.AllControls(form).OfType<CheckBox>().Where(c => c.Name == "chk_LaunchApp"))
                            launch.Checked = false;
                        return ProgramWindow.Confirm(form, folder, "power.pdf");
                    }, () => window.InvokeToolClickEvent(report.Key));
                });
                string written = System.IO.File.ReadAllText(System.IO.Path.Combine(folder, "power.pdf"));
                Assert.Contains("Lamp", written);
            }
            finally
            {
                System.IO.Directory.Delete(folder, true);
            }
        }
    }
}
