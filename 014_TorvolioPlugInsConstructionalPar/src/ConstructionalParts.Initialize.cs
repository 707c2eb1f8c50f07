/*
 * Builds the constructional-parts user interface when the host calls Initialize. It creates ribbon
 * categories, a toolbar toggle, modification-toolbar entries and property objects for walls,
 * bearers, ceilings, supports, chimneys, windows, doors, holes, foundations, floors and handrails.
 * Most tools form a three-level tree: a grouping tool holds specialized tools bound to an element
 * type and sub-type index, and these hold how tools whose click handlers start a drawing mode.
 * Property objects registered with the same type and index give those tools their pages. The two
 * categories go to the host only near the end, after every branch is filled; static events,
 * library file categories, option controls and paste handling are wired last.
 */
using System;
using System.Windows.Forms;

using Torvolio.CyPlugIn;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyGUI.Base;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Ceiling;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Support;
using Torvolio.CaltaRa.Elements.Chimney;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Floor;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CaltaRa.MultiMeasurement;


using Torvolio.PlugIns.ConstructionalParts.Wall;
using Torvolio.PlugIns.ConstructionalParts.Chimney;
using Torvolio.PlugIns.ConstructionalParts.Ceiling;
using Torvolio.PlugIns.ConstructionalParts.Support;
using Torvolio.PlugIns.ConstructionalParts.Foundation;
using Torvolio.PlugIns.ConstructionalParts.Floor;

using Torvolio.PlugIns.ConstructionalParts.Openings;
using Torvolio.PlugIns.ConstructionalParts.OpeningConstruction;

namespace Torvolio.PlugIns.ConstructionalParts
{
	public partial class ConstructionalParts : IPlugIn
	{
        #region Implementation of IPlugIn

