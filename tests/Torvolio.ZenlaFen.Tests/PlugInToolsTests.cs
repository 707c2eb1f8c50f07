/*
 * Drives the program's main window inside ProgramWindow.Run the way a user would: it fires tool
 * clicks by key and then reads back which tool the active document's tool stack holds and what
 * captions the toolbars' What, How, Modification and menu bars show. Start, Shown, Captions, Menu
 * and Entry find tools by category, caption or key. All flattens the plug-in categories' nested
 * tool lists. The tests that start tools first create a new document, and most add a 2D view.
 * Between starts they call AbortAllTools, so the stack's top is the tool just started. One test
 * reads resource texts and dialog resources by reflection and rejects texts that merely spell out
 * their key or name, and formats that drop a value.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.PlugIn;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    /// <summary>
    /// Keeps no fields; every test reaches the toolbars manager through the window that
    /// ProgramWindow.Run hands it, and reaches the document through CyApp.ActiveDocument.
    /// </summary>
    public class PlugInToolsTests
    {
        /// <summary>Every plug-in initializes in the window but those that refuse this host or an expired licence;
        /// a click on a roof, terrain, constructional parts or solid construction tool starts that tool, and the
        /// plug-ins' entries of File > Import, Tools > Plug-ins, File, View and Help are placed and run their commands. The
        /// plug-ins' and the window's tools and How choices are captioned by what they are.</summary>
        [Fact]
        public void ThePlugInsToolsAndMenuEntriesStartFromAClick()
        {
            ProgramWindow.Run(window =>
            {
                // The exception is created only for its Message, which is the text that a plug-in
                // refusing this host leaves in a load error, so such errors can be recognised by
                // substring.
                string otherHost = new InvalidHostAppException().Message;
                // A load error is allowed only if it contains the host-refusal message or the full
                // name of LicenseExpiredException; every other error stays in the list, and
                // Assert.Empty prints them on failure.
                List<string> unexpected = CyApp.PlugInHost.LoadErrors.Where(error => !error.Contains(otherHost)
                    && !error.Contains(typeof(LicenseExpiredException).FullName)).ToList();
                Assert.Empty(unexpected);

                // Answering is given the button to press and the action to run. Its result is used
                // further down as the texts of the boxes that appeared.
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                // building elements are drawn in a plan view (the new document's own view is a thermal bridge detail)
                window.InvokeToolClickEvent("New2DView");
                // The toolbars manager comes from the first UltraToolbarsDockArea among the
                // window's direct child controls; First throws if the window holds none.
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                // Start returns the type name of the tool on top of the stack, so each expected
                // value is the class that the click started, here RoofToolRect for the Roof
                // category's "Insert roof shape".
                Assert.Equal("RoofToolRect", Start(window, toolbars, "Roof", "Insert roof shape"));
                // the roof window and solar panel tools read their names ("Roof window tool name", "Solar panel tool name")
                Assert.Equal("RoofWindowTool", Start(window, toolbars, "Roof", "Roof window"));
                // The solar panel entry is found by the caption it reads from its resource, so a
                // caption showing the raw resource name would make Start's First throw before any
                // comparison.
                Assert.Equal("PanelMatrixTool", Start(window, toolbars, "Roof", "Solar panel"));
                // Each category is shown through the PlugIn bar before its tool is searched, so
                // the same caption in another category cannot be picked.
                Assert.Equal("TerrainFormHillToolRect", Start(window, toolbars, "Terrain", "Hill"));
                // the wall category tool itself starts its chosen kind of wall, drawn the way last chosen (here "Two
                // points": a how tool of another tool, clicked before, leaves none of the wall's chosen)
                Start(window, toolbars, "Constructional parts", "Wall");
                // Picks the How bar's "Two points" tool that is not explicitly hidden; a Visible
                // of Default counts as shown. The earlier Wall start is what puts the wall's How
                // choices on the bar.
                window.InvokeToolClickEvent(toolbars.Toolbars["How"].Tools.Cast<ToolBase>()
                    .First(t => t.SharedProps.Caption == "Two points" && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).Key);
                // Only after that choice is the wall started again and expected to be WallTool.
                Assert.Equal("WallTool", Start(window, toolbars, "Constructional parts", "Wall"));
                // The Box of "Solid constructions" starts SolidToolOnePoint.
                Assert.Equal("SolidToolOnePoint", Start(window, toolbars, "Solid constructions", "Box"));

                // the tools and their How choices read as what they are, not as their resource keys ("Ceiling tool name",
                // "Singe foundation", "Wall how 4", "Edit wall tool name", "Dormer how1", "Guide How1", "Text How1", "Guide Circle How1", "Multi Measurement How1",
                // "Measuring Line Point", "Text Label How Line", "Category text modification", "Wall input numeric"; the triangle had none)
                Start(window, toolbars, "Constructional parts", "Wall");
                // xUnit's Subset checks that its second set lies within its first, so every
                // caption listed here must be on the What bar, while other captions are allowed
                // there too.
                Assert.Subset(new HashSet<string>(Captions(toolbars, "What")), new HashSet<string> { "Ceiling", "Support",
                    "Elliptical support", "Rectangular support", "Window", "Window construction", "Door", "Hole", "Hole in wall", "Hole in ceiling", "Cut-out",
                    "Foundation", "Single foundation" });
                // With the wall started, "Parallel" and "Numeric input" must both be among the How
                // captions.
                Assert.Subset(new HashSet<string>(Captions(toolbars, "How")), new HashSet<string> { "Parallel", "Numeric input" });
                // ("Support how free", "Window how free", "Hole how free", "How rect")
                foreach (string what in new[] { "Support", "Window construction", "Hole in wall" })
                {
                    // Each of the three tools is started in turn, and its How bar is read right
                    // after its own start.
                    Start(window, toolbars, "Constructional parts", what);
                    // Contains only asks that "One point" is among the captions, whatever else is
                    // shown.
                    Assert.Contains("One point", Captions(toolbars, "How"));
                }
                // The ceiling, started fresh, must offer "Rectangle" as a How choice.
                Start(window, toolbars, "Constructional parts", "Ceiling");
                Assert.Contains("Rectangle", Captions(toolbars, "How"));
                // The Modification bar's category popup, looked up by key; the cast throws if that
                // tool is not a popup.
                PopupMenuTool categories = (PopupMenuTool)toolbars.Toolbars["Modification"].Tools["ModificationCategories"];
                // The popup must hold at least these three category captions.
                Assert.Subset(new HashSet<string>(categories.Tools.Cast<ToolBase>().Select(t => t.SharedProps.Caption)), new HashSet<string> { "Edit walls", "Edit building", "Edit" });
                // ("Edit building how 1".."Edit building how 8")
                ((StateButtonTool)categories.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Edit building")).Checked = true;
                // Read after the "Edit building" state button is checked, so the Modification bar
                // must then hold all eight building edits.
                Assert.Subset(new HashSet<string>(Captions(toolbars, "Modification")), new HashSet<string> { "Rotate building", "Mirror building",
                    "Move building", "Rotate building about a point", "Mirror building as a copy", "Copy building", "Extend story", "Extend building" });
                // ("Dormer gable", "How roof rect")
                Start(window, toolbars, "Roof", "Gable dormer");
                // Assert.Equal compares the whole sequence, so the gable dormer must show exactly
                // these two How captions in this order and nothing else.
                Assert.Equal(new[] { "One point", "Two points" }, Captions(toolbars, "How"));
                // Starting "Insert roof shape" again resets the How bar from the dormer's choices
                // to the roof's.
                Start(window, toolbars, "Roof", "Insert roof shape");
                // Only "Rectangle" is required here; the roof's other How choices may vary.
                Assert.Contains("Rectangle", Captions(toolbars, "How"));
                // The triangle is started through the "2D Graphics" category.
                Start(window, toolbars, "2D Graphics", "Triangle");
                // Exactly two captions in this order, so a third How choice or a swapped order
                // fails.
                Assert.Equal(new[] { "Isosceles triangle", "Equilateral triangle" }, Captions(toolbars, "How"));
                // The first element of each row is the tool key to click. A null second element
                // means only the third caption must appear. Otherwise every element after the key
                // must equal the How captions exactly, in order. For example, "TextTool" must show
                // "Place Text" alone.
                string[][] hows =
                {
                    new[] { "GuideLine", "Two Points", "Horizontal", "Vertical", "Parallel", "Perpendicular", "Angle Bisector", "Perpendicular Bisector", "Horizontal and Vertical" },
                    new[] { "GuideLine3D", "Two Points", "Along X", "Along Y", "Along Z", "Parallel", "Perpendicular", "Normal to Plane", "Angle Bisector",
                        "Perpendicular Bisector", "Along X and Y", "Along X, Y and Z", "Point by Point" },
                    new[] { "SingleMeasurement", "Aligned", "Horizontal", "Vertical", "Measure Distance", "Measure Distance from Line" },
                    new[] { "TextTool", "Place Text" },
                    new[] { "GuideCircle", null, "Center and Point" },
                    new[] { "MultiMeasurement", null, "Along a Line" },
                    new[] { "Measuring", null, "Measuring Distance from Line" },
                    new[] { "TextLabelTool", null, "Label an Object" },
                };
                // The rows are independent; each one clicks its tool from an empty stack, because
                // the previous row aborts all tools.
                foreach (string[] how in hows)
                {
                    // These tools are clicked by key directly, without first showing a category.
                    window.InvokeToolClickEvent(how[0]);
                    // The null marker chooses the looser Contains check over the full sequence
                    // comparison.
                    if (how[1] == null)
                        Assert.Contains(how[2], Captions(toolbars, "How"));
                    else
                        Assert.Equal(how.Skip(1), Captions(toolbars, "How"));
                    // Ends the row's tool so the next row's How bar belongs to the next tool
                    // alone.
                    CyApp.ActiveDocument.ToolStack.AbortAllTools();
                }
                // The import submenu lies two popups deep, File menu then FileImport; each cast
                // throws if its tool is not a popup.
                PopupMenuTool import = (PopupMenuTool)((PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools["FileMenu"]).Tools["FileImport"];
                // Single throws unless exactly one import entry carries this caption.
                ToolBase arCon = import.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "ArCon XML file...");
                // the import asks for its file: the user cancels
                Assert.Single(ProgramWindow.Answering("Cancel", () => window.InvokeToolClickEvent(arCon.Key)));
                // Ends whatever tool the cancelled import left running before the menu entries are
                // tried.
                CyApp.ActiveDocument.ToolStack.AbortAllTools();

                // Entries of the Tools > Plug-ins, File, View and Help menus: the power plan's export asks for its
                // report, the thermal bridge module asks for its file, the solar plants' widget shows.
                // (in the thermal bridge detail view that File/New shows)
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                // Menu reads the Tools menu from the main menu bar; its "PlugIns" popup holds the
                // plug-ins' entries.
                PopupMenuTool plugIns = (PopupMenuTool)Menu(toolbars, "ToolsMenu").Tools["PlugIns"];
                // The power plan's entry, answered with Cancel, must have shown a box whose text
                // contains "PowerPlan.lst".
                Assert.Contains(ProgramWindow.Answering("Cancel", () => window.InvokeToolClickEvent(Entry(plugIns, "Power Plan").Key)),
                    box => box.Contains("PowerPlan.lst"));
                // The File menu's thermal bridge entry must show a box whose text starts with
                // "Open:".
                Assert.Contains(ProgramWindow.Answering("Cancel", () => window.InvokeToolClickEvent(Entry(Menu(toolbars, "FileMenu"), "Open thermal bridge module...").Key)),
                    box => box.StartsWith("Open:"));
                // The cast requires this View menu entry to be a state button.
                StateButtonTool solar = (StateButtonTool)Entry(Menu(toolbars, "ViewMenu"), "PV-Anlagen anzeigen");
                // Checked is set before the click is invoked, so the click's handler runs with the
                // entry already checked.
                solar.Checked = true;
                // The click is fired by the entry's key, as the menu would fire it.
                window.InvokeToolClickEvent(solar.Key);
                // A form of type name SolarWidget must be open and visible.
                Assert.Contains(System.Windows.Forms.Application.OpenForms.Cast<Form>(), form => form.GetType().Name == "SolarWidget" && form.Visible);
                // Unchecking first and clicking again mirrors the steps that showed the widget.
                solar.Checked = false;
                // The second click runs with the entry unchecked.
                window.InvokeToolClickEvent(solar.Key);
                // No open form of that type name may remain, visible or hidden.
                Assert.DoesNotContain(System.Windows.Forms.Application.OpenForms.Cast<Form>(), form => form.GetType().Name == "SolarWidget");
                // Entry is called only for its Single check: the Help menu must hold exactly one
                // "Training videos" entry. Nothing is clicked.
                Entry(Menu(toolbars, "HelpMenu"), "Training videos");
            });
        }

        /// <summary>No caption reads as its resource key spelt out ("Guide Rect How1", "Wall tool", "Wall outer", "Multi two points",
        /// "Hole how rect", "Ceiling on off", "Story singular", ...): not the categories, not the What tools of each (the kinds in
        /// their popups too) nor the How choices of each, of the window and of its plug-ins, not the Window bar's ceiling switch,
        /// not the story of a new building that the undo entries name.</summary>
        [Fact]
        public void TheBarsCaptionsReadAsWords()
        {
            // Reads the captions of every category, What tool and How choice into one list and
            // checks the list as a whole.
            ProgramWindow.Run(window =>
            {
                // A new document gives the building whose first story's name is read below.
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                // The 2D view is opened before any category is shown.
                window.InvokeToolClickEvent("New2DView");
                // The same dock-area lookup as in the first test.
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                // The list starts with the Window bar's captions and the name of the first story
                // of the new document's building; Single throws unless the environment holds
                // exactly one building.
                List<string> read = new List<string>(Captions(toolbars, "Window"))
                    { AECManager.GetEnvironment(CyApp.ActiveDocument).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().First().Name };
                // ToList takes a copy of the PlugIn bar's tools before the loop, so the loop does
                // not enumerate the live collection while clicks run.
                foreach (ToolBase category in toolbars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().ToList())
                {
                    // Showing the category fills the What bar with its tools.
                    window.InvokeToolClickEvent(category.Key);
                    // The category's own caption is checked along with its tools.
                    read.Add(category.SharedProps.Caption);
                    // What captions include popup contents, because Captions goes through Shown.
                    read.AddRange(Captions(toolbars, "What"));
                    // the plug-ins' tools as the bar shows them (a kind chosen in a popup would stay chosen), the window's own in the popups too
                    foreach (ToolBase what in toolbars.Toolbars["What"].Tools.Cast<ToolBase>().Where(t => System.Guid.TryParse(t.Key, out _)
                        && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False && (t is StateButtonTool || t is PopupMenuTool))
                        .Concat(Shown(toolbars, "What").Where(t => !(t is PopupMenuTool) && !System.Guid.TryParse(t.Key, out _))).ToList())
                    {
                        // Cancel answers any box a tool shows when it starts.
                        ProgramWindow.Answering("Cancel", () => window.InvokeToolClickEvent(what.Key));
                        // The How captions are read while the clicked tool is running.
                        read.AddRange(Captions(toolbars, "How"));
                        // Each What tool's How bar is read alone, after the previous tool was
                        // aborted.
                        CyApp.ActiveDocument.ToolStack.AbortAllTools();
                    }
                }
                // The regex is case-sensitive and needs "How" directly followed by a digit. It
                // catches "Guide How1" but not "Wall how 4", which the list below has to name.
                Assert.Empty(read.Where(caption => System.Text.RegularExpressions.Regex.IsMatch(caption, @"How\d")));
                // Intersect keeps every read caption that equals one of these spelt-out keys
                // exactly, so any match fails with that caption listed.
                Assert.Empty(read.Intersect(new[] { "How place free", "How place matrix", "How polygon", "How polyline", "How roof poly", "How roof auto",
                    "Hole how circle", "Hole how rect", "Hole how polygon", "Multi two points", "Tool handrail", "Wall tool", "Bearer tool", "Chimney tool", "Roof insert",
                    "Wall outer", "Wall carrying inner", "Wall not carrying inner", "Wall light weight", "Wall moveable", "Wall divide room", "Wall facade",
                    "Bearer under beam", "Bearer upstand beam", "Dormer shed", "Dormer hip", "Dormer triangle", "Dormer trapez", "Dormer arc", "Dormer eyebrow",
                    "Category roof cons ex", "Roof circ floor", "Roof hole poly", "Roof hole rect", "Roof verges", "Ceiling on off", "Story singular" }));
                // Every name here must appear somewhere among the read captions, across all
                // categories and tools.
                Assert.Subset(new HashSet<string>(read), new HashSet<string> { "Two Corners", "Diameter", "Three Points", "Inscribed in a Triangle", "Concentric",
                    "Center and Distance", "Center and Axes", "In a Rectangle", "Ends of an Axis", "Point by Point", "Measure Height", "Measure Total Height", "Measure Angle" });
            });
        }

        /// <summary>None of these texts reads as nothing or as its key spelt out ("Wall singular", "Category3 d", "How beam2 p",
        /// "Section View How1", ...): each key read through the resource helper that the
        /// program's code reads it with (the core's, the elements', and those of the constructional parts, the surface editor, the roof
        /// construction, the roofs, the roof plug-in and the converter), and the window's captions written in code. Each format shows
        /// the values its caller gives it, and each of these dialogs' texts is more than its control's name spelt out.</summary>
        [Fact]
        public void TheKeysTextsReadAsWords()
        {
            // Checks resource texts read as the program reads them, plus three toolbar captions,
            // format strings and dialog resources.
            ProgramWindow.Run(window =>
            {
                // Maps a resource helper's full type name to the keys read through that helper's
                // GetString.
                var keys = new Dictionary<string, string[]>
                {
                    ["Torvolio.CyCore.ResourceHelper"] = new[] {
                        "BaseInterlineTypeNameL", "Category3D", "Guide3D", "Measure3D", "strBaseMeasurementPlural", "CursorStart", "CursorLength", "CursorAngle",
                        "strCircleSingular", "strPolySingular", "strReferencePoint", "strStatusHintStartPoint", "strStatusHintEndPoint", "strStatusToolStartPoint",
                        "strStatusToolTwoPoints", "strStatusToolLength", "strStatusToolChoosePlane", "strStatusToolChooseMultiPlane", "strSumPartsList",
                        "strHintActivateFoilIn3D",
                        "CategoryGuides", "CategoryText_MeasureTools", "Strings.NewMeasure3D", "strDisplayModeFullFeatured",
                        "strDisplayModeGouraudTextured", "strDisplayModeHiddenLine", "strDisplayModeInklined", "strDisplayModeWire",
                        "strAssignPropertiesInitializing", "strAssignPropertiesAssigning", "strAssignPropertiesEvaluating",
                        "strAssignPropertiesFinalizing" },
                    ["Torvolio.CaltaRa.ResourceHelper"] = new[] {
                        "AngleOnEndIsOver", "AngleOnStartingIsOver", "strApartmentGenitive", "strApartmentPlural", "strApartmentSingular", "strBarGenitive",
                        "strBarPlural", "strBarSingular", "strBasePlateSingular", "strBaseSurfaceGenitive", "strBaseSurfacePlural", "strBaseSurfaceSingular",
                        "strBucketFoundationSingular", "strBuildingGenitive", "strBuildingPlural", "strBuildingSingular", "strBuildingTypeMain",
                        "strCeilingGenitive", "strCeilingPlural", "strCeilingSingular", "strColElementPlural", "strCutOutGenitive", "strCutOutPlural",
                        "strCutOutSingular", "strDivideRoomWallGenitive", "strDivideRoomWallPlural", "strDivideRoomWallSingular", "strDoorGenitive",
                        "strDoorPlural", "strDoorSingular", "strDormerGenitive", "strDormerPlural", "strDormerSingular", "strFacadeWallColumnPlural",
                        "strFacadeWallGenitive", "strFacadeWallPlural", "strFacadeWallRowPlural", "strFacadeWallSingular", "strFencePlural", "strFloorGenitive",
                        "strFloorPlural", "strFloorSingular", "strFoundationPlural", "strFoundationSingular", "strFullMeasurementSingular", "strHandrailPlural",
                        "strHoleGenitive", "strHolePlural", "strHoleSingular", "strLintelPlural", "strObjectGroupsPlural", "strOnCladding", "strOnConstruction",
                        "strOpenIn3D", "strOuterWallPlural", "strPoleSingular", "strRailingSegmentPlural", "strRoofGenitive", "strRoofPlural", "strRoofSingular",
                        "strRoofWindowGenitive", "strRoofWindowPlural", "strRoofWindowSingular", "strRoomGenitive", "strRoomPlural", "strRowElementPlural",
                        "strShutterPlural", "strSolarPanelGenitive", "strSolarPanelPlural", "strSolarPanelSingular", "strSolarPlantGenitive", "strSolarPlantPlural",
                        "strSolarPlantSingular", "strSolidConstructionGenitive", "strSolidConstructionPlural", "strSolidConstructionSingular",
                        "strSolidSubtractionGenitive", "strSolidSubtractionPathPlural", "strSolidSubtractionPlural", "strSolidSubtractionSingular",
                        "strStatusChooseContour", "strStatusExtendWall", "strStoryGenitive", "strStoryPlural", "strStripFoundationPlural",
                        "strStripFoundationSingular", "strSupportGenitive", "strSupportPlural", "strSupportSingular", "strSymbolSingular",
                        "strTerrainFormHeightLinePlural", "strTerrainFormHeightPointPlural", "strTerrainHeightGenitive", "strTerrainHeightPlural",
                        "strWallGenitive", "strWallPlural", "strWallSingular", "strWindowConstructionGenitive", "strWindowConstructionPlural",
                        "strWindowConstructionSingular", "strWindowGenitive", "strWindowPlural", "strWindowSingular", "strWireGenitive", "strWirePlural",
                        "strWireSingular", "strOnRoof", "strAssignPropertiesUndo",
                        "strWallTypeOuter", "strWallTypeCarryingInner", "strWallTypeNotCarryingInner", "strWallTypeLightWeight",
                        "strWallTypeMoveable", "strWallTypeVirtual", "strMatWallFaceTop", "strMatWallFaceBottom", "strMatWallFaceInner",
                        "strMatWallFaceOuter", "strCategoryFinishings",
                        "strCategoryTerrain", "strTerrainFormBank", "strTerrainFormDrain", "strTerrainFormHeightLine", "strTerrainFormHeightPoint",
                        "strTerrainFormHill", "strTerrainFormHollow", "strTerrainFormPlateau", "strTerrainFormSlope", "strTerrainElementBed",
                        "strTerrainElementPath", "strTerrainElementTerrace", "strTerrainElementWater", "strRoomAreaContribution100",
                        "strRoomAreaContribution050", "strRoomAreaContribution025", "strRoomAreaContribution000", "strRoomBoundaryTypeA",
                        "strRoomBoundaryTypeB", "strRoomBoundaryTypeC", "strLayerNameBatton", "strLayerNamePlasterCarton", "strLayerNameCeiling",
                        "strLayerNameStoneFloor", "strLayerNameDamping", "strLayerNameDefault", "strStripFoundationGenetive",
                        "mnuConstruction2Subtraction", "strUpdateProgressInitializing", "strUpdateProgressGlobalClipping",
                        "strChunkOpeningDescription", "strChunkOpeningElementDescription", "strChunkRoofPanelDescription",
                        "strLayoutFileDescription", "strProfileFileDescription", "strSolidFileDescription", "strOpeningConstructionFileDescription",
                        "strBarArrangementFileDescription", "strRailingFileDescription", "strFenceFileDescription", "strMeasureRoundLastPlace05",
                        "strSuperscriptLastPlace", "strMeasurelineDir", "strMeasureLineRep", "strRepType", "strFrameTexTransform", "strNewBarHori",
                        "strNewBarVert", "strMinStairvalue" },
                    ["Torvolio.PlugIns.ConstructionalParts.ResourceHelper"] = new[] {
                        "NumInputWall", "WallCursorAngle", "WallCursorEnd", "WallCursorLength", "WallCursorStart", "WallMenuNumInput", "WallMenuToolDone",
                        "strBalconyHowPolygon", "strBalconyHowRect", "strBalconyToolName", "strCeilingToolDescription", "strCutOutHowDistance", "strCutOutHowFree",
                        "strDoorHowCentered", "strDoorHowDistance", "strDoorHowFree", "strEditWallHowDirection", "strEditWallHowExtend", "strEditWallHowIntersect",
                        "strEditWallHowSplit", "strEditWallHowTrim", "strGridDeleteAddFieldTool", "strGridToolName", "strHoleToolPolygonDescription",
                        "strHowPlaceMatrix", "strHowPlaceReference", "strHowPlaceRelative", "strRoofWindowToolName", "strSolarPanelToolName", "strStatusExtendWall",
                        "strStatusParallelChooseLine", "strStatusSplitWall", "strStatusToolAngle", "strStatusToolChooseGridField", "strToolAbort",
                        "strToolProperties", "strWallToolDescription", "strWallToolParallel",
                        "strStatusIntersectWall1", "strStatusIntersectWall2", "strStatusTrimmingWall1", "strStatusTrimmingWall2",
                        "strSplitWallUndo01", "strSplitWallUndo02", "strWallHow3", "strBearerFaceFront", "strBearerFaceLeft", "strBearerFaceRear",
                        "strBearerFaceRight" },
                    ["Torvolio.PlugIns.SurfaceEditor.ResourceHelper"] = new[] {
                        "strMainSurface" },
                    ["Torvolio.PlugIns.RoofConstruction.ResourceHelper"] = new[] {
                        "DormerHow2Points", "RoofHow1", "RoofHow2", "RoofHow3", "strCladdingOnOff", "strDormerToolPoint1", "strDormerToolPoint2",
                        "strHowPlaceReference", "strRoofWindowPlural", "strStatusChooseContour", "strXML_Import_SDS" },
                    ["FenviVan.MelvaTix.ResourceHelper"] = new[] {
                        "Tasche3D", "howBeam2P", "howBeamPlane2P", "howBeamPlanePara", "howBeamPlanePlumb", "howDivideInvariable", "howDivideVariable",
                        "howDormerArc", "howDormerEyebrow", "howDormerGable", "howDormerHip", "howDormerOnePoint", "howDormerShed", "howDormerTrapez",
                        "howDormerTriangle", "howRoofAuto", "howRoofDragg", "howRoofPoly", "howRoofRect", "howRoofTile", "mnuToolAbort", "mnuToolBeamSelection",
                        "mnuToolBeamSelectionEnd", "mnuToolBeamSelectionOverLine", "mnuToolBeamSelectionPlane3P", "statusSeparator", "statusSpace",
                        "statusToolBeamSelect", "statusToolBeamSelectAndSide", "statusToolBeamSelectTarget", "statusToolBeamSelectTargetObjs",
                        "statusToolBeamsOnLineEnd", "statusToolBeamsOnLineStart", "statusToolLastStep", "statusToolNextStep", "statusToolSelectMulti",
                        "statusToolSelectPlane", "statusToolSelectPlane3P", "statusToolSelectPlane3P1", "statusToolSelectPlane3P2", "statusToolSelectPlane3P3",
                        "statusToolSelectPlanes", "strCorrugatedSheetElementGenitive", "strRoofEdgeListVergeL", "strSolarAreaGenitive", "strSolarAreaPlural",
                        "strSolarAreaSingular",
                        "strWoodenListViewPos", "strWoodenListViewDis", "strWoodenListViewCnt", "strWoodenListViewWidth", "strWoodenListViewThickn",
                        "strWoodenListViewLen", "strWoodenListViewLenSum", "strWoodenListViewArea", "strWoodenListViewVol", "strWoodenListViewCom",
                        "strWoodenPartListSum", "strWoodenPartListRest", "strRoofEdgeListVergeR", "strRoofEdgeListEaves", "strRoofEdgeListRidge",
                        "strRoofEdgeListHalfRidge", "strRoofEdgeListAngle", "strRoofEdgeListValley", "strRoofEdgeListHole",
                        "strRoofSurfaceListCladding", "strRoofSurfaceListExternal", "strRoofSurfaceListInternal", "strRoofSurfaceListComment",
                        "strCmtNo", "strCmtSidesPlaned", "strCmtHeadPlaned", "strCmtHeadContoured", "strGeometricalManuel1", "strGeometricalManuel2",
                        "strRefPlaneDistA", "strRefPlaneDistB", "strBeamAreaPoint1", "strBeamAreaPoint2", "strBeamAreaPoint3",
                        "strFlatroofWindzoneWarning002", "strErrSectionalSteelNotFound", "strErrSectionalSteelToMutchTypes", "strSectional_I",
                        "strSectional_T", "strSectional_U", "strSectional_Z", "strProgressComputeRoofstyle", "strProgressRoofInsertComponents",
                        "strProgressRoofUpdateDormerWalls", "strRoofMergeProgressConstructSolidGeometry", "strRoofMergeProgressMerging",
                        "strRoofStructureProgressAnglerafters", "strRoofStructureProgressInitializing", "strRoofStructureProgressRafters",
                        "strRoofDragg", "strChangeRoofDragg", "mnuSelectChangeRoofDragging", "strRoofTileSeperate", "mnuChangeCentrePurlinGroundDis",
                        "mnuChangeCentrePurlinSuppHeight", "mnuChangeRidgePurlinSuppHeight" },
                    ["Torvolio.PlugIns.RoofConsEx.ResourceHelper"] = new[] {
                        "strHallPurAllSurfaces", "strHallPurSingleSurfaces", "strInsertHallPur",
                        "strEavesTypeParallel", "strEavesTypeVertical", "strEavesTypeVerticalTop", "strHallPurlinTypeDouble",
                        "strHallPurlinTypeSingle", "strHallPurlinTypeBetween", "strBattensSingleSurfaces", "strBattensAllSurfaces" },
                    ["Torvolio.PlugIns.Converter.ResourceHelper"] = new[] {
                        "strConverting3DObjects" }
                };
                // Formats and the number of values their callers give them
                var formats = new Dictionary<string, (string key, int values)[]>
                {
                    // Each format is paired with the number of values its caller passes. For 2
                    // values the text is formatted with "#0#" and "#1#", and each marker must
                    // appear in the result. A null text becomes an empty format and fails. A
                    // placeholder beyond the given values makes string.Format throw a
                    // FormatException.
                    ["Torvolio.CaltaRa.ResourceHelper"] = new[] {
                        ("strMountingFormatProfileH", 1), ("strMountingFormatProfileV", 1), ("strMountingFormatRoofHooks", 1), ("strMountingFormatEndClamps", 1),
                        ("strMountingFormatMidClamps", 1), ("strMountingFormatRailClamps", 1), ("strMountingFormatModules", 1), ("strMountingFormatPeakPower", 1),
                        ("strNetAreaUpper", 1), ("strNetAreaLower", 1), ("strUpdateProgressClippingFormat", 2), ("msgRoomExists", 1),
                        ("msgFrameParameterNotApplied", 1), ("msgParameterNotApplied", 1), ("strLayoutDetailsFormat", 2), ("strProfileDetailsFormat", 2),
                        ("strSolidDetailsFormat", 2), ("strOpeningConstructionDetailsFormat", 2), ("strBarArrangementDetailsFormat", 2),
                        ("strRailingDetailsFormat", 2), ("strFenceDetailsFormat", 2), ("strPowerSymbolDetailsFormat", 2) },
                    ["Torvolio.PlugIns.StartWizard.ResourceHelper"] = new[] { ("strWrongDimension", 1) },
                    ["Torvolio.PlugIns.AcpLoader.ResourceHelper"] = new[] { ("strWarningUnknownOpening", 1) },
                    ["FenviVan.MelvaTix.ResourceHelper"] = new[] { ("strFlatroofWindzoneWarning001", 1) },
                    ["Torvolio.CyGUI.ResourceHelper"] = new[] { ("mnuChooseFile", 1) }
                };
                // Dialogs and the controls whose texts their resources hold
                var forms = new Dictionary<string, string[]>
                {
                    ["Torvolio.PlugIns.ConstructionalParts.Bearer.BearerPropertiesPage"] = new[] { "grpDisplayFormat2D" },
                    ["Torvolio.PlugIns.ConstructionalParts.Ceiling.CeilingPropertiesPage"] = new[] { "chkUseMaterialFillProps" },
                    ["Torvolio.PlugIns.ConstructionalParts.Floor.FloorPropertiesPage"] = new[] { "chkUseMaterialFillProps" },
                    ["Torvolio.PlugIns.ConstructionalParts.Openings.AdditionalOpeningElementsPage"] = new[] { "lbl3DObject", "btnRotRight45", "btnRotRight30",
                        "btnRotLeft45", "btnRotRight90", "btnRotLeft30", "btnRotLeft90", "optFittingPos", "lbl3DFitting", "valueListItem5", "valueListItem6", "valueListItem7" },
                    ["Torvolio.PlugIns.ConstructionalParts.Wall.ToolExtendWallControl"] = new[] { "valueListItem3", "valueListItem13", "valueListItem14",
                        "valueListItem15", "valueListItem16" },
                    ["Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard.EditLayoutRepDialog"] = new[] { "clmChangeRep" },
                    ["Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard.TransferWallLayoutWizard"] = new[] { "clmActive" },
                    ["Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard.WallChangeLayoutWizardPage1"] = new[] { "clmLockLayer" },
                    ["Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard.WallChangeLayoutWizardPage2"] = new[] { "clmLockLayer" },
                    ["Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard.WallEditLayoutWizardPage"] = new[] { "clmChangeRep" },
                    ["Torvolio.PlugIns.ConstructionalParts.Wall.WallPropertiesPage"] = new[] { "lblRevealLineProps" },
                    ["Torvolio.PlugIns.SolarPlants.Flat.SolarAreaPropertiesPage"] = new[] { "lblModuleLineProps", "lblAreaLineProps" },
                    ["Torvolio.PlugIns.SolarPlants.Flat.Tools.SetGridOptionsControl"] = new[] { "optDirX", "optDirY", "lblDefaultDir" },
                    ["Torvolio.PlugIns.SolarPlants.PartsList.SolarPartsListHandlingControl"] = new[] { "lblHintDelete" },
                    ["Torvolio.PlugIns.RoofConstruction.Dormers.DormerWallPage"] = new[] { "btnFrontWallProps", "btnLeftWallProps", "btnRightWallProps", "grp2dView" },
                    ["FenviVan.MelvaTix.Elements.Common.BeamMainPage"] = new[] { "labelLenX" },
                    ["FenviVan.MelvaTix.Elements.Common.ElementPositionPage"] = new[] { "valueListItem46", "valueListItem47", "valueListItem48", "valueListItem49",
                        "valueListItem50", "valueListItem51", "valueListItem52", "valueListItem53", "valueListItem54" },
                    ["FenviVan.MelvaTix.IxreTia.SectionPair.AdjustEavesHeightDialog"] = new[] { "ultraGroupBox1", "ultraGroupBox2" },
                    ["FenviVan.MelvaTix.IxreTia.SectionPair.AdjustRidgeHeightDialog"] = new[] { "ultraGroupBox1", "ultraGroupBox2", "ultraLabel1" },
                    ["FenviVan.MelvaTix.IxreTia.WoodenPartListPreviewDlg"] = new[] { "commLen" },
                    ["Torvolio.PlugIns.RoofConsEx.MetalCladding.TrapezoidaleProfileEditor"] = new[] { "ultraTab1", "ultraTab2", "ultraTab3", "ultraTab4" },
                    ["Torvolio.PlugIns.RoofConsEx.RoofProfile.RoofBattensForm"] = new[] { "ultraLabel4", "ultraLabel8", "ultraLabel9", "ultraCheckEditor3",
                        "ultraLabel10", "ultraLabel11", "ultraLabel12", "ultraCheckEditor4", "ultraLabel13" },
                    ["Torvolio.PlugIns.Terrain.PathConstruction.PathConstructionPropertiesPage"] = new[] { "btnRotRight45", "btnRotRight30", "btnRotLeft45",
                        "btnRotRight90", "btnRotLeft30", "btnRotLeft90" },
                    ["Torvolio.PlugIns.Converter.ConvertTexToMatSettingsPage"] = new[] { "chkSaveDirStructure" },
                    ["Torvolio.PlugIns.Converter.ConvertTexToObjSettingsPage"] = new[] { "chkSaveDirStructure" },
                    ["Torvolio.CaltaRa.Controls.MoveAndAdjustWallDialog"] = new[] { "lblAdjustMsg" },
                    ["Torvolio.CaltaRa.Elements.Grids.SurfaceGridControl"] = new[] { "valueListItem3", "valueListItem13", "valueListItem14", "valueListItem15",
                        "valueListItem16" },
                    ["Torvolio.CaltaRa.Elements.Openings.OpenIn3DDialog"] = new[] { "chkOpenIn3D" },
                    ["Torvolio.CaltaRa.Elements.Wiring.WirePropertiesPage"] = new[] { "chkAdjustTargetPos", "chkAdjustSourcePos", "grpLineProps", "lblLineProps" },
                    ["Torvolio.CaltaRa.Printing.PrintingSequenceDialog"] = new[] { "parentHeader2" },
                    ["Torvolio.CaltaRa.ViewAECPropertiesPage"] = new[] { "lblRoofEdgesAboutCutLineProps", "lblRoofIsobaricHeight2", "lblRoofIsobaricLineProps2",
                        "lblRoofIsobaricHeight1", "lblRoofIsobaricLineProps1", "lblWallsUnderRoofFillProps", "lblWallsUnderRoofLineProps", "lblRoofPitchLineProps",
                        "lblRoofSurfaceLineProps", "lblRoofSurfaceFillProps" },
                    ["Torvolio.CyNcStruct.FormTimberPartsListExample"] = new[] { "commLen" },
                    ["Torvolio.ZenlaFen.MinimizeInfoDialog"] = new[] { "lblMinimizeMessage" },
                    ["Torvolio.PlugIns.PowerPlan.Wizard.PowerPlanWizard"] = new[] { "lblSunProtectionPos", "lblSunProtectionSetPos", "lblTemperatureControl",
                        "lblCO2Sensor", "lblValveControl" }
                };
                // Resolves a full type name in the first loaded assembly that defines it; First
                // throws if none does.
                System.Func<string, System.Type> type = name => System.AppDomain.CurrentDomain.GetAssemblies().Select(assembly => assembly.GetType(name)).First(found => found != null);
                // Calls the helper's GetString(string) by reflection with a null target, which
                // works only for a static method. If no such overload exists, GetMethod returns
                // null and the call throws.
                System.Func<string, string, string> read = (helper, key) => (string)type(helper).GetMethod("GetString", new[] { typeof(string) }).Invoke(null, new object[] { key });
                // The same dock-area lookup as in the other tests.
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                // Every (key, text) pair from every helper, followed by three toolbar captions
                // checked under their tool keys.
                var texts = keys.SelectMany(helper => helper.Value.Select(key => (key, text: read(helper.Key, key))))
                    .Concat(new[] { "SectionViewHow1", "SectionViewHow2", "MeasuringDistancePolygonText" }.Select(key => (key, text: toolbars.Tools[key].SharedProps.Caption)));
                // A key spelt out: a space before each capital that follows a small letter or a digit ("Open in3 d", "How beam2 p"), or also
                // before each number ("Wall how 3"), an underscore as a space ("Sectional i")
                System.Func<string, string, string> spelt = (key, between) => System.Text.RegularExpressions.Regex.Replace(key, between, " ").Replace('_', ' ').ToLowerInvariant();
                // Compares the lowercased text with the key, both as written and with a leading
                // str, mnu or "Strings." removed, each split two ways. For "strWallHow3",
                // "WallHow3" splits to "wall how3" and to "wall how 3", so a text "Wall How 3"
                // matches. For "strSectional_I", the underscore turns "Sectional_I" into
                // "sectional i".
                System.Func<string, string, bool> spells = (text, key) => new[] { key, System.Text.RegularExpressions.Regex.Replace(key, "^(str|mnu|Strings\\.)", "") }
                    .Any(name => new[] { "(?<=[a-z0-9])(?=[A-Z])", "(?<=[a-z0-9])(?=[A-Z])|(?<=[A-Za-z])(?=[0-9])" }.Any(between => text.ToLowerInvariant() == spelt(name, between)));
                // A text fails if it is null, empty or a spelt-out key. Each failure is listed as
                // the key followed by the quoted text.
                Assert.Empty(texts.Where(found => string.IsNullOrEmpty(found.text) || spells(found.text, found.key)).Select(found => found.key + " \"" + found.text + "\""));
                // A format shows each value its caller gives it
                Assert.Empty(formats.SelectMany(helper => helper.Value.Select(format => (format.key, text: read(helper.Key, format.key), format.values)))
                    .Where(format => Enumerable.Range(0, format.values).Any(i => !string.Format(format.text ?? "", Enumerable.Range(0, format.values)
                        .Select(value => (object)("#" + value + "#")).ToArray()).Contains("#" + i + "#"))).Select(format => format.key + " \"" + format.text + "\""));
                // A control's text is more than its name spelt out ("Value list item5", "Co 2sensor", "Ultra group box1", "Rot right 45")
                System.Func<string, string> letters = text => new string(text.Where(char.IsLetterOrDigit).ToArray()).ToLowerInvariant();
                // Reads each control's "<name>.Text" through a ComponentResourceManager for the
                // dialog type. The text fails if it is empty, if its lowercased letters and digits
                // equal the name's, or if they equal the name without its leading lowercase
                // prefix. For "btnRotRight45", the text "Rot right 45" gives "rotright45" and
                // fails.
                Assert.Empty(forms.SelectMany(form => form.Value.Select(control => (control, text: new System.ComponentModel.ComponentResourceManager(type(form.Key)).GetString(control + ".Text"))))
                    .Where(found => string.IsNullOrEmpty(found.text) || letters(found.text) == letters(found.control)
                        || letters(found.text) == letters(System.Text.RegularExpressions.Regex.Replace(found.control, "^[a-z]+", "")))
                    .Select(found => found.control + " \"" + found.text + "\""));
            });
        }

        /// <summary>Every tool of the plug-ins' categories, and every sub and how tool of them, gets a tool in the
        /// window, whatever kind the plug-in gives it.</summary>
        [Fact]
        public void EveryCategoryToolGetsATool()
        {
            // Checks that every tool a plug-in category declares, at any depth, has a tool in the
            // window.
            ProgramWindow.Run(window =>
            {
                // The same dock-area lookup as in the other tests.
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                // Reads MDIParent's private categoriesById field by reflection. The cast throws if
                // it is not a Hashtable, and a missing field makes GetValue throw.
                var categories = (System.Collections.Hashtable)typeof(MDIParent).GetField("categoriesById", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(window);
                // OfType keeps only CategoryToolsData values. A tool counts as present when the
                // toolbars manager holds a key equal to its ToolID's string form. Each missing
                // tool is reported with its name and type.
                List<string> missing = categories.Values.OfType<CategoryToolsData>().SelectMany(c => All(c.CategoryTools))
                    .Where(t => !toolbars.Tools.Exists(t.ToolID.ToString())).Select(t => t.ToolName + " (" + t.ToolType + ")").ToList();
                // An empty list means every declared tool, nested ones included, got a toolbar
                // tool.
                Assert.Empty(missing);
            });
        }

        /// <summary>
        /// Walks the tree depth-first, each tool before its sub and how tools. A tool A whose subs
        /// are B (which has sub C) and then D yields A, B, C, D.
        /// </summary>
        static IEnumerable<ToolsData> All(ToolsDataList tools)
        {
            // A null list is walked as an empty one, so tools without sub or how tools end the
            // recursion.
            foreach (ToolsData tool in tools ?? new ToolsDataList())
            {
                // The parent is yielded before its subs, so a caller sees the categories' order
                // kept.
                yield return tool;
                // The recursion reaches any depth; each level is another nested iterator.
                foreach (ToolsData sub in All(tool.SubOrHowTools))
                    yield return sub;
            }
        }

        /// <summary>
        /// Takes a top-level menu from the main menu bar by key; the cast throws if that tool is
        /// not a popup.
        /// </summary>
        static PopupMenuTool Menu(UltraToolbarsManager toolbars, string key)
        {
            // Only direct tools of MainMenubar are searched, not nested popups.
            return (PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools[key];
        }

        /// <summary>
        /// Finds the one direct entry of a menu whose caption matches exactly.
        /// </summary>
        static ToolBase Entry(PopupMenuTool menu, string caption)
        {
            // Single throws if no entry or more than one entry has the caption.
            return menu.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == caption);
        }

        /// <summary>Shows a plug-in's category and clicks one of its tools (or a tool in one of its popups); returns
        /// the name of the tool that runs then.</summary>
        static string Start(MDIParent window, UltraToolbarsManager toolbars, string category, string caption)
        {
            // Aborting first empties the stack, so the Peek below sees the tool this click started
            // rather than one left running.
            CyApp.ActiveDocument.ToolStack.AbortAllTools();
            // The category is the first PlugIn bar tool with that caption.
            window.InvokeToolClickEvent(toolbars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == category).Key);
            // Searches the What bar's shown tools and their popups' contents, and clicks the first
            // one with the caption.
            window.InvokeToolClickEvent(Shown(toolbars, "What").First(t => t.SharedProps.Caption == caption).Key);
            // If no tool is running, Peek yields null and so does the returned name, which fails
            // the callers' Assert.Equal.
            return CyApp.ActiveDocument.ToolStack.Peek()?.GetType().Name;
        }

        /// <summary>A checkable plug-in entry of the File menu that has sub-entries is placed there as a menu
        /// holding its sub-entry.</summary>
        [Fact]
        public void ACheckableMenuEntryWithSubEntriesIsPlacedAsAMenu()
        {
            // Adds a made-up checkable entry with one sub-entry to the File menu and checks how it
            // is placed.
            ProgramWindow.Run(window =>
            {
                // A handler that does nothing, since the entries are never clicked.
                MenuEntryEventHandler none = (view, key) => { };
                // The GUID in "N" form, 32 hex digits, keeps the caption distinct from every other
                // entry.
                PlugInMenuEntry sub = new PlugInMenuEntry(null, "Sub entry " + System.Guid.NewGuid().ToString("N"), MenuCategories.File, SubMenuCategories.FileNew, none);
                // A checkable parent holding the sub-entry in its list.
                PlugInMenuEntry entry = new PlugInMenuEntry(null, "Checkable entry " + System.Guid.NewGuid().ToString("N"), MenuCategories.File,
                    SubMenuCategories.FileNew, none, -1, new List<PlugInMenuEntry> { sub }) { IsCheckable = true };
                // The entry is placed in the window's menus.
                window.AddPlugInMenuEntry(entry);

                // The same dock-area lookup as in the other tests.
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                // The cast throws if FileMenu is not a popup.
                PopupMenuTool fileMenu = (PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools["FileMenu"];
                // IsType requires the placed tool to be exactly PopupMenuTool, not a subclass, and
                // returns it cast.
                PopupMenuTool placed = Assert.IsType<PopupMenuTool>(fileMenu.Tools[entry.Key]);
                // The sub-entry must sit inside that popup, matched by key.
                Assert.Contains(placed.Tools.Cast<ToolBase>(), t => t.Key == sub.Key);
                // Removes the placed popup so the File menu is left without the test entry.
                fileMenu.Tools.Remove(placed);
            });
        }

        /// <summary>The tools a bar shows, and those in its popups.</summary>
        static IEnumerable<ToolBase> Shown(UltraToolbarsManager toolbars, string bar)
        {
            // A tool counts as shown unless its Visible is explicitly False, so Default counts as
            // shown. A popup is yielded first, then all of its own tools, one level deep and
            // unfiltered: a bar A, P{B, C} gives A, P, B, C.
            return toolbars.Toolbars[bar].Tools.Cast<ToolBase>().Where(t => t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False)
                .SelectMany(t => t is PopupMenuTool menu ? new[] { t }.Concat(menu.Tools.Cast<ToolBase>()) : new[] { t });
        }

        /// <summary>
        /// Returns captions in the order Shown yields the tools.
        /// </summary>
        static List<string> Captions(UltraToolbarsManager toolbars, string bar)
        {
            // A List, so Assert.Equal compares the captions position by position.
            return Shown(toolbars, bar).Select(t => t.SharedProps.Caption).ToList();
        }
    }
}
