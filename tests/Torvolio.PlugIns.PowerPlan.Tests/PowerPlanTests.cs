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
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.PrilaZo.IO;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.PowerPlan.Tests
{
    public class PowerPlanTests
    {
        static object Member(object target, string name)
        {
            Type type = target as Type ?? target.GetType();
            const BindingFlags all = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance;
            FieldInfo field = type.GetField(name, all);
            return field != null ? field.GetValue(target is Type ? null : target) : type.GetProperty(name, all).GetValue(target is Type ? null : target);
        }

        /// <summary>The host initializes the plug-in in the window: its "Equip rooms" button is there, and it has read
        /// the equipment types and power items shipped in the program's culture folder: the standard equipment of a
        /// kitchen (five sockets, a switch and a lamp) and the catalog files of its symbols.</summary>
        [Fact]
        public void PlugInReadsItsEquipmentTypesAndPowerItems()
        {
            ProgramWindow.Run(window =>
            {
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                Assert.Contains(toolbars.Tools.Cast<ToolBase>(), t => t.SharedProps.Caption == "Equip rooms");

                object standard = Assert.Single(((IEnumerable)Member(typeof(PowerPlan), "equipmentTypes")).Cast<object>(), t => (string)Member(t, "Name") == "Standard");
                object kitchen = ((IEnumerable)Member(standard, "Rooms")).Cast<object>().Single(r => (string)Member(r, "RoomName") == "Kitchen");
                Assert.Equal(5, Member(kitchen, "Socket1"));
                Assert.Equal(1, Member(kitchen, "Switch"));
                Assert.Equal(1, Member(kitchen, "Lamp"));
                Assert.Equal("*Socket1.cys", PowerPlan.PowerItemList.Single(i => i.Name == "Socket1").File);
            });
        }

        /// <summary>The catalog's socket symbol (its catalog-relative name found through the symbol file register, as the
        /// plug-in finds it), placed on the story with the plug-in's placing tool in the 2D view, becomes a placed
        /// socket at the clicked point.</summary>
        [Fact]
        public void PlacingTheCatalogSocketPutsAPowerSymbolOnTheStory()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = CyApp.ActiveDocument;
                BStory story = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().First();
                string socket = PowerPlan.PowerItemList.Single(i => i.Name == "Socket1").File;
                string file = IOManager.IORegistry[CyFileType.SymbolFile].DefaultPaths.GetAbsolutePath(socket);
                Assert.NotNull(file);

                // the tool the catalog starts for a symbol of the interior objects' category
                Type toolType = ToolPlaceObject.SpecializedToolTypes[IOManager.IOCategories[AECCategoryType.InteriorObjects]];
                doc.ToolStack.Push((Tool)Activator.CreateInstance(toolType, new BSymbol(doc, new SymbolLoader().Load(file), socket), doc, story.CurrentFoil, "", Tool.ExclusiveMode.Exclusive));
                ProgramWindow.Point(2, 3);

                PowerSymbol placed = doc.FindBaseObjectsByType<PowerSymbol>(true).Single();
                Assert.Equal(PowerSymbolType.Socket1, placed.PowerSymbolType);
                Assert.True(placed.IsPlaced && placed.IsSocket);
                Assert.True(placed.Transformation.ExtractTranslate().NearEqual(new Vector3(2, 3, 0)));
            });
        }

        /// <summary>Two catalog sockets placed on the story in a plan view; in the first one's properties (Edit/Properties)
        /// the user frees its aspect ratio, types a word in the width field (it keeps the width shown), then 0.8 m and a
        /// height of 0.4 m, lets the change go to the symbols of the story and confirms: both sockets are drawn in the
        /// plan at 0.8 m x 0.4 m, the other one reshaped by the transfer.</summary>
        [Fact]
        public void ASymbolResizedInItsPropertiesIsDrawnAtItsNewSizeWithTheSymbolsOfItsStory()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                Document doc = CyApp.ActiveDocument;
                BStory story = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().First();
                string socket = PowerPlan.PowerItemList.Single(i => i.Name == "Socket1").File;
                string file = IOManager.IORegistry[CyFileType.SymbolFile].DefaultPaths.GetAbsolutePath(socket);
                Type toolType = ToolPlaceObject.SpecializedToolTypes[IOManager.IOCategories[AECCategoryType.InteriorObjects]];
                foreach (double x in new[] { 2.0, 5.0 })
                {
                    doc.ToolStack.Push((Tool)Activator.CreateInstance(toolType, new BSymbol(doc, new SymbolLoader().Load(file), socket), doc, story.CurrentFoil, "", Tool.ExclusiveMode.Exclusive));
                    ProgramWindow.Point(x, 3);
                    doc.ToolStack.AbortAllTools();
                }
                List<PowerSymbol> sockets = doc.FindBaseObjectsByType<PowerSymbol>(true).OrderBy(s => s.Transformation.ExtractTranslate().x).ToList();
                Assert.Equal(2, sockets.Count);

                doc.SelectObject(sockets[0], true);
                string before = null, afterWord = null;
                ProgramWindow.Answering(form =>
                {
                    List<Control> controls = ProgramWindow.AllControls(form).ToList();
                    controls.OfType<CheckBox>().Single(c => c.Name == "chkDistortedSymbol").Checked = true;
                    controls.OfType<RadioButton>().Single(c => c.Name == "optStory").Checked = true;
                    foreach (var typed in new[] { ("numSymbolWidth", "abc"), ("numSymbolWidth", "0.8"), ("numSymbolHeight", "0.4") })
                    {
                        TextBox field = ProgramWindow.AllControls(controls.Single(c => c.Name == typed.Item1)).OfType<TextBox>().Single();
                        before = before ?? field.Text;
                        field.Focus();
                        field.Text = typed.Item2;
                        ProgramWindow.Key(field, Keys.Tab);
                        afterWord = afterWord ?? field.Text;
                    }
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Equal(before, afterWord);

                ViewMan2D plan = (ViewMan2D)CyApp.ActiveView.ViewMap.ViewMan;
                foreach (PowerSymbol symbol in sockets)
                {
                    V2DBoundingBox drawn = plan.ObjectV2DDictionary[symbol].GetBoundingBox();
                    Assert.Equal(0.8, drawn.Width, 6);
                    Assert.Equal(0.4, drawn.Height, 6);
                }
            });
        }

        /// <summary>Two catalog sockets placed on the story in a plan view; the first one resized to 0.8 m x 0.4 m in its
        /// properties with the change going to the symbols of the story: one Undo gives both sockets back their
        /// size of 0.2 m x 0.2 m.</summary>
        [Fact]
        public void OneUndoRestoresASymbolResizedWithTheSymbolsOfItsStory()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                Document doc = CyApp.ActiveDocument;
                BStory story = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().First();
                string socket = PowerPlan.PowerItemList.Single(i => i.Name == "Socket1").File;
                string file = IOManager.IORegistry[CyFileType.SymbolFile].DefaultPaths.GetAbsolutePath(socket);
                Type toolType = ToolPlaceObject.SpecializedToolTypes[IOManager.IOCategories[AECCategoryType.InteriorObjects]];
                foreach (double x in new[] { 2.0, 5.0 })
                {
                    doc.ToolStack.Push((Tool)Activator.CreateInstance(toolType, new BSymbol(doc, new SymbolLoader().Load(file), socket), doc, story.CurrentFoil, "", Tool.ExclusiveMode.Exclusive));
                    ProgramWindow.Point(x, 3);
                    doc.ToolStack.AbortAllTools();
                }
                PowerSymbol first = doc.FindBaseObjectsByType<PowerSymbol>(true).OrderBy(s => s.Transformation.ExtractTranslate().x).First();

                doc.SelectObject(first, true);
                ProgramWindow.Answering(form =>
                {
                    List<Control> controls = ProgramWindow.AllControls(form).ToList();
                    controls.OfType<CheckBox>().Single(c => c.Name == "chkDistortedSymbol").Checked = true;
                    controls.OfType<RadioButton>().Single(c => c.Name == "optStory").Checked = true;
                    foreach (var typed in new[] { ("numSymbolWidth", "0.8"), ("numSymbolHeight", "0.4") })
                    {
                        TextBox field = ProgramWindow.AllControls(controls.Single(c => c.Name == typed.Item1)).OfType<TextBox>().Single();
                        field.Focus();
                        field.Text = typed.Item2;
                        ProgramWindow.Key(field, Keys.Tab);
                    }
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.All(doc.FindBaseObjectsByType<PowerSymbol>(true), s => Assert.Equal(0.8, s.PowerProps.Width, 6));

                window.InvokeToolClickEvent("Undo");
                List<PowerSymbol> sockets = doc.FindBaseObjectsByType<PowerSymbol>(true);
                Assert.Equal(2, sockets.Count);
                foreach (PowerSymbol symbol in sockets)
                {
                    Assert.Equal(0.2, symbol.PowerProps.Width, 6);
                    Assert.Equal(0.2, symbol.PowerProps.Height, 6);
                }
            });
        }

        /// <summary>The power plan's "Settings" tool clicked in the window opens the power plan settings, which show the
        /// 2D symbols of the shipped socket and switch; the user closes them with OK.</summary>
        [Fact]
        public void SettingsToolOpensThePowerPlanSettings()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                string socket = null, symbolSwitch = null;
                List<string> shown = ProgramWindow.Answering(form =>
                {
                    socket = ProgramWindow.AllControls(form).Single(c => c.Name == "ctlSymbolSocketCommen").Text;
                    symbolSwitch = ProgramWindow.AllControls(form).Single(c => c.Name == "ctlSymbolSwitch").Text;
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("6b0c5d3e-8e51-4a0f-9c8b-2f1d7a4e5c04"));
                Assert.Equal("Power plan settings", Assert.Single(shown).Split(':')[0]);
                Assert.Equal("Socket1", socket);
                Assert.Equal("Switch", symbolSwitch);
            });
        }
    }
}