        /// <summary>
        /// The host passes itself in, and every registration below goes through plugInHost or
        /// through a static registry. No step checks for an earlier call, so each call builds a new
        /// set of tools and subscribes every event handler again.
        /// </summary>
        public void Initialize(IPlugInHost plugInHost)
        {
            // OnAuthorizationCancelled is attached to the host's ApplicationClosing event before
            // any tool is built, so it stays attached even if a later step throws.
            plugInHost.ApplicationClosing += new ApplicationClosingEventHandler(OnAuthorizationCancelled);

            // Main category for the Building ribbon tab. Its ID comes from ResourceHelper.GetGuid
            // with a fixed key, and every tool below gets its ID the same way. The loops further
            // down recognise particular tools by comparing ToolID with a freshly looked-up GUID,
            // so a key must be spelled the same in both places.
            CategoryToolsData categoryData = new CategoryToolsData(ResourceHelper.GetGuid("ConstructionalParts"));
            ToolsData toolsData;
            ToolbarToolsData toolbarToolsData;
            // Second category, filled in the handrail region and placed on the ViewZoom tab
            // instead of the Building tab.
            CategoryToolsData categoryDataHR; // hand rail

            #region Category and wall tools


            // The category points back to this plug-in instance and shares the static s_imageList.
            // Every ToolImageIndex set below, and the icons passed to the toolbar and
            // modification-toolbar calls, index into that one list.
            categoryData.CategoryPlugIn = this;
            categoryData.CategoryAndToolsImageList = s_imageList;
            categoryData.CategoryImageIndex = imgMainMenu;
            categoryData.CategoryName = Resources.Strings.CategoryName;
            // The tooltip copies the name, so CategoryName must be assigned first. Each tool below
            // follows the same name-then-tooltip order.
            categoryData.CategoryToolTipText = categoryData.CategoryName;
            // This list must exist before the first CategoryTools.Add. Top-level entries are then
            // added in the order wall, bearer, ceiling, support, chimney, window, door, hole,
            // foundation, and that order fixes their order inside the category.
            categoryData.CategoryTools = new ToolsDataList();

            // Wall Tools
            toolsData = new ToolsData(ResourceHelper.GetGuid("WallTool"));
            // Grouping entry for all wall types. As a SimpleToolObject it is not bound to an
            // element type and has no click handler. Its SubOrHowTools list receives the seven
            // wall sub-type tools, and the loops below then walk that list to hang the drawing
            // modes under each one.
            toolsData.ToolName = Resources.Strings.WallTool;
            toolsData.ToolType = ToolsData.TypeOfTool.SimpleToolObject;
            toolsData.ToolImageIndex = imgWallOuter;
            toolsData.ToolTipText = toolsData.ToolName;
            toolsData.SubOrHowTools = new ToolsDataList();
            categoryData.CategoryTools.Add(toolsData);

            ToolsData toolType;
            // Outer wall. Each specialized wall tool names only an element type and index and sets
            // no click handler; drawing starts from the how tools attached to it later.
            toolType = new ToolsData(ResourceHelper.GetGuid("WallOuter"));
            toolType.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            toolType.ToolName = Resources.Strings.strWallOuter;
            toolType.ToolTipText = toolType.ToolName;
            toolType.ToolImageIndex = imgWallOuter;
            // The number passed here is the sub-type index of BaseWall. It must match the index of
            // the BaseWallProperties and BaseLayoutProperties registered further down for the same
            // type, or the tool gets no property pages. Wall indices are 0 to 4 on BaseWall, 5
            // on DivideRoomWall and 9 on FacadeWall.
            toolType.AttachToBaseObjectType(typeof(BaseWall), 0);
            toolsData.SubOrHowTools.Add(toolType);

            // Load-bearing inner wall, BaseWall index 1, built the same way as the outer wall.
            toolType = new ToolsData(ResourceHelper.GetGuid("WallCarryingInner"));
            toolType.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            toolType.ToolName = Resources.Strings.strWallCarryingInner;
            toolType.ToolTipText = toolType.ToolName;
            toolType.ToolImageIndex = imgWallCarryingInner;
            toolType.AttachToBaseObjectType(typeof(BaseWall), 1);
            toolsData.SubOrHowTools.Add(toolType);

            // Non-load-bearing inner wall, index 2. Like the others it is created without a
            // SubOrHowTools list; the first loop that reaches it creates one.
            toolType = new ToolsData(ResourceHelper.GetGuid("WallNotCarryingInner"));
            toolType.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            toolType.ToolName = Resources.Strings.strWallNotCarryingInner;
            toolType.ToolTipText = toolType.ToolName;
            toolType.ToolImageIndex = imgWallNotCarryingInner;
            toolType.AttachToBaseObjectType(typeof(BaseWall), 2);
            toolsData.SubOrHowTools.Add(toolType);

            // Lightweight wall, index 3.
            toolType = new ToolsData(ResourceHelper.GetGuid("WallLightWeight"));
            toolType.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            toolType.ToolName = Resources.Strings.strWallLightWeight;
            toolType.ToolTipText = toolType.ToolName;
            toolType.ToolImageIndex = imgWallLightWeight;
            toolType.AttachToBaseObjectType(typeof(BaseWall), 3);
            toolsData.SubOrHowTools.Add(toolType);

            // Movable wall, index 4, the last of the five sub-types that share the BaseWall type.
            toolType = new ToolsData(ResourceHelper.GetGuid("WallMoveable"));
            toolType.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            toolType.ToolName = Resources.Strings.strWallMoveable;
            toolType.ToolTipText = toolType.ToolName;
            toolType.ToolImageIndex = imgWallMoveable;
            toolType.AttachToBaseObjectType(typeof(BaseWall), 4);
            toolsData.SubOrHowTools.Add(toolType);

            // The room-dividing wall uses its own element type DivideRoomWall with index 5. Its
            // key "WallDivideRoom" is what the loops below test to keep the numeric, prompting and
            // two-point-variant modes away from it.
            toolType = new ToolsData(ResourceHelper.GetGuid("WallDivideRoom"));
            toolType.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            toolType.ToolName = Resources.Strings.strWallDivideRoom;
            toolType.ToolTipText = toolType.ToolName;
            toolType.ToolImageIndex = imgWallDivideRoom;
            toolType.AttachToBaseObjectType(typeof(DivideRoomWall), 5);
            toolsData.SubOrHowTools.Add(toolType);

            // The facade wall moves to index 9 on FacadeWall. It is not the excluded room-dividing
            // tool, so it receives every how tool an ordinary wall gets.
            toolType = new ToolsData(ResourceHelper.GetGuid("WallFacade"));
            toolType.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            toolType.ToolName = Resources.Strings.strWallFacade;
            toolType.ToolTipText = toolType.ToolName;
            toolType.ToolImageIndex = imgWallFacade;
            toolType.AttachToBaseObjectType(typeof(FacadeWall), 9);
            toolsData.SubOrHowTools.Add(toolType);

            // additional numeric input window togglebutton
            bool bOldNumericActive = false;
            // Toggle for the numeric wall input. Its click handler StartWallChainVariant starts
            // that input, and the same variable is passed to Add for each wall type in the loop
            // below.
            ToolsData xToolNumericActive = new ToolsData(ResourceHelper.GetGuid("WallNumeric"));
            xToolNumericActive.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xToolNumericActive.ToolName = Resources.Strings.strWallInputNumeric;
            xToolNumericActive.ToolTipText = xToolNumericActive.ToolName;
            xToolNumericActive.ToolImageIndex = imgWallHow1;
            xToolNumericActive.ToolClickHandler += new ToolClickEventHandler(StartWallChainVariant);
            // This is the first loop over the wall list, so the numeric entry becomes the first
            // how tool of every wall type except the room-dividing wall. For that wall, multi
            // two-point comes first instead.
            foreach (ToolsData tool in toolsData.SubOrHowTools)
            {
                if (tool.ToolID != ResourceHelper.GetGuid("WallDivideRoom"))
                {
                    // Specialized wall tools start without a SubOrHowTools list, so each loop
                    // creates it on first use and later loops append to the same list. Here six
                    // lists are created; the room-dividing wall gets its list in the next loop.
                    if (tool.SubOrHowTools == null) tool.SubOrHowTools = new ToolsDataList();
                    tool.SubOrHowTools.Add(xToolNumericActive);
                }
            }
            // read value from settings
            string cfgPath = "DefaultDialogData";
            // Reads whether the older prompting wall input is offered. The path is user
            // configuration, category DefaultDialogData, then the MessageSettings subcategory. If
            // either lookup returns null the flag stays false; otherwise GetValue is called with
            // false as its default argument.
            Torvolio.PrilaZo.Configuration.CyConfigCategory cat = Torvolio.PrilaZo.GlobalConfig.UserConfig.Categories[cfgPath, false];
            if (cat != null)
            {
                Torvolio.PrilaZo.Configuration.CyConfigCategory cat2 = cat.Categories["Torvolio.CyCore.Settings.MessageSettings", false];
                if (cat2 != null)
                    bOldNumericActive = cat2.GetValue<bool>("Torvolio.PlugIns.ConstructionalParts.ShowOldNumeric", false);
            }
            // Registers the same key as an application message with the value just read.
            // bOldNumericActive is not read again after the tree is built, so the tool tree built
            // here keeps the choice made at this moment whatever the setting becomes later.
            Torvolio.CyCore.Application.RegisterAppMessage("Torvolio.PlugIns.ConstructionalParts.ShowOldNumeric", Resources.Strings.strActivateOldNumericWallInput, bOldNumericActive);

            // Multi two-point wall drawing, handled by StartWallChain.
            ToolsData xWallHow1 = new ToolsData(ResourceHelper.GetGuid("WallHow1"));
            xWallHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xWallHow1.ToolName = Resources.Strings.strMultiTwoPoints;
            xWallHow1.ToolTipText = xWallHow1.ToolName;
            xWallHow1.ToolImageIndex = imgWallHow1;
            xWallHow1.ToolClickHandler += new ToolClickEventHandler(StartWallChain);
            // Multi two-point mode goes to all wall types, including the room-dividing wall.
            foreach (ToolsData tool in toolsData.SubOrHowTools)
            {
                // Each wall type receives this entry after the numeric toggle. For the
                // room-dividing wall, which skipped the first loop, this line creates its list.
                if (tool.SubOrHowTools == null) tool.SubOrHowTools = new ToolsDataList();
                tool.SubOrHowTools.Add(xWallHow1);
            }

            // Plain two-point wall drawing, handled by StartWallTwoPoints.
            ToolsData xWallHow2 = new ToolsData(ResourceHelper.GetGuid("WallHow2"));
            xWallHow2.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xWallHow2.ToolName = Resources.Strings.strTwoPoints;
            xWallHow2.ToolTipText = xWallHow2.ToolName;
            xWallHow2.ToolImageIndex = imgWallHow2;
            xWallHow2.ToolClickHandler += new ToolClickEventHandler(StartWallTwoPoints);
            // Two-point mode also goes to all wall types, after multi two-point, which sets
            // their order in the list.
            foreach (ToolsData tool in toolsData.SubOrHowTools)
            {
                if (tool.SubOrHowTools == null) tool.SubOrHowTools = new ToolsDataList();
                tool.SubOrHowTools.Add(xWallHow2);
            }

            // The prompting mode WallHow3 exists only when the setting read above is true. With
            // it, an outer wall's list holds numeric, multi two-point, two-point, prompting and
            // two-point variant in that order, five entries. Without it the list holds four.
            if (bOldNumericActive)
            {
                ToolsData xWallHow3 = new ToolsData(ResourceHelper.GetGuid("WallHow3"));
                xWallHow3.ToolType = ToolsData.TypeOfTool.SpecializedTool;
                xWallHow3.ToolName = Resources.Strings.strWallHow3;
                xWallHow3.ToolTipText = xWallHow3.ToolName;
                xWallHow3.ToolImageIndex = imgWallHow3;
                xWallHow3.ToolClickHandler += new ToolClickEventHandler(StartWallChainPrompting);
                foreach (ToolsData tool in toolsData.SubOrHowTools)
                {
                    // Tools are compared by GUID. The room-dividing wall is skipped, so prompting
                    // is never offered for it.
                    if (tool.ToolID == ResourceHelper.GetGuid("WallDivideRoom")
                        || tool.ToolID == ResourceHelper.GetGuid("WallNumeric"))
                        continue;
                    if (tool.SubOrHowTools == null) tool.SubOrHowTools = new ToolsDataList();
                    tool.SubOrHowTools.Add(xWallHow3);
                }
            }

            // Two-point variant, handled by StartWallTwoPointsVariant.
            ToolsData xWallHow4 = new ToolsData(ResourceHelper.GetGuid("WallHow4"));
            xWallHow4.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xWallHow4.ToolName = Resources.Strings.strWallHow4;
            xWallHow4.ToolTipText = xWallHow4.ToolName;
            xWallHow4.ToolImageIndex = imgWallHow4;
            xWallHow4.ToolClickHandler += new ToolClickEventHandler(StartWallTwoPointsVariant);
            // After this loop the room-dividing wall still holds just multi two-point and
            // two-point, while the six other wall types end with this variant.
            foreach (ToolsData tool in toolsData.SubOrHowTools)
            {
                // only for walls
                if (tool.ToolID == ResourceHelper.GetGuid("WallDivideRoom"))
                    continue;

                // By this point every list already exists; the null check only matters if the
                // loops above are reordered or removed.
                if (tool.SubOrHowTools == null) tool.SubOrHowTools = new ToolsDataList();
                tool.SubOrHowTools.Add(xWallHow4);
            }

            // Wall property objects are registered in two blocks. The first gives
            // BaseWallProperties to indices 0 to 5, the second gives BaseLayoutProperties to the
            // same six type and index pairs, and the facade wall's index 9 follows after them.
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseWall), 0, false));
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseWall), 1, false));
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseWall), 2, false));
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseWall), 3, false));
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseWall), 4, false));
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(DivideRoomWall), 5, false));

            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseWall), 0, false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseWall), 1, false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseWall), 2, false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseWall), 3, false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseWall), 4, false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(DivideRoomWall), 5, false));
            // FacadeWall index 9 gets wall and layout properties plus FacadeWallGridProperties,
            // which takes only the type and index. That makes three property objects for the
            // facade wall where the other wall types have two.
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(FacadeWall), 9, false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(FacadeWall), 9, false));
            plugInHost.RegisterBasePropertiesObject(new Torvolio.CaltaRa.Elements.Wall.FacadeGrid.FacadeWallGridProperties(typeof(FacadeWall), 9));

            #endregion

            #region bearer

            // The bearer group mirrors the wall group on a smaller scale. It has two sub-types,
            // under-beam and upstand beam, bound to BaseBearer indices 7 and 8, and two how tools.
            ToolsData xBearerTools = new ToolsData(ResourceHelper.GetGuid("BearerTool"));
            xBearerTools.ToolName = Resources.Strings.strBearerTool;
            xBearerTools.ToolType = ToolsData.TypeOfTool.SimpleToolObject;
            xBearerTools.ToolImageIndex = imgBearerUnderBeam;
            xBearerTools.ToolTipText = xBearerTools.ToolName;
            xBearerTools.SubOrHowTools = new ToolsDataList();
            categoryData.CategoryTools.Add(xBearerTools);

            // Under-beam bearer, BaseBearer index 7. The group icon above uses the same image.
            toolType = new ToolsData(ResourceHelper.GetGuid("BearerUnderBeam"));
            toolType.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            toolType.ToolName = Resources.Strings.strBearerUnderBeam;
            toolType.ToolTipText = toolType.ToolName;
            toolType.ToolImageIndex = imgBearerUnderBeam;
            toolType.AttachToBaseObjectType(typeof(BaseBearer), 7);
            xBearerTools.SubOrHowTools.Add(toolType);

            // Upstand beam, index 8.
            toolType = new ToolsData(ResourceHelper.GetGuid("BearerUpstandBeam"));
            toolType.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            toolType.ToolName = Resources.Strings.strBearerUpstandBeam;
            toolType.ToolTipText = toolType.ToolName;
            toolType.ToolImageIndex = imgBearerUpstandBeam;
            toolType.AttachToBaseObjectType(typeof(BaseBearer), 8);
            xBearerTools.SubOrHowTools.Add(toolType);

            // Multi two-point bearer drawing through toolNewBearer. It reuses the wall string
            // strMultiTwoPoints but has its own icon, and it is added to both bearer types.
            ToolsData xBeamHow1 = new ToolsData(ResourceHelper.GetGuid("BearerHow1"));
            xBeamHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xBeamHow1.ToolName = Resources.Strings.strMultiTwoPoints;
            xBeamHow1.ToolTipText = xBeamHow1.ToolName;
            xBeamHow1.ToolImageIndex = imgBearerHow1;
            xBeamHow1.ToolClickHandler += new ToolClickEventHandler(toolNewBearer);
            // Both bearer types are already in the list, so each gets this mode as its first how
            // tool.
            foreach (ToolsData tool in xBearerTools.SubOrHowTools)
            {
                if (tool.SubOrHowTools == null) tool.SubOrHowTools = new ToolsDataList();
                tool.SubOrHowTools.Add(xBeamHow1);
            }

            // Two-point bearer drawing through toolNewBearerAbsolute. It is added after multi
            // two-point, so it is second in each bearer's list.
            ToolsData xBeamHow2 = new ToolsData(ResourceHelper.GetGuid("BearerHow2"));
            xBeamHow2.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xBeamHow2.ToolName = Resources.Strings.strTwoPoints;
            xBeamHow2.ToolTipText = xBeamHow2.ToolName;
            xBeamHow2.ToolImageIndex = imgBearerHow2;
            xBeamHow2.ToolClickHandler += new ToolClickEventHandler(toolNewBearerAbsolute);
            foreach (ToolsData tool in xBearerTools.SubOrHowTools)
            {
                if (tool.SubOrHowTools == null) tool.SubOrHowTools = new ToolsDataList();
                tool.SubOrHowTools.Add(xBeamHow2);
            }

            // Bearers are registered with the wall property classes, BaseWallProperties and
            // BaseLayoutProperties. They are keyed by BaseBearer and the same indices 7 and 8 the
            // bearer tools were attached with.
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseBearer), 7, false));
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseBearer), 8, false));

            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseBearer), 7, false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseBearer), 8, false));

            #endregion

            #region ceiling ^

            // The ceiling uses three levels with single entries: a grouping tool, one specialized
            // tool, then rectangle and polygon how tools. The grouping tool and the specialized
            // tool share name and icon.
            ToolsData toolCeiling = new ToolsData(ResourceHelper.GetGuid("CeilingMultiTool"));
            toolCeiling.ToolName = Resources.Strings.strCeilingToolName;
            toolCeiling.ToolType = ToolsData.TypeOfTool.SimpleToolObject;
            toolCeiling.ToolImageIndex = imgCeiling;
            toolCeiling.ToolTipText = toolCeiling.ToolName;
            toolCeiling.SubOrHowTools = new ToolsDataList();
            categoryData.CategoryTools.Add(toolCeiling);

            // The specialized ceiling tool is bound to BaseCeiling index 0, and that pair has to
            // match the layout properties registered below.
            ToolsData xCeilingTool = new ToolsData(ResourceHelper.GetGuid("CeilingTool"));
            xCeilingTool.ToolName = Resources.Strings.strCeilingToolName;
            xCeilingTool.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xCeilingTool.ToolImageIndex = imgCeiling;
            xCeilingTool.ToolTipText = xCeilingTool.ToolName;
            xCeilingTool.AttachToBaseObjectType(typeof(BaseCeiling), 0);
            xCeilingTool.SubOrHowTools = new ToolsDataList();
            toolCeiling.SubOrHowTools.Add(xCeilingTool);

            // Rectangle ceiling mode, StartCeilingRectangleTool. It uses the shared default
            // rectangle icon, which the foundation rectangle modes use as well.
            ToolsData xCeilingHow1 = new ToolsData(ResourceHelper.GetGuid("CeilingHowRect"));
            xCeilingHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xCeilingHow1.ToolName = Resources.Strings.strHowRect;
            xCeilingHow1.ToolTipText = xCeilingHow1.ToolName;
            xCeilingHow1.ToolImageIndex = imgDefaultHowRect;
            xCeilingHow1.ToolClickHandler += new ToolClickEventHandler(StartCeilingRectangleTool);
            xCeilingTool.SubOrHowTools.Add(xCeilingHow1);

            // Polygon ceiling mode, StartCeilingPolygonTool. It is added after the rectangle mode,
            // so it is listed second.
            ToolsData xCeilingHow2 = new ToolsData(ResourceHelper.GetGuid("CeilingHowPolygon"));
            xCeilingHow2.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xCeilingHow2.ToolName = Resources.Strings.strHowPolygon;
            xCeilingHow2.ToolTipText = xCeilingHow2.ToolName;
            xCeilingHow2.ToolImageIndex = imgDefaultHowPolygon;
            xCeilingHow2.ToolClickHandler += new ToolClickEventHandler(StartCeilingPolygonTool);
            xCeilingTool.SubOrHowTools.Add(xCeilingHow2);

            // BaseCeilingProperties takes only a flag here, unlike the layout object next to it,
            // which names BaseCeiling index 0.
            plugInHost.RegisterBasePropertiesObject(new BaseCeilingProperties(false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseCeiling), 0, false));

            #endregion

            #region toolbar

            // add toolbar
            toolbarToolsData = new ToolbarToolsData(ApplicationToolbars.ViewZoom);
            // Ceiling visibility toggle for the ViewZoom toolbar, sharing the image list with the
            // category tools.
            toolbarToolsData.ParentPlugIn = this;
            toolbarToolsData.ToolbarToolsImageList = s_imageList;

            toolbarToolsData.ToolbarTools = new ToolsDataList(1);
            // toolsData is reused for the toolbar button. The wall group built with this variable
            // is already in the category list, so reassigning the variable leaves that entry
            // untouched.
            toolsData = new ToolsData(ResourceHelper.GetGuid("CeilingOnOff"));
            toolsData.ToolName = Resources.Strings.strCeilingOnOff;
            // StateObject makes this an on/off button, and ToggleCeilingVisibility runs on each
            // click. Unlike the other tools, it gets an empty tooltip instead of a copy of its
            // name, and it shows its image only.
            toolsData.ToolType = ToolsData.TypeOfTool.StateObject;
            toolsData.ToolImageIndex = imgCeilingOnOff;
            toolsData.ToolTipText = "";
            toolsData.DisplayStyle = ToolsData.ToolStyle.ImageOnly;
            toolsData.ToolClickHandler += new ToolClickEventHandler(ToggleCeilingVisibility);
            toolbarToolsData.ToolbarTools.Add(toolsData);
            plugInHost.ToolbarAddTools(toolbarToolsData);

            // The quick-access toolbar receives only the tool's ID. The call follows
            // ToolbarAddTools, which has just handed the tool with that ID to the host.
            plugInHost.QuickAccessToolBarAddExistingTools(toolsData.ToolID);

            #endregion

            #region support tools

            // Support group. The elliptical support is added first with BaseSupport index 1 and
            // the rectangular one second with index 0, so list order does not follow the index.
            ToolsData toolSupport = new ToolsData(ResourceHelper.GetGuid("SupportTools"));
            toolSupport.ToolName = Resources.Strings.strSupportToolName;
            toolSupport.ToolType = ToolsData.TypeOfTool.SimpleToolObject;
            toolSupport.ToolImageIndex = imgSupportRun;
            toolSupport.ToolTipText = toolSupport.ToolName;
            toolSupport.SubOrHowTools = new ToolsDataList();
            categoryData.CategoryTools.Add(toolSupport);

            ToolsData xSupportTool = new ToolsData(ResourceHelper.GetGuid("SupportEllipticalTool"));
            xSupportTool.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xSupportTool.ToolName = Resources.Strings.strSupportEllipticalToolName;
            xSupportTool.ToolTipText = xSupportTool.ToolName;
            xSupportTool.ToolImageIndex = imgSupportRun;
            xSupportTool.AttachToBaseObjectType(typeof(BaseSupport), 1);
            toolSupport.SubOrHowTools.Add(xSupportTool);

            // xSupportTool is reused for the rectangular support after the elliptical tool has
            // been added to the list.
            xSupportTool = new ToolsData(ResourceHelper.GetGuid("SupportRectTool"));
            xSupportTool.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xSupportTool.ToolName = Resources.Strings.strSupportRectToolName;
            xSupportTool.ToolTipText = xSupportTool.ToolName;
            xSupportTool.ToolImageIndex = imgSupportRect;
            xSupportTool.AttachToBaseObjectType(typeof(BaseSupport), 0);
            toolSupport.SubOrHowTools.Add(xSupportTool);

            // Support properties are keyed by SupportType instead of by a type and index pair. The
            // two objects cover the two support tools above.
            plugInHost.RegisterBasePropertiesObject(new BaseSupportProperties(SupportType.elliptical));
            plugInHost.RegisterBasePropertiesObject(new BaseSupportProperties(SupportType.rectangle));

            ToolsData xSupportHow1 = new ToolsData(ResourceHelper.GetGuid("SupportHowFree"));
            xSupportHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xSupportHow1.ToolName = Resources.Strings.strSupportHowFree;
            xSupportHow1.ToolTipText = xSupportHow1.ToolName;
            xSupportHow1.ToolImageIndex = imgDefaultHowFree;
            xSupportHow1.ToolClickHandler += new ToolClickEventHandler(StartSupportTool);
            // The single free-placement mode, StartSupportTool, goes to both support types. The
            // loop runs after both are in the list, so neither is missed.
            foreach (ToolsData tool in toolSupport.SubOrHowTools)
            {
                if (tool.SubOrHowTools == null) tool.SubOrHowTools = new ToolsDataList();
                tool.SubOrHowTools.Add(xSupportHow1);
            }

            #endregion

            #region Chimney

            // The chimney differs from the other groups. Its specialized tool, bound to
            // BaseChimney index 0, goes straight into the category without a grouping tool and
            // carries one free-placement mode.
            toolsData = new ToolsData(ResourceHelper.GetGuid("ChimneyTool"));
            toolsData.ToolName = Resources.Strings.ChimneyTool;
            toolsData.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            toolsData.ToolImageIndex = imgChimney;
            toolsData.ToolTipText = toolsData.ToolName;
            toolsData.AttachToBaseObjectType(typeof(BaseChimney), 0);
            toolsData.SubOrHowTools = new ToolsDataList();
            categoryData.CategoryTools.Add(toolsData);

            // Free placement through toolNewChimney. It shares the string strHowPlaceFree with the
            // door and cut-out free modes.
            ToolsData xChimney1 = new ToolsData(ResourceHelper.GetGuid("Chimney1"));
            xChimney1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xChimney1.ToolName = Resources.Strings.strHowPlaceFree;
            xChimney1.ToolTipText = xChimney1.ToolName;
            xChimney1.ToolImageIndex = imgDefaultHowFree;
            xChimney1.ToolClickHandler += new ToolClickEventHandler(toolNewChimney);
            toolsData.SubOrHowTools.Add(xChimney1);

            plugInHost.RegisterBasePropertiesObject(new BaseChimneyProperties(false));

            #endregion

            #region window tools

            // The window group holds only the window-construction tool. BaseWindow gets property
            // objects below but no tool in this tree.
            ToolsData toolWindow = new ToolsData(ResourceHelper.GetGuid("WindowTool"));
            toolWindow.ToolName = Resources.Strings.strWindowToolName;
            toolWindow.ToolType = ToolsData.TypeOfTool.SimpleToolObject;
            toolWindow.ToolImageIndex = imgWindow;
            toolWindow.ToolTipText = toolWindow.ToolName;
            toolWindow.SubOrHowTools = new ToolsDataList(2);
            categoryData.CategoryTools.Add(toolWindow);

            // Window construction is bound to BaseWindowConstruction index 0. Its single how tool,
            // StartWindowConstructionTool, places it freely.
            ToolsData xWindowTool1 = new ToolsData(ResourceHelper.GetGuid("WindowToolConstruction"));
            xWindowTool1.ToolName = Resources.Strings.strWindowConstructionToolName;
            xWindowTool1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xWindowTool1.ToolTipText = xWindowTool1.ToolName;
            xWindowTool1.ToolImageIndex = imgWindowConstruction;
            xWindowTool1.AttachToBaseObjectType(typeof(BaseWindowConstruction), 0);
            xWindowTool1.SubOrHowTools = new ToolsDataList(1);
            toolWindow.SubOrHowTools.Add(xWindowTool1);

            ToolsData xWindowHowConstructionFree = new ToolsData(ResourceHelper.GetGuid("WindowHowConstructionFree"));
            xWindowHowConstructionFree.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xWindowHowConstructionFree.ToolName = Resources.Strings.strWindowHowFree;
            xWindowHowConstructionFree.ToolTipText = xWindowHowConstructionFree.ToolName;
            xWindowHowConstructionFree.ToolImageIndex = imgDefaultHowFree;
            xWindowHowConstructionFree.ToolClickHandler += new ToolClickEventHandler(StartWindowConstructionTool);
            xWindowTool1.SubOrHowTools.Add(xWindowHowConstructionFree);

            // WindowConstructionProperties takes no arguments. The opening, representation, sill
            // and additional-element objects that follow are keyed by BaseWindowConstruction index
            // 0, the pair the construction tool was attached with.
            plugInHost.RegisterBasePropertiesObject(new WindowConstructionProperties());

            plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseWindowConstruction), 0));
            plugInHost.RegisterBasePropertiesObject(new WindowRepresentationProperties(typeof(BaseWindowConstruction), 0));
            plugInHost.RegisterBasePropertiesObject(new SillProperties(typeof(BaseWindowConstruction), 0));
            plugInHost.RegisterBasePropertiesObject(new AdditionalElementsProperties(typeof(BaseWindowConstruction), 0));

            // The same four keyed property classes are registered again for BaseWindow index 0,
            // alongside BaseWindowProperties.
            plugInHost.RegisterBasePropertiesObject(new BaseWindowProperties());
            plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseWindow), 0));
            plugInHost.RegisterBasePropertiesObject(new WindowRepresentationProperties(typeof(BaseWindow), 0));
            plugInHost.RegisterBasePropertiesObject(new SillProperties(typeof(BaseWindow), 0));
            plugInHost.RegisterBasePropertiesObject(new AdditionalElementsProperties(typeof(BaseWindow), 0));

            #endregion

            #region door tools

            // The door group follows the ceiling pattern: a grouping tool, one specialized tool
            // bound to BaseDoor index 0, and one free-placement mode calling StartDoorTool.
            ToolsData toolDoor = new ToolsData(ResourceHelper.GetGuid("DoorTool"));
            toolDoor.ToolName = Resources.Strings.strDoorToolName;
            toolDoor.ToolType = ToolsData.TypeOfTool.SimpleToolObject;
            toolDoor.ToolImageIndex = imgDoor;
            toolDoor.ToolTipText = toolDoor.ToolName;
            toolDoor.SubOrHowTools = new ToolsDataList();
            categoryData.CategoryTools.Add(toolDoor);

            ToolsData xDoorTool = new ToolsData(ResourceHelper.GetGuid("DoorToolDefault"));
            xDoorTool.ToolName = Resources.Strings.strDoorToolName;
            xDoorTool.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xDoorTool.ToolImageIndex = imgDoor;
            xDoorTool.ToolTipText = xDoorTool.ToolName;
            xDoorTool.AttachToBaseObjectType(typeof(BaseDoor), 0);
            xDoorTool.SubOrHowTools = new ToolsDataList();
            toolDoor.SubOrHowTools.Add(xDoorTool);

            ToolsData xDoorHowConstructionFree = new ToolsData(ResourceHelper.GetGuid("DoorHowFree"));
            xDoorHowConstructionFree.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xDoorHowConstructionFree.ToolName = Resources.Strings.strHowPlaceFree;
            xDoorHowConstructionFree.ToolTipText = xDoorHowConstructionFree.ToolName;
            xDoorHowConstructionFree.ToolImageIndex = imgDefaultHowFree;
            xDoorHowConstructionFree.ToolClickHandler += new ToolClickEventHandler(StartDoorTool);
            xDoorTool.SubOrHowTools.Add(xDoorHowConstructionFree);

            // BaseDoorProperties and DoorRepresentationProperties take no arguments, while the
            // opening and additional-element objects are keyed by BaseDoor index 0. Doors get no
            // sill object, unlike windows.
            plugInHost.RegisterBasePropertiesObject(new BaseDoorProperties());
            plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseDoor), 0));
            plugInHost.RegisterBasePropertiesObject(new DoorRepresentationProperties());

            plugInHost.RegisterBasePropertiesObject(new AdditionalElementsProperties(typeof(BaseDoor), 0));

            #endregion

            #region hole tools

            // Hole
            ToolsData toolHole = new ToolsData(ResourceHelper.GetGuid("HoleTools"));
            toolHole.ToolName = Resources.Strings.strHoleToolName;
            toolHole.ToolType = ToolsData.TypeOfTool.SimpleToolObject;
            toolHole.ToolImageIndex = imgHoleWall;
            toolHole.ToolTipText = toolHole.ToolName;
            toolHole.SubOrHowTools = new ToolsDataList();
            categoryData.CategoryTools.Add(toolHole);

            // The wall hole is BaseHole index 0 and the ceiling hole is index 1. Both must be in
            // toolHole's list before the how-tool loop below runs.
            ToolsData xHoleTool = new ToolsData(ResourceHelper.GetGuid("HoleWallTool"));
            xHoleTool.ToolName = Resources.Strings.strHoleWallToolName;
            xHoleTool.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xHoleTool.ToolImageIndex = imgHoleWall;
            xHoleTool.ToolTipText = xHoleTool.ToolName;
            xHoleTool.AttachToBaseObjectType(typeof(BaseHole), 0);
            toolHole.SubOrHowTools.Add(xHoleTool);

            // xHoleTool is reused for the ceiling hole once the wall hole has been added.
            xHoleTool = new ToolsData(ResourceHelper.GetGuid("HoleCeilingTool"));
            xHoleTool.ToolName = Resources.Strings.strHoleCeilingToolName;
            xHoleTool.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xHoleTool.ToolImageIndex = imgHoleCeiling;
            xHoleTool.ToolTipText = xHoleTool.ToolName;
            xHoleTool.AttachToBaseObjectType(typeof(BaseHole), 1);
            toolHole.SubOrHowTools.Add(xHoleTool);

            // how tools
            ToolsData xHoleConstructionFree = new ToolsData(ResourceHelper.GetGuid("HoleHowFree"));
            // Four hole modes, free, rectangle, circle and polygon, are each created once and
            // attached to both hole types by the loop below.
            xHoleConstructionFree.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xHoleConstructionFree.ToolName = Resources.Strings.strHoleHowFree;
            xHoleConstructionFree.ToolTipText = xHoleConstructionFree.ToolName;
            xHoleConstructionFree.ToolImageIndex = imgDefaultHowFree;
            xHoleConstructionFree.ToolClickHandler += new ToolClickEventHandler(StartHoleTool);

            ToolsData xHoleConstructionRect = new ToolsData(ResourceHelper.GetGuid("HoleHowRect"));
            xHoleConstructionRect.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xHoleConstructionRect.ToolName = Resources.Strings.strHoleHowRect;
            xHoleConstructionRect.ToolTipText = xHoleConstructionRect.ToolName;
            xHoleConstructionRect.ToolImageIndex = imgDefaultHowRect;
            xHoleConstructionRect.ToolClickHandler += new ToolClickEventHandler(StartHoleRectangleTool);

            ToolsData xHoleConstructionCircle = new ToolsData(ResourceHelper.GetGuid("HoleHowCircle"));
            xHoleConstructionCircle.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xHoleConstructionCircle.ToolName = Resources.Strings.strHoleHowCircle;
            xHoleConstructionCircle.ToolTipText = xHoleConstructionCircle.ToolName;
            xHoleConstructionCircle.ToolImageIndex = imgDefaultHowCircle;
            xHoleConstructionCircle.ToolClickHandler += new ToolClickEventHandler(StartHoleCircleTool);

            ToolsData xHoleConstructionPolygon = new ToolsData(ResourceHelper.GetGuid("HoleHowPolygon"));
            xHoleConstructionPolygon.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xHoleConstructionPolygon.ToolName = Resources.Strings.strHoleHowPolygon;
            xHoleConstructionPolygon.ToolTipText = xHoleConstructionPolygon.ToolName;
            xHoleConstructionPolygon.ToolImageIndex = imgDefaultHowPolygon;
            xHoleConstructionPolygon.ToolClickHandler += new ToolClickEventHandler(StartHolePolygonTool);

            // The cut-out is a specialized tool bound to BaseCutOut index 0. It has its own
            // free-placement mode, toolNewCutOut, and a list created here instead of in the loop.
            ToolsData xHoleConstructionCutOut = new ToolsData(ResourceHelper.GetGuid("CutOutTool"));
            xHoleConstructionCutOut.ToolName = Resources.Strings.strCutOutToolName;
            xHoleConstructionCutOut.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xHoleConstructionCutOut.ToolImageIndex = imgCutOut;
            xHoleConstructionCutOut.ToolTipText = xHoleConstructionCutOut.ToolName;
            xHoleConstructionCutOut.AttachToBaseObjectType(typeof(BaseCutOut), 0);
            xHoleConstructionCutOut.SubOrHowTools = new ToolsDataList();

            ToolsData xCutOutHow1 = new ToolsData(ResourceHelper.GetGuid("CutOutHowFree"));
            xCutOutHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xCutOutHow1.ToolName = Resources.Strings.strHowPlaceFree;
            xCutOutHow1.ToolTipText = xCutOutHow1.ToolName;
            xCutOutHow1.ToolImageIndex = imgDefaultHowFree;
            xCutOutHow1.ToolClickHandler += new ToolClickEventHandler(toolNewCutOut);
            xHoleConstructionCutOut.SubOrHowTools.Add(xCutOutHow1);

            // add how tools
            foreach (ToolsData tool in toolHole.SubOrHowTools)
            {
                // Each hole type ends with free, rectangle, circle and polygon modes in that
                // order, two types with four entries each.
                if (tool.SubOrHowTools == null) tool.SubOrHowTools = new ToolsDataList();
                tool.SubOrHowTools.Add(xHoleConstructionFree);
                tool.SubOrHowTools.Add(xHoleConstructionRect);
                tool.SubOrHowTools.Add(xHoleConstructionCircle);
                tool.SubOrHowTools.Add(xHoleConstructionPolygon);
            }
            // The cut-out is appended after the loop, which keeps its how-tool list to the single
            // free mode. Moving this line above the loop would also give it the four hole modes.
            toolHole.SubOrHowTools.Add(xHoleConstructionCutOut);

            // base properties
            plugInHost.RegisterBasePropertiesObject(new BaseHoleProperties(HoleType.Wall));
            // Hole property objects go in pairs per hole type. HoleType.Wall goes with BaseHole
            // index 0 and HoleType.Ceiling with index 1, matching the attach calls above, and the
            // two cut-out objects take no arguments.
            plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseHole), 0));
            plugInHost.RegisterBasePropertiesObject(new HoleRepresentationProperties(HoleType.Wall));
            plugInHost.RegisterBasePropertiesObject(new BaseHoleProperties(HoleType.Ceiling));
            plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseHole), 1));
            plugInHost.RegisterBasePropertiesObject(new HoleRepresentationProperties(HoleType.Ceiling));
            plugInHost.RegisterBasePropertiesObject(new BaseCutOutProperties());
            plugInHost.RegisterBasePropertiesObject(new CutOutRepresentationProperties());

            #endregion

            #region foundation

            // Foundation group with three specialized tools: single foundation, base slab and
            // strip foundation. None of them calls AttachToBaseObjectType, unlike most specialized
            // tools above.
            ToolsData toolFoundation = new ToolsData(ResourceHelper.GetGuid("FoundationMultiTool"));
            toolFoundation.ToolName = Resources.Strings.strFoundationToolName;
            toolFoundation.ToolType = ToolsData.TypeOfTool.SimpleToolObject;
            toolFoundation.ToolImageIndex = imgStripFoundation16;
            toolFoundation.ToolTipText = toolFoundation.ToolName;
            toolFoundation.SubOrHowTools = new ToolsDataList();
            categoryData.CategoryTools.Add(toolFoundation);

            // Single foundation, offering five modes: rectangle, polygon and three circle
            // constructions.
            ToolsData xBaseFoundation = new ToolsData(ResourceHelper.GetGuid("FoundationToolData"));
            xBaseFoundation.ToolName = Resources.Strings.strSingeFoundation;
            xBaseFoundation.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xBaseFoundation.ToolImageIndex = imgFoundation16;
            xBaseFoundation.ToolTipText = xBaseFoundation.ToolName;
            xBaseFoundation.SubOrHowTools = new ToolsDataList();
            toolFoundation.SubOrHowTools.Add(xBaseFoundation);

            ToolsData xFoundationHow1 = new ToolsData(ResourceHelper.GetGuid("FoundationToolRect"));
            xFoundationHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xFoundationHow1.ToolName = Resources.Strings.strHowRect;
            xFoundationHow1.ToolTipText = xFoundationHow1.ToolName;
            xFoundationHow1.ToolImageIndex = imgDefaultHowRect;
            xFoundationHow1.ToolClickHandler += new ToolClickEventHandler(toolNewFoundationRect);
            xBaseFoundation.SubOrHowTools.Add(xFoundationHow1);

            ToolsData xFoundationHow2 = new ToolsData(ResourceHelper.GetGuid("FoundationToolPoly"));
            xFoundationHow2.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xFoundationHow2.ToolName = Resources.Strings.strHowPolygon;
            xFoundationHow2.ToolTipText = xFoundationHow2.ToolName;
            xFoundationHow2.ToolImageIndex = imgDefaultHowPolygon;
            xFoundationHow2.ToolClickHandler += new ToolClickEventHandler(toolNewFoundationPolygon);
            xBaseFoundation.SubOrHowTools.Add(xFoundationHow2);

            // xFoundationHow2 is reused for each circle mode. Each tool is added before the
            // variable is assigned again, so the list holds all three circle entries.
            xFoundationHow2 = new ToolsData(ResourceHelper.GetGuid("FoundationCircleTwoPointsRadius"));
            xFoundationHow2.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xFoundationHow2.ToolName = Resources.Strings.CircleTwoPointsRadius;
            xFoundationHow2.ToolTipText = xFoundationHow2.ToolName;
            xFoundationHow2.ToolImageIndex = imgCircleCenterRadius;
            xFoundationHow2.ToolClickHandler += new ToolClickEventHandler(toolNewSimpleCircle);
            xBaseFoundation.SubOrHowTools.Add(xFoundationHow2);

            xFoundationHow2 = new ToolsData(ResourceHelper.GetGuid("FoundationCircleTwoPointsDiameter"));
            xFoundationHow2.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xFoundationHow2.ToolName = Resources.Strings.CircleTwoPointsDiameter;
            xFoundationHow2.ToolTipText = xFoundationHow2.ToolName;
            xFoundationHow2.ToolImageIndex = imgCircleTwoPoints;
            xFoundationHow2.ToolClickHandler += new ToolClickEventHandler(toolNewCircle);
            xBaseFoundation.SubOrHowTools.Add(xFoundationHow2);

            xFoundationHow2 = new ToolsData(ResourceHelper.GetGuid("FoundationCircleThreePoints"));
            xFoundationHow2.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xFoundationHow2.ToolName = Resources.Strings.CircleThreePoints;
            xFoundationHow2.ToolTipText = xFoundationHow2.ToolName;
            xFoundationHow2.ToolImageIndex = imgCircleThreePoints;
            xFoundationHow2.ToolClickHandler += new ToolClickEventHandler(toolCurvedCircle);
            xBaseFoundation.SubOrHowTools.Add(xFoundationHow2);

            // Base slab, with a rectangle mode through toolNewFoundationStrip and a polygon mode
            // through CmdCreateFoundation.
            ToolsData xBaseSlab = new ToolsData(ResourceHelper.GetGuid("FoundationToolDataPlate"));
            xBaseSlab.ToolName = Resources.Strings.strBasePlate;
            xBaseSlab.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xBaseSlab.ToolImageIndex = imgBasePlate16;
            xBaseSlab.ToolTipText = xBaseSlab.ToolName;
            xBaseSlab.SubOrHowTools = new ToolsDataList();
            toolFoundation.SubOrHowTools.Add(xBaseSlab);

            ToolsData xSlabHow1 = new ToolsData(ResourceHelper.GetGuid("FoundationToolPlateRect"));
            xSlabHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xSlabHow1.ToolName = Resources.Strings.strHowRect;
            xSlabHow1.ToolTipText = xSlabHow1.ToolName;
            xSlabHow1.ToolImageIndex = imgDefaultHowRect;
            xSlabHow1.ToolClickHandler += new ToolClickEventHandler(toolNewFoundationStrip);
            xBaseSlab.SubOrHowTools.Add(xSlabHow1);

            ToolsData xSlabHow2 = new ToolsData(ResourceHelper.GetGuid("FoundationToolPlatePoly"));
            xSlabHow2.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xSlabHow2.ToolName = Resources.Strings.strHowPolygon;
            xSlabHow2.ToolTipText = xSlabHow2.ToolName;
            xSlabHow2.ToolImageIndex = imgDefaultHowPolygon;
            xSlabHow2.ToolClickHandler += new ToolClickEventHandler(CmdCreateFoundation);
            xBaseSlab.SubOrHowTools.Add(xSlabHow2);

            // Strip foundation. Its modes reuse wall names and, for the two-point mode, the wall
            // two-point icon.
            ToolsData xBaseStrip = new ToolsData(ResourceHelper.GetGuid("FoundationToolDataStrip"));
            xBaseStrip.ToolName = Resources.Strings.strStripFoundations;
            xBaseStrip.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xBaseStrip.ToolImageIndex = imgStripFoundation16;
            xBaseStrip.ToolTipText = xBaseStrip.ToolName;
            xBaseStrip.SubOrHowTools = new ToolsDataList();
            toolFoundation.SubOrHowTools.Add(xBaseStrip);

            ToolsData xBaseStripHow1 = new ToolsData(ResourceHelper.GetGuid("FoundationToolSingleStrip"));
            xBaseStripHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xBaseStripHow1.ToolName = Resources.Strings.strTwoPoints;
            xBaseStripHow1.ToolTipText = xBaseStripHow1.ToolName;
            xBaseStripHow1.ToolImageIndex = imgWallHow2;
            xBaseStripHow1.ToolClickHandler += new ToolClickEventHandler(CmdCreateStripFoundation);
            xBaseStrip.SubOrHowTools.Add(xBaseStripHow1);

            // Multi two-point strip drawing through CmdCreateStripFoundationSequence, listed after
            // the single two-point strip.
            ToolsData xBaseStripHow2 = new ToolsData(ResourceHelper.GetGuid("FoundationToolStripPoly"));
            xBaseStripHow2.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xBaseStripHow2.ToolName = Resources.Strings.strMultiTwoPoints;
            xBaseStripHow2.ToolTipText = xBaseStripHow2.ToolName;
            xBaseStripHow2.ToolImageIndex = imgDefaultHowPolygon;
            xBaseStripHow2.ToolClickHandler += new ToolClickEventHandler(CmdCreateStripFoundationSequence);
            xBaseStrip.SubOrHowTools.Add(xBaseStripHow2);

            // Single foundation and base slab properties are keyed by FoundationType, and one
            // layout object covers BaseFoundation index 0. Strip foundations use
            // BaseStripFoundation index 10.
            plugInHost.RegisterBasePropertiesObject(new BaseFoundationProperties(FoundationType.SingleFoundation, false));
            plugInHost.RegisterBasePropertiesObject(new BaseFoundationProperties(FoundationType.BaseSlab, false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseFoundation), 0, false));
            plugInHost.RegisterBasePropertiesObject(new BaseStripFoundationProperties(typeof(BaseStripFoundation), 10, false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseStripFoundation), 10, false));
            // Two measurement property objects for BMeasureMultiAEC are registered in the
            // foundation block: one keyed by index 8, one by MeasureType.LinearMultiAEC.
            plugInHost.RegisterBasePropertiesObject(new MeasureMultiProperties(typeof(BMeasureMultiAEC), 8));
            plugInHost.RegisterBasePropertiesObject(new MeasureProperties(typeof(BMeasureMultiAEC), MeasureType.LinearMultiAEC));

            #endregion

            #region edit wall

            // Edit-wall tools are not put into a category. Each one is handed to
            // ModificationToolbarAddTool by itself.
            ToolsData xEditWallHow1 = new ToolsData(ResourceHelper.GetGuid("EditWallHow1"));
            xEditWallHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            // The formatted name puts "<v>" into the resource string's placeholder, matching the V
            // shortcut registered next. The trim tool below does the same with "<b>" and Keys.B.
            xEditWallHow1.ToolName = String.Format(Resources.Strings.strEditWallHowExtend, "<v>");
            xEditWallHow1.ToolTipText = xEditWallHow1.ToolName;
            xEditWallHow1.ToolImageIndex = imgEditWallHow1;
            xEditWallHow1.ToolClickHandler += new ToolClickEventHandler(toolNewExtendWall);
            // Keyboard shortcut V for extend, added to the static ViewMapGeo.RegisteredShortcuts
            // collection. Only extend and trim get shortcuts here.
            ViewMapGeo.RegisteredShortcuts.Add(Keys.V, xEditWallHow1);
            // Each edit-wall tool goes to the modification toolbar under the edit-wall name and
            // wall icon, in the Edit group of the Condruction tab, in the order extend, trim,
            // direction, split, intersect.
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, imgWallOuter, s_imageList, xEditWallHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Edit.ToString());

            // xEditWallHow1 is reused for every edit tool, and each tool is handed to the host
            // before the variable is reassigned.
            xEditWallHow1 = new ToolsData(ResourceHelper.GetGuid("EditWallHow2"));
            xEditWallHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditWallHow1.ToolName = String.Format(Resources.Strings.strEditWallHowTrim, "<b>");
            xEditWallHow1.ToolTipText = xEditWallHow1.ToolName;
            xEditWallHow1.ToolImageIndex = imgEditWallHow2;
            xEditWallHow1.ToolClickHandler += new ToolClickEventHandler(toolNewTrimWall);
            ViewMapGeo.RegisteredShortcuts.Add(Keys.B, xEditWallHow1);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, imgWallOuter, s_imageList, xEditWallHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Edit.ToString());

            // The direction tool, like split and intersect below, has no keyboard shortcut.
            xEditWallHow1 = new ToolsData(ResourceHelper.GetGuid("EditWallHow3"));
            xEditWallHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditWallHow1.ToolName = Resources.Strings.strEditWallHowDirection;
            xEditWallHow1.ToolTipText = xEditWallHow1.ToolName;
            xEditWallHow1.ToolImageIndex = imgEditWallHow3;
            xEditWallHow1.ToolClickHandler += new ToolClickEventHandler(toolNewDirectionWall);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, imgWallOuter, s_imageList, xEditWallHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Edit.ToString());

            xEditWallHow1 = new ToolsData(ResourceHelper.GetGuid("EditWallHow4"));
            xEditWallHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditWallHow1.ToolName = Resources.Strings.strEditWallHowSplit;
            xEditWallHow1.ToolTipText = xEditWallHow1.ToolName;
            xEditWallHow1.ToolImageIndex = imgEditWallHow4;
            xEditWallHow1.ToolClickHandler += new ToolClickEventHandler(toolNewSplitWall);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, imgWallOuter, s_imageList, xEditWallHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Edit.ToString());

            xEditWallHow1 = new ToolsData(ResourceHelper.GetGuid("EditWallHow5"));
            xEditWallHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditWallHow1.ToolName = Resources.Strings.strEditWallHowIntersect;
            xEditWallHow1.ToolTipText = xEditWallHow1.ToolName;
            xEditWallHow1.ToolImageIndex = imgEditWallHow5;
            xEditWallHow1.ToolClickHandler += new ToolClickEventHandler(toolNewIntersectWall);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, imgWallOuter, s_imageList, xEditWallHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Edit.ToString());
            #endregion

            #region building

            // Building edits follow the same pattern under the edit-building name and the
            // imgEditBuildingUC icon, in the Building group of the Condruction tab.
            ToolsData xEditBuildingHow1 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow1"));
            xEditBuildingHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditBuildingHow1.ToolName = Resources.Strings.strEditBuildingHow1;
            xEditBuildingHow1.ToolTipText = xEditBuildingHow1.ToolName;
            xEditBuildingHow1.ToolImageIndex = imgEditBuildingHow1;
            xEditBuildingHow1.ToolClickHandler += new ToolClickEventHandler(toolNewRotateBuilding);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, imgEditBuildingUC, s_imageList, xEditBuildingHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Building.ToString());

            // Each building tool has its own handler, from toolNewRotateBuilding through
            // toolNewExtendBuildingAllStories, except the mirrored copy below.
            xEditBuildingHow1 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow2"));
            xEditBuildingHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditBuildingHow1.ToolName = Resources.Strings.strEditBuildingHow2;
            xEditBuildingHow1.ToolTipText = xEditBuildingHow1.ToolName;
            xEditBuildingHow1.ToolImageIndex = imgEditBuildingHow2;
            xEditBuildingHow1.ToolClickHandler += new ToolClickEventHandler(toolNewMirrorBuilding);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, imgEditBuildingUC, s_imageList, xEditBuildingHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Building.ToString());

            xEditBuildingHow1 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow3"));
            xEditBuildingHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditBuildingHow1.ToolName = Resources.Strings.strEditBuildingHow3;
            xEditBuildingHow1.ToolTipText = xEditBuildingHow1.ToolName;
            xEditBuildingHow1.ToolImageIndex = imgEditBuildingHow3;
            xEditBuildingHow1.ToolClickHandler += new ToolClickEventHandler(toolNewMoveBuilding);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, imgEditBuildingUC, s_imageList, xEditBuildingHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Building.ToString());

            xEditBuildingHow1 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow4"));
            xEditBuildingHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditBuildingHow1.ToolName = Resources.Strings.strEditBuildingHow4;
            xEditBuildingHow1.ToolTipText = xEditBuildingHow1.ToolName;
            xEditBuildingHow1.ToolImageIndex = imgEditBuildingHow4;
            xEditBuildingHow1.ToolClickHandler += new ToolClickEventHandler(toolNewRotateBuilding2);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, imgEditBuildingUC, s_imageList, xEditBuildingHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Building.ToString());

            xEditBuildingHow1 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow5"));
            xEditBuildingHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditBuildingHow1.ToolName = Resources.Strings.strEditBuildingHow5;
            xEditBuildingHow1.ToolTipText = xEditBuildingHow1.ToolName;
            xEditBuildingHow1.ToolImageIndex = imgEditBuildingHow5;
            xEditBuildingHow1.ToolClickHandler += new ToolClickEventHandler(toolNewMirrorBuilding2);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, imgEditBuildingUC, s_imageList, xEditBuildingHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Building.ToString());

            xEditBuildingHow1 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow6"));
            xEditBuildingHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditBuildingHow1.ToolName = Resources.Strings.strEditBuildingHow6;
            xEditBuildingHow1.ToolTipText = xEditBuildingHow1.ToolName;
            xEditBuildingHow1.ToolImageIndex = imgEditBuildingHow6;
            xEditBuildingHow1.ToolClickHandler += new ToolClickEventHandler(toolNewCopyBuilding);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, imgEditBuildingUC, s_imageList, xEditBuildingHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Building.ToString());

            // CopyMirroredBuilding has its own GUID and name but takes the icon of
            // EditBuildingHow6 and the click handler of EditBuildingHow5, toolNewMirrorBuilding2.
            xEditBuildingHow1 = new ToolsData(ResourceHelper.GetGuid("CopyMirroredBuilding"));
            xEditBuildingHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditBuildingHow1.ToolName = Resources.Strings.strCopyMirroredBuilding;
            xEditBuildingHow1.ToolTipText = xEditBuildingHow1.ToolName;
            xEditBuildingHow1.ToolImageIndex = imgEditBuildingHow6;
            xEditBuildingHow1.ToolClickHandler += new ToolClickEventHandler(toolNewMirrorBuilding2);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, imgEditBuildingUC, s_imageList, xEditBuildingHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Building.ToString());

            xEditBuildingHow1 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow7"));
            xEditBuildingHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditBuildingHow1.ToolName = Resources.Strings.strEditBuildingHow7;
            xEditBuildingHow1.ToolTipText = xEditBuildingHow1.ToolName;
            xEditBuildingHow1.ToolImageIndex = imgEditBuildingHow7;
            xEditBuildingHow1.ToolClickHandler += new ToolClickEventHandler(toolNewExtendBuilding);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, imgEditBuildingUC, s_imageList, xEditBuildingHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Building.ToString());

            // Extend across all stories, through toolNewExtendBuildingAllStories, is the last of
            // the numbered building tools.
            xEditBuildingHow1 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow8"));
            xEditBuildingHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xEditBuildingHow1.ToolName = Resources.Strings.strEditBuildingHow8;
            xEditBuildingHow1.ToolTipText = xEditBuildingHow1.ToolName;
            xEditBuildingHow1.ToolImageIndex = imgEditBuildingHow8;
            xEditBuildingHow1.ToolClickHandler += new ToolClickEventHandler(toolNewExtendBuildingAllStories);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, imgEditBuildingUC, s_imageList, xEditBuildingHow1,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Building.ToString());
            
            // Story tools join the same building group: first copy the current story through
            // toolNewCopyStory, then move a story below.
            ToolsData copyCurrentStory = new ToolsData(ResourceHelper.GetGuid("CopyStory"));
            copyCurrentStory.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            copyCurrentStory.ToolName = Resources.Strings.strCopyCurrentStory;
            copyCurrentStory.ToolTipText = copyCurrentStory.ToolName;
            copyCurrentStory.ToolImageIndex = imgCopyStory16;
            copyCurrentStory.ToolClickHandler += new ToolClickEventHandler(toolNewCopyStory);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, imgEditBuildingUC, s_imageList, copyCurrentStory,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Building.ToString());

            // move story for the building
            ToolsData moveStory = new ToolsData(ResourceHelper.GetGuid("MoveStory"));
            // Move story is handled by toolNewMoveStory and is the last entry added to the
            // building group.
            moveStory.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            moveStory.ToolName = Resources.Strings.strMoveStory;
            moveStory.ToolTipText = moveStory.ToolName;
            moveStory.ToolImageIndex = imgMoveStory16;
            moveStory.ToolClickHandler += new ToolClickEventHandler(toolNewMoveStory);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, imgEditBuildingUC, s_imageList, moveStory,
                ApplicationRibbonTabs.Condruction, EditRibbonGroups.Building.ToString());


            #endregion

            #region floor

            // Floors get only property objects here, BaseFloorProperties and a layout object for
            // BaseFloor index 0, and no tool in either category.
            plugInHost.RegisterBasePropertiesObject(new BaseFloorProperties());
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseFloor), 0, false));

            #endregion

            #region handrail tools

            // The handrail category has its own GUID but reuses the main category's image and
            // name. Its tooltip is read from categoryData, which holds the same name string.
            categoryDataHR = new CategoryToolsData(ResourceHelper.GetGuid("ConstructionalPartsHR"));

            categoryDataHR.CategoryPlugIn = this;
            categoryDataHR.CategoryAndToolsImageList = s_imageList;
            categoryDataHR.CategoryImageIndex = imgMainMenu;
            categoryDataHR.CategoryName = Resources.Strings.CategoryName;
            categoryDataHR.CategoryToolTipText = categoryData.CategoryName;
            categoryDataHR.CategoryTools = new ToolsDataList();

            // Handrail tools

            ToolsData xHRailTools = new ToolsData(ResourceHelper.GetGuid("ToolHandRail"));
            // The handrail tool is a specialized tool placed straight into the category and bound
            // to BaseRailing index 0.
            xHRailTools.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xHRailTools.ToolName = Resources.Strings.strToolHandrail;
            xHRailTools.ToolTipText = xHRailTools.ToolName;
            xHRailTools.ToolImageIndex = imgHandrail16;
            xHRailTools.SubOrHowTools = new ToolsDataList(3);
            xHRailTools.AttachToBaseObjectType(typeof(BaseRailing), 0);
            categoryDataHR.CategoryTools.Add(xHRailTools);


            // Polyline handrail mode through CmdCreateRailing.
            ToolsData xHRailHow1 = new ToolsData(ResourceHelper.GetGuid("HandrailToolPolyLines"));
            xHRailHow1.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xHRailHow1.ToolName = Resources.Strings.strHowPolyline;
            xHRailHow1.ToolTipText = xHRailHow1.ToolName;
            xHRailHow1.ToolImageIndex = imgHowPolyline;
            xHRailHow1.ToolClickHandler += new ToolClickEventHandler(CmdCreateRailing);
            xHRailTools.SubOrHowTools.Add(xHRailHow1);

            // Horizontal-plane handrail mode through CmdCreateRailingRect, listed second.
            ToolsData xHRailHow2 = new ToolsData(ResourceHelper.GetGuid("HandRailToolPolygon"));
            xHRailHow2.ToolType = ToolsData.TypeOfTool.SpecializedTool;
            xHRailHow2.ToolName = Resources.Strings.strChooseHorizontalPlane;
            xHRailHow2.ToolTipText = xHRailHow2.ToolName;
            xHRailHow2.ToolImageIndex = imgDefaultHowPolygon;
            xHRailHow2.ToolClickHandler += new ToolClickEventHandler(CmdCreateRailingRect);
            xHRailTools.SubOrHowTools.Add(xHRailHow2);

            // Railing properties are registered with true as the last argument, where most
            // registrations above pass false.
            plugInHost.RegisterBasePropertiesObject(new BaseRailingProperties(typeof(BaseRailing), true));

            #endregion

            #region Add Tools to MenuTabsGroup

            // Only now does the main category, with every branch filled, go to the host, into the
            // CommonBuilding group of the Building tab.
            plugInHost.CategoryAddTools(categoryData, ApplicationRibbonTabs.Building, BuildingRibbonGroups.CommonBuilding.ToString());

            // The handrail ribbon group is added to the ViewZoom tab first. The handrail category
            // is then placed into it by GroupText, so the group must be added before
            // CategoryAddTools runs and the two names must be equal.
            RibbonGroupData HRGroupData = new RibbonGroupData(Resources.Strings.strHandrail);
            HRGroupData.GroupText = Resources.Strings.strHandrail;
            plugInHost.RibbonTabAddGroup(ApplicationRibbonTabs.ViewZoom.ToString(), HRGroupData, s_imageList);

            plugInHost.CategoryAddTools(categoryDataHR, ApplicationRibbonTabs.ViewZoom, HRGroupData.GroupText);

            #endregion

            // These are static events on the property classes, reached through the type names.
            // Adding dialog pages, transferring a wall layout and editing a 2D representation are
            // routed to this plug-in instance. Each call of Initialize adds the handlers again.
            BaseProperties.AddingDialogPages += OnAddDialogPages;
            BaseLayoutProperties.TransferingLayout += OnWallLayout2DRepTransfer;
            BaseLayoutProperties.Editing2DRep += ConstructionalParts_Editing2DRep;

            // Library file categories are looked up by AEC category type. When one is present, a
            // specialized tool type is stored for it in ToolPlaceObject.SpecializedToolTypes; when
            // the lookup returns null, that library is skipped.
            Torvolio.PrilaZo.IO.IFileTypeCategory fileCategory;
            fileCategory = Torvolio.PrilaZo.IO.IOManager.IOCategories[Torvolio.CaltaRa.AECCategoryType.WindowLibrary];
            if (fileCategory != null)
                ToolPlaceObject.SpecializedToolTypes[fileCategory] = typeof(WindowTool);

            // The door library maps to DoorTool, by the same null-checked pattern.
            fileCategory = Torvolio.PrilaZo.IO.IOManager.IOCategories[Torvolio.CaltaRa.AECCategoryType.DoorLibrary];
            if (fileCategory != null)
                ToolPlaceObject.SpecializedToolTypes[fileCategory] = typeof(DoorTool);

            // The window-construction library maps to WindowConstructionTool, which is separate
            // from the WindowTool entry used for the window library.
            fileCategory = Torvolio.PrilaZo.IO.IOManager.IOCategories[Torvolio.CaltaRa.AECCategoryType.WindowConstructionLibrary];
            if (fileCategory != null)
                ToolPlaceObject.SpecializedToolTypes[fileCategory] = typeof(WindowConstructionTool);

            // Registers option controls with their description strings for the wall tool, the
            // ceiling polygon tool and the hole polygon tool.
            Torvolio.CyCore.Application.RegisterOptionsControlTool(typeof(Torvolio.PlugIns.ConstructionalParts.Wall.WallTool),
    Torvolio.PlugIns.ConstructionalParts.Resources.Strings.strWallToolDescription);
            Torvolio.CyCore.Application.RegisterOptionsControlTool(typeof(Torvolio.PlugIns.ConstructionalParts.Ceiling.CeilingToolPolygon),
    Torvolio.PlugIns.ConstructionalParts.Resources.Strings.strCeilingToolDescription);
            Torvolio.CyCore.Application.RegisterOptionsControlTool(typeof(Torvolio.PlugIns.ConstructionalParts.Openings.HoleToolPolygon),
    Torvolio.PlugIns.ConstructionalParts.Resources.Strings.strHoleToolPolygonDescription);

            // The static Document.PasteCopiedObject event is routed to OnPasteObject. Like the
            // events above, it is subscribed again on every call.
            Document.PasteCopiedObject += OnPasteObject;
        }
        #endregion
    }
}
