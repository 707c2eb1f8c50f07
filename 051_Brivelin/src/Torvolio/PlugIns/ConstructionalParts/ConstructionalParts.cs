/*
 * Builds the plugin's whole tool tree and registers it, together with property objects and event
 * hooks, with the host when the plugin is initialized. Each entry is a ToolsData object nested
 * through SubOrHowTools in up to three levels: a category tool holds sub tools bound to an element
 * type and variant, and those hold the "how" tools whose click handlers start input. Several
 * how-tool instances are shared by more than one sub tool, and one user configuration flag decides
 * whether an extra wall input route is offered. All top-level entries collect in tCategoryData and
 * reach the host through one CategoryAddTools call near the end, so any new entry must be added to
 * that list before the call. Images come from the shared static list m_images and its index
 * constants, and the method ends by subscribing to several static events on other types.
 */
using System;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.MultiMeasurement;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Ceiling;
using Torvolio.CaltaRa.Elements.Chimney;
using Torvolio.CaltaRa.Elements.Floor;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CaltaRa.Elements.Support;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;

#pragma warning disable 1591 // Missing XML comment for publicly visible type or member

using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.PlugIns.ConstructionalParts.Ceiling;
using Torvolio.PlugIns.ConstructionalParts.OpeningConstruction;
using Torvolio.PlugIns.ConstructionalParts.Openings;
using Torvolio.PlugIns.ConstructionalParts.Wall;

namespace Torvolio.PlugIns.ConstructionalParts
{
    /// <summary>
    /// Constructional Part.
    /// <para>
    /// This plugin describes the main GUI for Constructional Parts and instantiates all related tools.
    /// </para>
    /// <para>
    /// Namespace: Torvolio.PlugIns.ConstructionalParts
    /// </para>
    /// <para>
    /// Class: ConstructionalParts
    /// </para>
    /// </summary>
    /// <seealso cref="Torvolio.CyPlugIn.IPlugIn" />
    public partial class ConstructionalParts : IPlugIn
    {

        #region IPlugIn Members
        /// <summary>
        /// Initializes the specified plug in host.
        /// This method is called when the plugin is loaded.
        /// Here the main category and tools are instantiated.
        /// </summary>
        /// <param name="plugInHost">
        /// Host for plugins.<br/>
        /// This interface class defines the methods for managing the main GUI.<br/>
        /// Type: <see cref="IPlugInHost"/>
        /// </param>
        public void Initialize(IPlugInHost plugInHost)
        {
            // Capture the application closing event
            plugInHost.ApplicationClosing += this.ApplicationClosingEventHandler;

            #region Registriere die Tool-Kategorie "Wände" (CategoryToolsData) inkl. Mauerwerkswerkzeug
            //Category data
            CategoryToolsData tCategoryData = new CategoryToolsData(ResourceHelper.GetGuid("ConstructionalParts"));
            // The category is owned by this plugin instance and draws its icons from the static
            // image list m_images, so every ToolImageIndex used below must be an index into that
            // same list for the ribbon to show the right picture.
            tCategoryData.CategoryPlugIn = this;
            tCategoryData.CategoryAndToolsImageList = ConstructionalParts.m_images;
            tCategoryData.CategoryImageIndex = ConstructionalParts.BuildingImageIndex;
            tCategoryData.CategoryName = Resources.Strings.CategoryName;
            // Tooltips throughout simply repeat the display name, so a renamed resource string
            // changes both the label and the tooltip at once.
            tCategoryData.CategoryToolTipText = tCategoryData.CategoryName;

            #region Registriere das Wall-Tool für Mauern (ToolsData) an der Kategorie und definiere Unterwerkzeuge
            //Category Tool data
            tCategoryData.CategoryTools = new ToolsDataList();
            // The wall entry is a CategoryTool whose SubOrHowTools list is created here, empty, so
            // the wall type sub tools below can be added to it and the later loops can walk over
            // them.
            ToolsData tToolData = new ToolsData(ResourceHelper.GetGuid("WallTool"));
            tToolData.ToolName = Resources.Strings.WallTool;
            tToolData.ToolType = ToolsData.TypeOfTool.CategoryTool;
            tToolData.ToolImageIndex = ConstructionalParts.WallToolImageIndex;
            tToolData.ToolTipText = tToolData.ToolName;
            tToolData.SubOrHowTools = new ToolsDataList();
            // Adding this entry now puts it first in the category's tool list; the bearer,
            // ceiling, support, chimney, window, door, hole and foundation entries follow in the
            // order in which they are added further down.
            tCategoryData.CategoryTools.Add(tToolData);

            //next subtool
            ToolsData tSubToolData = new ToolsData(ResourceHelper.GetGuid("WallOuter"));
            // Wall type sub tools are created with no SubOrHowTools list of their own; each stays
            // null until one of the loops below creates it on first use.
            tSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            tSubToolData.ToolName = Resources.Strings.strWallOuter;
            tSubToolData.ToolTipText = tSubToolData.ToolName;
            tSubToolData.ToolImageIndex = ConstructionalParts.WallToolImageIndex;
            // AttachToBaseObjectType binds the tool to a pair of element type and integer variant,
            // here BaseWall and the OuterWall value; the same pair is registered with
            // BaseWallProperties and BaseLayoutProperties further down, so the two places must use
            // matching values.
            tSubToolData.AttachToBaseObjectType(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.OuterWall);

            // The tSubToolData variable is reused for each new tool after this point, which is
            // harmless because every object is already held by the list before the variable is
            // reassigned.
            tToolData.SubOrHowTools.Add(tSubToolData);

            // The carrying inner wall keeps BaseWall as its type and differs from the outer wall
            // only by the enum value passed as its variant.
            tSubToolData = new ToolsData(ResourceHelper.GetGuid("WallCarryingInner"));
            tSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            tSubToolData.ToolName = Resources.Strings.strWallCarryingInner;
            tSubToolData.ToolTipText = tSubToolData.ToolName;
            tSubToolData.ToolImageIndex = ConstructionalParts.WallInnerCarryingToolImageIndex;
            // The value InnerWallCarring is spelled as the enum defines it; renaming it means
            // touching every place that registers or attaches this variant.
            tSubToolData.AttachToBaseObjectType(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.InnerWallCarring);

            tToolData.SubOrHowTools.Add(tSubToolData);

            // The non-carrying inner wall gets its own image index, so each wall variant can be
            // told apart in the sub tool list.
            tSubToolData = new ToolsData(ResourceHelper.GetGuid("WallNotCarryingInner"));
            tSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            tSubToolData.ToolName = Resources.Strings.strWallNotCarryingInner;
            tSubToolData.ToolTipText = tSubToolData.ToolName;
            tSubToolData.ToolImageIndex = ConstructionalParts.WallInnerNotCarryingToolImageIndex;
            // This variant is registered for both properties objects below, matching the pair
            // attached here.
            tSubToolData.AttachToBaseObjectType(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.InnerWallNotCarrying);

            tToolData.SubOrHowTools.Add(tSubToolData);

            // The lightweight wall follows the same pattern: new GUID key, SubTool type, name,
            // image and a BaseWall variant.
            tSubToolData = new ToolsData(ResourceHelper.GetGuid("WallLightWeight"));
            tSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            tSubToolData.ToolName = Resources.Strings.strWallLightWeight;
            tSubToolData.ToolTipText = tSubToolData.ToolName;
            tSubToolData.ToolImageIndex = ConstructionalParts.WallLightWeightToolImageIndex;
            // LightWeightWall as variant pairs with the properties registration of the same value
            // further down.
            tSubToolData.AttachToBaseObjectType(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.LightWeightWall);

            tToolData.SubOrHowTools.Add(tSubToolData);

            // The movable wall is the fifth and last BaseWall variant in this list.
            tSubToolData = new ToolsData(ResourceHelper.GetGuid("WallMoveable"));
            tSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            tSubToolData.ToolName = Resources.Strings.strWallMoveable;
            tSubToolData.ToolTipText = tSubToolData.ToolName;
            tSubToolData.ToolImageIndex = ConstructionalParts.WallMovableToolImageIndex;
            // MovableWall is the last BaseWall variant attached; after this only the room divider,
            // which uses another element type, is added.
            tSubToolData.AttachToBaseObjectType(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.MovableWall);

            tToolData.SubOrHowTools.Add(tSubToolData);

            // The room divider is the sixth and last sub tool, and the loops below recognise it by
            // comparing ToolID with the GUID fetched again for the key "WallDivideRoom".
            tSubToolData = new ToolsData(ResourceHelper.GetGuid("WallDivideRoom"));
            tSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            tSubToolData.ToolName = Resources.Strings.strWallDivideRoom;
            tSubToolData.ToolTipText = tSubToolData.ToolName;
            tSubToolData.ToolImageIndex = ConstructionalParts.ImaginaryRoomDividingToolImageIndex;
            // Unlike the five walls before it, this tool is bound to DivideRoomWall with
            // DivideWall as variant, which is why its properties objects are registered with that
            // type too.
            tSubToolData.AttachToBaseObjectType(typeof(DivideRoomWall), (int)DivideRoomWall.DivideWall);

            // At this point the wall tool holds six sub tools, five BaseWall variants followed by
            // the divider, and none of them has a how-tool list yet.
            tToolData.SubOrHowTools.Add(tSubToolData);

            //check the alternative, different numeric wall input
            bool showOldNumeric = false;
            // The flag is looked up two levels deep in the user configuration; if either category
            // lookup returns null the code leaves showOldNumeric at false, so a missing or fresh
            // configuration gives the default tool set.
            CyConfigCategory categoryData = GlobalConfig.UserConfig.Categories["DefaultDialogData", false];
            if (categoryData != null)
            {
                // Try to get the category for Message Settings. 
                CyConfigCategory messageCat = categoryData.Categories["Torvolio.CyCore.Settings.MessageSettings", false];
                // The inner category is searched inside the first one, passing false as the second
                // index argument just as the outer lookup does.
                if (messageCat != null)
                {
                    // GetValue reads the stored boolean under the same key that is registered as
                    // an application message just below, passing false as its second argument.
                    showOldNumeric = messageCat.GetValue<bool>("Torvolio.PlugIns.ConstructionalParts.ShowOldNumeric", false);
                }
            }
            // The message is registered with the flag value just read, so the host learns the
            // current setting under the same key used for the lookup.
            Torvolio.CyCore.Application.RegisterAppMessage("Torvolio.PlugIns.ConstructionalParts.ShowOldNumeric",
                                           Resources.Strings.strActivateOldNumericWallInput, showOldNumeric);

            // A single numeric-input ToolsData object is built here and later added to several sub
            // tools, so all of them share this one instance and its click handler.
            ToolsData checkSubToolData = new ToolsData(ResourceHelper.GetGuid("WallNumeric"));
            checkSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkSubToolData.ToolName = Resources.Strings.strWallInputNumeric;
            checkSubToolData.ToolTipText = checkSubToolData.ToolName;
            checkSubToolData.ToolImageIndex = ConstructionalParts.NumericWallToolImageIndex;
            // Clicking the numeric entry calls NumericToolClickEventHandler instead of attaching
            // an element type, so this entry starts input rather than picking a wall variant.
            checkSubToolData.ToolClickHandler = NumericToolClickEventHandler;

            //subordinate Tools HowTools for WallTool - koennen verschieden statt dessen durch action gesetzt werden.
            foreach (ToolsData innerTool in tToolData.SubOrHowTools)
            {
                // GetGuid is called again with the divider's key and compared with each sub tool's
                // ToolID; the divider is the only one of the six skipped, so it gets no numeric
                // entry.
                if (innerTool.ToolID != ResourceHelper.GetGuid("WallDivideRoom"))//wall divider tool has no alternative input route
                {
                    // The wall sub tools were created without a how-tool list, so this first loop
                    // is where the list is created for the five BaseWall variants.
                    if (innerTool.SubOrHowTools == null)
                    {
                        innerTool.SubOrHowTools = new ToolsDataList();
                    }
                    // Because this loop runs first, the numeric entry lands at the head of each of
                    // the five lists, ahead of the how tools added below.
                    innerTool.SubOrHowTools.Add(checkSubToolData); //sub tool for numeric input, but a sub tool of the sub tools
                }
            }

            // The first how tool, WallHow1, starts input through WallHowMultiPoints and is a
            // single object shared by every wall sub tool.
            tSubToolData = new ToolsData(ResourceHelper.GetGuid("WallHow1"));
            tSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            tSubToolData.ToolName = Resources.Strings.strMultiTwoPoints; //Wanddefinition, mit Eckpunkten
            tSubToolData.ToolTipText = tSubToolData.ToolName;
            tSubToolData.ToolImageIndex = ConstructionalParts.NumericWallToolImageIndex;
            tSubToolData.ToolClickHandler = WallHowMultiPoints;
            // This loop has no filter, so the divider receives WallHow1 too; since the numeric
            // loop skipped the divider, its how-tool list is first created here.
            foreach (ToolsData innerTool in tToolData.SubOrHowTools)
            {
                if (innerTool.SubOrHowTools == null)
                {
                    innerTool.SubOrHowTools = new ToolsDataList();
                }
                innerTool.SubOrHowTools.Add(tSubToolData);
            }
            // WallHow2 starts input through WallHowTwoPoints and uses the image index
            // WallHow2File.
            tSubToolData = new ToolsData(ResourceHelper.GetGuid("WallHow2"));
            tSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            tSubToolData.ToolName = Resources.Strings.strTwoPoints; //Wanddefinition, mit Grund und Achslinie
            tSubToolData.ToolTipText = tSubToolData.ToolName;
            tSubToolData.ToolImageIndex = ConstructionalParts.WallHow2File;
            tSubToolData.ToolClickHandler = WallHowTwoPoints;
            // Like the loop before, this one adds to all six sub tools, so the divider ends with
            // exactly WallHow1 and WallHow2.
            foreach (ToolsData innerTool in tToolData.SubOrHowTools)
            {
                if (innerTool.SubOrHowTools == null)
                {
                    innerTool.SubOrHowTools = new ToolsDataList();
                }
                innerTool.SubOrHowTools.Add(tSubToolData);
            }

            // When the configuration flag is false, WallHow3 is never built and no sub tool lists
            // it.
            if (showOldNumeric) //only then the new input is available to play
            {
                tSubToolData = new ToolsData(ResourceHelper.GetGuid("WallHow3"));
                tSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
                tSubToolData.ToolName = Resources.Strings.strWallHow3; //Wanddefinition, Wandknoten nachträglich zugewiesen
                tSubToolData.ToolTipText = tSubToolData.ToolName;
                tSubToolData.ToolImageIndex = ConstructionalParts.WallHow3File;
                tSubToolData.ToolClickHandler = WallHow3;
                // WallHow3 is added after WallHow2 and before WallHow4, so when it is present it
                // sits in the middle of each list.
                foreach (ToolsData innerTool in tToolData.SubOrHowTools)
                {
                    // Here the loop walks the six wall sub tools, and the divider is skipped as in
                    // the numeric loop.
                    if (innerTool.ToolID != ResourceHelper.GetGuid("WallDivideRoom")
                        && innerTool.ToolID != ResourceHelper.GetGuid("WallNumeric"))//wall divider tool has no alternative input route, tool for numeric input doesn't has How methods
                    {
                        if (innerTool.SubOrHowTools == null)
                        {
                            innerTool.SubOrHowTools = new ToolsDataList();
                        }
                        innerTool.SubOrHowTools.Add(tSubToolData);
                    }
                }
            }

            // WallHow4 is always added last. Traced for the outer wall with the flag off, its list
            // reads numeric, WallHow1, WallHow2, WallHow4; with the flag on, WallHow3 comes before
            // WallHow4. The divider always ends with WallHow1 and WallHow2 only.
            tSubToolData = new ToolsData(ResourceHelper.GetGuid("WallHow4"));
            tSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            tSubToolData.ToolName = Resources.Strings.strWallHow4; //Wanddefinition, Rechteckverfahren
            tSubToolData.ToolTipText = tSubToolData.ToolName;
            tSubToolData.ToolImageIndex = ConstructionalParts.WallHow4File;
            tSubToolData.ToolClickHandler = WallHow4;
            foreach (ToolsData innerTool in tToolData.SubOrHowTools)
            {
                // The same divider check as in the numeric loop keeps WallHow4 off the room
                // divider.
                if (innerTool.ToolID != ResourceHelper.GetGuid("WallDivideRoom")) //wall divider tool has no alternative input route
                {
                    if (innerTool.SubOrHowTools == null)
                    {
                        innerTool.SubOrHowTools = new ToolsDataList();
                    }
                    innerTool.SubOrHowTools.Add(tSubToolData);
                }
            }
            #endregion

            //Register base properties objects for category wall
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.OuterWall));
            // Properties are registered per element type and variant: BaseWallProperties for each
            // of the six wall pairs, then BaseLayoutProperties for the same six, so each pair
            // attached to a sub tool above has both objects.
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.InnerWallCarring));
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.InnerWallNotCarrying));
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.LightWeightWall));
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.MovableWall));
            // The divider's wall properties use DivideRoomWall and DivideWall, matching its
            // AttachToBaseObjectType call.
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(DivideRoomWall), (int)DivideRoomWall.DivideWall));
            // The layout properties block repeats the six pairs in the same order as the wall
            // properties block.
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.OuterWall));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.InnerWallCarring));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.InnerWallNotCarrying));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.LightWeightWall));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseWall), (int)BaseWallProperties.SpecifiedWallType.MovableWall));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(DivideRoomWall), (int)DivideRoomWall.DivideWall));

            #endregion

            #region Bearer tools - Wall tools reuse
            //Category Tool data
            ToolsData checkCategoryData = new ToolsData(ResourceHelper.GetGuid("BearerTool"));
            // The bearer entry is a second CategoryTool in the same category list, placed right
            // after the wall entry.
            checkCategoryData.ToolName = Resources.Strings.strBearerTool;
            checkCategoryData.ToolType = ToolsData.TypeOfTool.CategoryTool;
            checkCategoryData.ToolImageIndex = ConstructionalParts.BearerToolImageIndex;
            checkCategoryData.ToolTipText = checkCategoryData.ToolName;
            checkCategoryData.SubOrHowTools = new ToolsDataList();
            tCategoryData.CategoryTools.Add(checkCategoryData);

            //next Tool subtools
            ToolsData checkSubToolData1 = new ToolsData(ResourceHelper.GetGuid("BearerUnderBeam"));
            checkSubToolData1.ToolType = ToolsData.TypeOfTool.SubTool;
            checkSubToolData1.ToolName = Resources.Strings.strBearerUnderBeam;
            checkSubToolData1.ToolTipText = checkSubToolData1.ToolName;
            checkSubToolData1.ToolImageIndex = ConstructionalParts.BearerToolImageIndex;
            // Bearers bind to BaseBearer, with the BearerTypes value cast to int as variant, the
            // same scheme the walls use.
            checkSubToolData1.AttachToBaseObjectType(typeof(BaseBearer), (int)BaseBearer.BearerTypes.UnderBeam);

            checkCategoryData.SubOrHowTools.Add(checkSubToolData1);

            ToolsData checkSubToolData2 = new ToolsData(ResourceHelper.GetGuid("BearerUpstandBeam"));
            checkSubToolData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkSubToolData2.ToolName = Resources.Strings.strBearerUpstandBeam;
            checkSubToolData2.ToolTipText = checkSubToolData2.ToolName;
            checkSubToolData2.ToolImageIndex = ConstructionalParts.BearerWallToolImageIndex;
            // The upstand beam uses a different image from the under beam but the same element
            // type.
            checkSubToolData2.AttachToBaseObjectType(typeof(BaseBearer), (int)BaseBearer.BearerTypes.UpstandBeam);

            checkCategoryData.SubOrHowTools.Add(checkSubToolData2);

            //subordinate Tools HowTools for BearerTool - Wall tools reuse
            ToolsData checkHowToolData = new ToolsData(ResourceHelper.GetGuid("BearerHow1"));
            // The bearer how tools are built as separate objects from the wall how tools, with
            // their own GUID keys and click handlers, though they use the same display strings.
            checkHowToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkHowToolData.ToolName = Resources.Strings.strMultiTwoPoints; //Wanddefinition, mit Eckpunkten
            checkHowToolData.ToolTipText = checkHowToolData.ToolName;
            checkHowToolData.ToolImageIndex = ConstructionalParts.BearerHow1File;
            // BearerHow1 calls BearerHowMultiPoints, and this one object is added to both bearer
            // sub tools by the loop below.
            checkHowToolData.ToolClickHandler = BearerHowMultiPoints;

            //add to tools and subtools
            foreach (ToolsData uFTool in checkCategoryData.SubOrHowTools)
            {
                // Bearer sub tools start without a how-tool list, so the first loop creates it for
                // each of them.
                if (uFTool.SubOrHowTools == null)
                {
                    uFTool.SubOrHowTools = new ToolsDataList();
                }
                uFTool.SubOrHowTools.Add(checkHowToolData);
            }

            // BearerHow2 follows the same pattern with BearerHowTwoPoints, so each bearer sub tool
            // ends with BearerHow1 then BearerHow2.
            checkHowToolData = new ToolsData(ResourceHelper.GetGuid("BearerHow2"));
            checkHowToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkHowToolData.ToolName = Resources.Strings.strTwoPoints; //Wanddefinition, mit Grund und Achslinie
            checkHowToolData.ToolTipText = checkHowToolData.ToolName;
            checkHowToolData.ToolImageIndex = ConstructionalParts.BearerHow2File;
            checkHowToolData.ToolClickHandler = BearerHowTwoPoints;

            //add to tools and subtools
            foreach (ToolsData uFTool in checkCategoryData.SubOrHowTools)
            {
                if (uFTool.SubOrHowTools == null)
                {
                    uFTool.SubOrHowTools = new ToolsDataList();
                }
                uFTool.SubOrHowTools.Add(checkHowToolData);
            }
            #endregion

            #region Register Bearer base properties objects
            //Register base properties objects for category Bearer
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseBearer), (int)BaseBearer.BearerTypes.UnderBeam));
            // Bearers reuse BaseWallProperties and BaseLayoutProperties with BaseBearer as type,
            // two objects per bearer variant, matching the pairs attached to the sub tools.
            plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseBearer), (int)BaseBearer.BearerTypes.UpstandBeam));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseBearer), (int)BaseBearer.BearerTypes.UnderBeam));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseBearer), (int)BaseBearer.BearerTypes.UpstandBeam));
            #endregion

            #region Registriere die Tool-Kategorie "Decken"(CategoryToolsData) mit Deckenwerkzeug bzw. Deckenmultiwerkzeug

            //Category data
            ToolsData checkCatData = new ToolsData(ResourceHelper.GetGuid("CeilingMultiTool"));
            // The ceiling category tool and its only sub tool share the same display name; the
            // category is the container and the sub tool carries the element binding.
            checkCatData.ToolName = Resources.Strings.strCeilingToolName;
            checkCatData.ToolType = ToolsData.TypeOfTool.CategoryTool;
            checkCatData.ToolImageIndex = ConstructionalParts.CeilingToolImageIndex;
            checkCatData.ToolTipText = checkCatData.ToolName;
            checkCatData.SubOrHowTools = new ToolsDataList();
            tCategoryData.CategoryTools.Add(checkCatData);

            ToolsData checkToolData = new ToolsData(ResourceHelper.GetGuid("CeilingTool"));
            checkToolData.ToolName = Resources.Strings.strCeilingToolName;
            checkToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkToolData.ToolImageIndex = ConstructionalParts.CeilingToolImageIndex;
            checkToolData.ToolTipText = checkToolData.ToolName;
            // The ceiling sub tool binds to BaseCeiling with variant 0 and gets its own how-tool
            // list, filled directly rather than through a loop.
            checkToolData.AttachToBaseObjectType(typeof(BaseCeiling), 0);
            checkToolData.SubOrHowTools = new ToolsDataList();
            checkCatData.SubOrHowTools.Add(checkToolData);

            //a HowTool
            ToolsData tsub = new ToolsData(ResourceHelper.GetGuid("CeilingHowRect"));
            // The rectangle how tool calls CeilingHowSpace and is the first entry in the ceiling
            // tool's list.
            tsub.ToolType = ToolsData.TypeOfTool.SubTool;
            tsub.ToolName = Resources.Strings.strHowRect;
            tsub.ToolTipText = tsub.ToolName;
            tsub.ToolImageIndex = ConstructionalParts.CeilingHowRectToolImageIndex;
            // The handler name CeilingHowSpace differs from the tool key CeilingHowRect; the key
            // is used only for the GUID, and the handler sets what a click does.
            tsub.ToolClickHandler = CeilingHowSpace;
            checkToolData.SubOrHowTools.Add(tsub);

            //another like that
            tsub = new ToolsData(ResourceHelper.GetGuid("CeilingHowPolygon"));
            tsub.ToolType = ToolsData.TypeOfTool.SubTool;
            tsub.ToolName = Resources.Strings.strHowPolygon;
            tsub.ToolTipText = tsub.ToolName;
            tsub.ToolImageIndex = ConstructionalParts.CeilingBuilderToolImageIndex;
            // The polygon how tool uses CeilingHowPoly and the ceiling builder image, which the
            // hole and foundation polygon tools below also reuse.
            tsub.ToolClickHandler = CeilingHowPoly;

            checkToolData.SubOrHowTools.Add(tsub);

            //Register base properties objects for category ceiling
            plugInHost.RegisterBasePropertiesObject(new BaseCeilingProperties());
            // Ceiling properties use the constructors without a variant argument, unlike the wall
            // registrations.
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseCeiling)));
            #endregion

            #region Create toolbar and tools

            ToolbarToolsData toolbarToolsData;
            // The ceiling on/off switch does not go into the category tree but into the top-left
            // application toolbar, as a toolbar group owned by this plugin.
            toolbarToolsData = new ToolbarToolsData(ApplicationToolbars.TopLeftToolbar);
            toolbarToolsData.ParentPlugIn = this;
            toolbarToolsData.ToolbarToolsImageList = ConstructionalParts.m_images; //image list with images
            // The toolbar list is created with the argument 1 and holds exactly one tool.
            toolbarToolsData.ToolbarTools = new ToolsDataList(1);
            ToolsData toolbarTool;
            toolbarTool = new ToolsData(ResourceHelper.GetGuid("CeilingOnOff"));
            toolbarTool.ToolName = Resources.Strings.strCeilingOnOff;
            // As an OptionTool shown as text with an empty tooltip, this entry acts as a toggle
            // handled by CeilingOnOffClickEventHandler rather than as an element creator.
            toolbarTool.ToolType = ToolsData.TypeOfTool.OptionTool;
            toolbarTool.ToolImageIndex = ConstructionalParts.CeilingMenuEntryToolImageIndex;
            toolbarTool.ToolTipText = "";
            toolbarTool.DisplayStyle = ToolsData.ToolStyle.Text;
            toolbarTool.ToolClickHandler = CeilingOnOffClickEventHandler;
            toolbarToolsData.ToolbarTools.Add(toolbarTool);
            // The tool is handed to the host first, and the quick access call that follows refers
            // to it only by ToolID, so that call has to come after this one.
            plugInHost.ToolbarAddTools(toolbarToolsData);

            //Add the main command in the quick access toolbar
            plugInHost.QuickAccessToolBarAddExistingTools(toolbarTool.ToolID);

            #endregion

            #region Register support tools - Ceiling tools Reuse
            //Category Tool data
            ToolsData checkSupportCategoryData = new ToolsData(ResourceHelper.GetGuid("SupportTools"));
            // The support category tool is added to the shared category list after the ceiling
            // entry.
            checkSupportCategoryData.ToolName = Resources.Strings.strSupportToolName;
            checkSupportCategoryData.ToolType = ToolsData.TypeOfTool.CategoryTool;
            checkSupportCategoryData.ToolImageIndex = ConstructionalParts.SupportImageIndex;
            checkSupportCategoryData.ToolTipText = checkSupportCategoryData.ToolName;
            checkSupportCategoryData.SubOrHowTools = new ToolsDataList();
            tCategoryData.CategoryTools.Add(checkSupportCategoryData);

            //next the Support Tool tools - Ceiling Tools Reuse
            ToolsData checkSupportToolData = new ToolsData(ResourceHelper.GetGuid("SupportEllipticalTool"));
            checkSupportToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkSupportToolData.ToolName = Resources.Strings.strSupportEllipticalToolName;
            checkSupportToolData.ToolTipText = checkSupportToolData.ToolName;
            checkSupportToolData.ToolImageIndex = ConstructionalParts.SupportImageIndex;
            // Free supports bind to BaseSupport with SupportType.Free as variant; the properties
            // object for the same SupportType is registered below.
            checkSupportToolData.AttachToBaseObjectType(typeof(BaseSupport), (int)SupportType.Free);

            //subordinate Tools HowTools for SupportTool - reuse ceiling tools
            checkSupportCategoryData.SubOrHowTools.Add(checkSupportToolData);

            // The stand support is the second support sub tool and reuses the floor builder image.
            ToolsData checkSupportToolData2 = new ToolsData(ResourceHelper.GetGuid("SupportRectTool"));
            checkSupportToolData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkSupportToolData2.ToolName = Resources.Strings.strSupportRectToolName;
            checkSupportToolData2.ToolTipText = checkSupportToolData2.ToolName;
            checkSupportToolData2.ToolImageIndex = ConstructionalParts.FloorBuilderToolImageIndex;
            // SupportType.Stand as variant pairs with the second BaseSupportProperties
            // registration below.
            checkSupportToolData2.AttachToBaseObjectType(typeof(BaseSupport), (int)SupportType.Stand);

            //subordinate Tools HowTools for SupportTool - reuse ceiling tools
            checkSupportCategoryData.SubOrHowTools.Add(checkSupportToolData2);

            #endregion

            #region Register how tools for support tool
            //make the How-Tool
            ToolsData checkSupportHowToolData = new ToolsData(ResourceHelper.GetGuid("SupportHowFree"));
            // One SupportHowFree how tool is built and shared by both support sub tools through
            // the loop that follows.
            checkSupportHowToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkSupportHowToolData.ToolName = Resources.Strings.strSupportHowFree;
            checkSupportHowToolData.ToolTipText = checkSupportHowToolData.ToolName;
            checkSupportHowToolData.ToolImageIndex = ConstructionalParts.SupportHowFreeImageIndex;
            checkSupportHowToolData.ToolClickHandler = SupportHowFree;
            // Neither support sub tool has a how-tool list yet, so the loop creates one for each
            // before adding the shared entry.
            foreach (ToolsData uFTool in checkSupportCategoryData.SubOrHowTools)
            {
                if (uFTool.SubOrHowTools == null)
                {
                    uFTool.SubOrHowTools = new ToolsDataList();
                }
                uFTool.SubOrHowTools.Add(checkSupportHowToolData);
            }
            #endregion

            #region Register Support Tool base properties objects
            //Register base properties objects for support tool category
            plugInHost.RegisterBasePropertiesObject(new BaseSupportProperties(SupportType.Free));
            // Support properties take the SupportType directly instead of an element type and
            // integer pair.
            plugInHost.RegisterBasePropertiesObject(new BaseSupportProperties(SupportType.Stand));
            #endregion

            #region Register Chimney tools - Ceiling tools Reuse

            //Category Tool data
            ToolsData checkChimneyCategoryData = new ToolsData(ResourceHelper.GetGuid("ChimneyTool"));
            // The chimney is added to the category list as a SubTool, not a CategoryTool, and
            // carries its element binding itself, so it has no intermediate category level.
            checkChimneyCategoryData.ToolName = Resources.Strings.ChimneyTool;
            checkChimneyCategoryData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkChimneyCategoryData.ToolImageIndex = ConstructionalParts.ChimneyImageIndex;
            checkChimneyCategoryData.ToolTipText = checkChimneyCategoryData.ToolName;
            // The chimney binds to BaseChimney with variant 0 and receives its how-tool list right
            // here.
            checkChimneyCategoryData.AttachToBaseObjectType(typeof(BaseChimney), 0);
            checkChimneyCategoryData.SubOrHowTools = new ToolsDataList();
            tCategoryData.CategoryTools.Add(checkChimneyCategoryData);

            // The chimney's only how tool reuses the support's free-placement image and starts
            // input through ChimneyHowFree.
            ToolsData checkSubHowChimney = new ToolsData(ResourceHelper.GetGuid("Chimney1"));
            checkSubHowChimney.ToolType = ToolsData.TypeOfTool.SubTool;
            checkSubHowChimney.ToolName = Resources.Strings.strHowPlaceFree;
            checkSubHowChimney.ToolTipText = checkSubHowChimney.ToolName;
            checkSubHowChimney.ToolImageIndex = ConstructionalParts.SupportHowFreeImageIndex;
            checkSubHowChimney.ToolClickHandler = ChimneyHowFree;

            checkChimneyCategoryData.SubOrHowTools.Add(checkSubHowChimney);

            // A single BaseChimneyProperties object, built without arguments, covers the chimney.
            plugInHost.RegisterBasePropertiesObject(new BaseChimneyProperties());
            #endregion

            #region Register the window tools with open and close mechanism
            //Main category
            ToolsData checkWindowCategoryData = new ToolsData(ResourceHelper.GetGuid("WindowTool"));
            // The window category is created with a how-tool list built with the argument 2,
            // though only the construction sub tool is added to it.
            checkWindowCategoryData.ToolName = Resources.Strings.strWindowToolName;
            checkWindowCategoryData.ToolType = ToolsData.TypeOfTool.CategoryTool;
            checkWindowCategoryData.ToolImageIndex = ConstructionalParts.WindowMainToolImageIndex;
            checkWindowCategoryData.ToolTipText = checkWindowCategoryData.ToolName;
            checkWindowCategoryData.SubOrHowTools = new ToolsDataList(2);
            tCategoryData.CategoryTools.Add(checkWindowCategoryData);

            //First window construction tool
            ToolsData checkWindowConstructionToolData = new ToolsData(ResourceHelper.GetGuid("WindowToolConstruction"));
            checkWindowConstructionToolData.ToolName = Resources.Strings.strWindowConstructionToolName;
            checkWindowConstructionToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkWindowConstructionToolData.ToolTipText = checkWindowConstructionToolData.ToolName;
            checkWindowConstructionToolData.ToolImageIndex = ConstructionalParts.WindowConstructionToolImageIndex;
            // Only BaseWindowConstruction gets a sub tool in the tree; window and door openings
            // are tied to their tools later through SpecializedToolTypes.
            checkWindowConstructionToolData.AttachToBaseObjectType(typeof(BaseWindowConstruction), 0);
            checkWindowConstructionToolData.SubOrHowTools = new ToolsDataList(1);

            checkWindowCategoryData.SubOrHowTools.Add(checkWindowConstructionToolData);

            //subordinate Tools for the creation of a window construction
            ToolsData checkWindowConstructionInputToolData = new ToolsData(ResourceHelper.GetGuid("WindowHowConstructionFree"));
            // This how tool places a window construction freely and reuses the support's
            // free-placement image.
            checkWindowConstructionInputToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkWindowConstructionInputToolData.ToolName = Resources.Strings.strWindowHowFree;
            checkWindowConstructionInputToolData.ToolTipText = checkWindowConstructionInputToolData.ToolName;
            checkWindowConstructionInputToolData.ToolImageIndex = ConstructionalParts.SupportHowFreeImageIndex;
            // Unlike most tools, the handler is attached with +=, which combines
            // WindowHowConstructionFree with whatever handler the new object already holds rather
            // than replacing it.
            checkWindowConstructionInputToolData.ToolClickHandler += WindowHowConstructionFree;

            checkWindowConstructionToolData.SubOrHowTools.Add(checkWindowConstructionInputToolData);

            //Base properties objects for category Window
            plugInHost.RegisterBasePropertiesObject(new WindowConstructionProperties());
            // Four properties objects are registered for BaseWindowConstruction with variant 0,
            // beside the WindowConstructionProperties object above, giving it opening,
            // representation, sill and additional-element pages.
            plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseWindowConstruction), 0));
            plugInHost.RegisterBasePropertiesObject(new WindowRepresentationProperties(typeof(BaseWindowConstruction), 0));
            plugInHost.RegisterBasePropertiesObject(new SillProperties(typeof(BaseWindowConstruction), 0));
            plugInHost.RegisterBasePropertiesObject(new AdditionalElementsProperties(typeof(BaseWindowConstruction), 0));

            //base properties for open and close window items
            plugInHost.RegisterBasePropertiesObject(new BaseWindowProperties());
            // BaseWindow gets the same four properties types with variant 0, so both window kinds
            // show matching property pages.
            plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseWindow), 0));
            plugInHost.RegisterBasePropertiesObject(new WindowRepresentationProperties(typeof(BaseWindow), 0));
            plugInHost.RegisterBasePropertiesObject(new SillProperties(typeof(BaseWindow), 0));
            plugInHost.RegisterBasePropertiesObject(new AdditionalElementsProperties(typeof(BaseWindow), 0));
            #endregion

            #region Register Door tools with open & close mechanism

            //Main category
            ToolsData checkDoorCategoryData = new ToolsData(ResourceHelper.GetGuid("DoorTool"));
            // The door category follows the window pattern: a category tool, one sub tool bound to
            // BaseDoor, and one free-placement how tool.
            checkDoorCategoryData.ToolName = Resources.Strings.strDoorToolName;
            checkDoorCategoryData.ToolType = ToolsData.TypeOfTool.CategoryTool;
            checkDoorCategoryData.ToolImageIndex = ConstructionalParts.DoorMainToolImageIndex;
            checkDoorCategoryData.ToolTipText = checkDoorCategoryData.ToolName;
            checkDoorCategoryData.SubOrHowTools = new ToolsDataList();
            tCategoryData.CategoryTools.Add(checkDoorCategoryData);

            //Door tool
            ToolsData checkDoorToolData = new ToolsData(ResourceHelper.GetGuid("DoorToolDefault"));
            checkDoorToolData.ToolName = Resources.Strings.strDoorToolName;
            checkDoorToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkDoorToolData.ToolTipText = checkDoorToolData.ToolName;
            checkDoorToolData.ToolImageIndex = ConstructionalParts.DoorMainToolImageIndex;
            // BaseDoor with variant 0 pairs with the BaseOpeningProperties and
            // AdditionalElementsProperties registrations below.
            checkDoorToolData.AttachToBaseObjectType(typeof(BaseDoor), 0);
            checkDoorToolData.SubOrHowTools = new ToolsDataList();

            checkDoorCategoryData.SubOrHowTools.Add(checkDoorToolData);

            //subordinate Tools for the creation of a door
            ToolsData checkDoorInputToolData = new ToolsData(ResourceHelper.GetGuid("DoorHowFree"));
            checkDoorInputToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkDoorInputToolData.ToolName = Resources.Strings.strHowPlaceFree;
            checkDoorInputToolData.ToolTipText = checkDoorInputToolData.ToolName;
            checkDoorInputToolData.ToolImageIndex = ConstructionalParts.SupportHowFreeImageIndex;
            // DoorHowFree is assigned with = rather than +=, so it replaces any handler the new
            // object held.
            checkDoorInputToolData.ToolClickHandler = DoorHowFree;

            checkDoorToolData.SubOrHowTools.Add(checkDoorInputToolData);

            //Base properties objects for category Door
            plugInHost.RegisterBasePropertiesObject(new BaseDoorProperties());
            // Doors have no sill properties, unlike windows, and use DoorRepresentationProperties
            // without arguments.
            plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseDoor), 0));
            plugInHost.RegisterBasePropertiesObject(new DoorRepresentationProperties());
            plugInHost.RegisterBasePropertiesObject(new AdditionalElementsProperties(typeof(BaseDoor), 0));

            #endregion
            #region Register hole tools - Support tools reuse

            //Hole category
            ToolsData checkHoleCategoryData = new ToolsData(ResourceHelper.GetGuid("HoleTools"));
            // The hole category holds two BaseHole sub tools and a cut-out tool, each with its own
            // how tools.
            checkHoleCategoryData.ToolName = Resources.Strings.strHoleToolName;
            checkHoleCategoryData.ToolType = ToolsData.TypeOfTool.CategoryTool;
            checkHoleCategoryData.ToolImageIndex = ConstructionalParts.HoleToolImageIndex;
            checkHoleCategoryData.ToolTipText = checkHoleCategoryData.ToolName;
            checkHoleCategoryData.SubOrHowTools = new ToolsDataList();
            tCategoryData.CategoryTools.Add(checkHoleCategoryData);

            //next Tool Wall subtool
            ToolsData checkHoleToolData = new ToolsData(ResourceHelper.GetGuid("HoleWallTool"));
            checkHoleToolData.ToolName = Resources.Strings.strHoleWallToolName;
            checkHoleToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkHoleToolData.ToolImageIndex = ConstructionalParts.HoleToolImageIndex;
            checkHoleToolData.ToolTipText = checkHoleToolData.ToolName;
            // The wall hole binds to BaseHole variant 0, which pairs with the HoleType.OnWall
            // registrations and BaseOpeningProperties(typeof(BaseHole), 0) below.
            checkHoleToolData.AttachToBaseObjectType(typeof(BaseHole), 0);

            checkHoleCategoryData.SubOrHowTools.Add(checkHoleToolData);

            //next Tool Ceiling subtool
            ToolsData checkHoleToolData2 = new ToolsData(ResourceHelper.GetGuid("HoleCeilingTool"));
            checkHoleToolData2.ToolName = Resources.Strings.strHoleCeilingToolName;
            checkHoleToolData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkHoleToolData2.ToolImageIndex = ConstructionalParts.HoleCeilingToolImageIndex;
            checkHoleToolData2.ToolTipText = checkHoleToolData2.ToolName;
            // The ceiling hole uses variant 1, matching HoleType.OnCeiling and
            // BaseOpeningProperties(typeof(BaseHole), 1).
            checkHoleToolData2.AttachToBaseObjectType(typeof(BaseHole), 1);

            checkHoleCategoryData.SubOrHowTools.Add(checkHoleToolData2);
            //make the How-Tool to place free holes
            ToolsData checkHoleHowToolData = new ToolsData(ResourceHelper.GetGuid("HoleHowFree"));
            // The four hole how tools, free, rectangle, circle and polygon, are built first and
            // then added together to each hole sub tool by one loop.
            checkHoleHowToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkHoleHowToolData.ToolName = Resources.Strings.strHoleHowFree;
            checkHoleHowToolData.ToolTipText = checkHoleHowToolData.ToolName;
            checkHoleHowToolData.ToolImageIndex = ConstructionalParts.SupportHowFreeImageIndex;
            // The hole handlers are attached with +=, like the window construction tool.
            checkHoleHowToolData.ToolClickHandler += HoleHowFree;
            //define rectangle hole tool
            ToolsData checkHoleHowToolData2 = new ToolsData(ResourceHelper.GetGuid("HoleHowRect"));
            // The rectangle hole tool reuses the ceiling's rectangle image.
            checkHoleHowToolData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkHoleHowToolData2.ToolName = Resources.Strings.strHoleHowRect;
            checkHoleHowToolData2.ToolTipText = checkHoleHowToolData2.ToolName;
            checkHoleHowToolData2.ToolImageIndex = ConstructionalParts.CeilingHowRectToolImageIndex;
            checkHoleHowToolData2.ToolClickHandler += HoleHowRect;
            //define the circle tool
            ToolsData checkHoleHowToolData3 = new ToolsData(ResourceHelper.GetGuid("HoleHowCircle"));
            // The circle hole tool has its own image index and handler.
            checkHoleHowToolData3.ToolType = ToolsData.TypeOfTool.SubTool;
            checkHoleHowToolData3.ToolName = Resources.Strings.strHoleHowCircle;
            checkHoleHowToolData3.ToolTipText = checkHoleHowToolData3.ToolName;
            checkHoleHowToolData3.ToolImageIndex = ConstructionalParts.HoleHowCircleToolImageIndex;
            checkHoleHowToolData3.ToolClickHandler += HoleHowCircle;
            //define polygon tool
            ToolsData checkHoleHowToolData4 = new ToolsData(ResourceHelper.GetGuid("HoleHowPolygon"));
            // The polygon hole tool reuses the ceiling builder image, as the ceiling polygon tool
            // does.
            checkHoleHowToolData4.ToolType = ToolsData.TypeOfTool.SubTool;
            checkHoleHowToolData4.ToolName = Resources.Strings.strHoleHowPolygon;
            checkHoleHowToolData4.ToolTipText = checkHoleHowToolData4.ToolName;
            checkHoleHowToolData4.ToolImageIndex = ConstructionalParts.CeilingBuilderToolImageIndex;
            checkHoleHowToolData4.ToolClickHandler += HoleHowPolygon;
            //Cutout tool
            ToolsData checkCutOutToolData = new ToolsData(ResourceHelper.GetGuid("CutOutTool"));
            // The cut-out tool binds to BaseCutOut with variant 0 and gets its own how-tool list
            // holding only CutOutHowFree.
            checkCutOutToolData.ToolName = Resources.Strings.strCutOutToolName;
            checkCutOutToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkCutOutToolData.ToolImageIndex = ConstructionalParts.CutOutToolImageIndex;
            checkCutOutToolData.ToolTipText = checkCutOutToolData.ToolName;
            checkCutOutToolData.AttachToBaseObjectType(typeof(BaseCutOut), 0);
            checkCutOutToolData.SubOrHowTools = new ToolsDataList();
            //make the How-Tool to cut out free shapes
            ToolsData checkCutOutHowToolData = new ToolsData(ResourceHelper.GetGuid("CutOutHowFree"));
            checkCutOutHowToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkCutOutHowToolData.ToolName = Resources.Strings.strHowPlaceFree;
            checkCutOutHowToolData.ToolTipText = checkCutOutHowToolData.ToolName;
            checkCutOutHowToolData.ToolImageIndex = ConstructionalParts.SupportHowFreeImageIndex;
            checkCutOutHowToolData.ToolClickHandler += CutOutHowFree;
            // The cut-out tool is filled here but added to the category only after the hole loop,
            // so it does not receive the four hole how tools.
            checkCutOutToolData.SubOrHowTools.Add(checkCutOutHowToolData);
            //add hole input tools
            foreach (ToolsData uFTool in checkHoleCategoryData.SubOrHowTools)
            {
                // At this point the category list holds only the two hole sub tools, each with a
                // null how-tool list that the loop creates.
                if (uFTool.SubOrHowTools == null)
                {
                    uFTool.SubOrHowTools = new ToolsDataList();
                }
                // The four entries are added in the order free, rectangle, circle, polygon and are
                // the same objects for both hole sub tools.
                uFTool.SubOrHowTools.Add(checkHoleHowToolData);
                uFTool.SubOrHowTools.Add(checkHoleHowToolData2);
                uFTool.SubOrHowTools.Add(checkHoleHowToolData3);
                uFTool.SubOrHowTools.Add(checkHoleHowToolData4);
            }
            // Adding the cut-out tool after the loop is what keeps its list at the one
            // CutOutHowFree entry; moving this line above the loop would add the four hole tools
            // to it as well.
            checkHoleCategoryData.SubOrHowTools.Add(checkCutOutToolData);

            //Register base properties objects
            plugInHost.RegisterBasePropertiesObject(new BaseHoleProperties(HoleType.OnWall));
            // The hole properties come in pairs per HoleType, with BaseOpeningProperties keyed by
            // the BaseHole variant that matches the sub tool.
            plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseHole), 0));
            plugInHost.RegisterBasePropertiesObject(new HoleRepresentationProperties(HoleType.OnWall));
            plugInHost.RegisterBasePropertiesObject(new BaseHoleProperties(HoleType.OnCeiling));
            plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseHole), 1));
            plugInHost.RegisterBasePropertiesObject(new HoleRepresentationProperties(HoleType.OnCeiling));
            plugInHost.RegisterBasePropertiesObject(new BaseCutOutProperties());
            plugInHost.RegisterBasePropertiesObject(new CutOutRepresentationProperties());
            #endregion

            #region Register foundation tools
            // The foundation category holds three sub tools: single foundation, base plate and
            // strip foundation.
            ToolsData tFoundationCategoryData = new ToolsData(ResourceHelper.GetGuid("FoundationMultiTool"));
            tFoundationCategoryData.ToolName = Resources.Strings.strFoundationToolName;
            tFoundationCategoryData.ToolType = ToolsData.TypeOfTool.CategoryTool;
            tFoundationCategoryData.ToolImageIndex = ConstructionalParts.FoundationImageIndex;
            tFoundationCategoryData.ToolTipText = tFoundationCategoryData.ToolName;
            tFoundationCategoryData.SubOrHowTools = new ToolsDataList();
            tCategoryData.CategoryTools.Add(tFoundationCategoryData);

            //next Tool Subtool
            ToolsData tFoundationSubToolData = new ToolsData(ResourceHelper.GetGuid("FoundationToolData"));
            // The single foundation sub tool has no AttachToBaseObjectType call in this method; it
            // only carries a how-tool list filled directly below.
            tFoundationSubToolData.ToolName = Resources.Strings.strSingeFoundation;
            tFoundationSubToolData.ToolType = ToolsData.TypeOfTool.SubTool;
            tFoundationSubToolData.ToolImageIndex = ConstructionalParts.SingleFoundationImageIndex;
            tFoundationSubToolData.ToolTipText = tFoundationSubToolData.ToolName;
            tFoundationSubToolData.SubOrHowTools = new ToolsDataList();

            tFoundationCategoryData.SubOrHowTools.Add(tFoundationSubToolData);

            //a HowTool
            ToolsData tHowData = new ToolsData(ResourceHelper.GetGuid("FoundationToolRect"));
            // The foundation rectangle tool reuses the ceiling's rectangle image and starts
            // through FoundationHowRectEventHandler.
            tHowData.ToolType = ToolsData.TypeOfTool.SubTool;
            tHowData.ToolName = Resources.Strings.strHowRect;
            tHowData.ToolTipText = tHowData.ToolName;
            tHowData.ToolImageIndex = ConstructionalParts.CeilingHowRectToolImageIndex;
            tHowData.ToolClickHandler = FoundationHowRectEventHandler;
            tFoundationSubToolData.SubOrHowTools.Add(tHowData);

            //another How class
            tHowData = new ToolsData(ResourceHelper.GetGuid("FoundationToolPoly"));
            tHowData.ToolType = ToolsData.TypeOfTool.SubTool;
            tHowData.ToolName = Resources.Strings.strHowPolygon;
            tHowData.ToolTipText = tHowData.ToolName;
            tHowData.ToolImageIndex = ConstructionalParts.CeilingBuilderToolImageIndex;
            // The polygon foundation tool is the second of five how tools on the single
            // foundation.
            tHowData.ToolClickHandler = FoundationHowPolyEventHandler;
            tFoundationSubToolData.SubOrHowTools.Add(tHowData);

            // additional Circle how classes
            tHowData = new ToolsData(ResourceHelper.GetGuid("FoundationCircleTwoPointsRadius"));
            // Three circle how tools follow: by radius, by diameter and through three points, each
            // with its own image and handler.
            tHowData.ToolType = ToolsData.TypeOfTool.SubTool;
            tHowData.ToolName = Resources.Strings.CircleTwoPointsRadius;
            tHowData.ToolTipText = tHowData.ToolName;
            tHowData.ToolImageIndex = ConstructionalParts.CircleTwoPtRadiusImageIndex;
            tHowData.ToolClickHandler = FoundationCircleRadiusEventHandler;
            tFoundationSubToolData.SubOrHowTools.Add(tHowData);

            // The diameter variant is added after the radius variant.
            tHowData = new ToolsData(ResourceHelper.GetGuid("FoundationCircleTwoPointsDiameter"));
            tHowData.ToolType = ToolsData.TypeOfTool.SubTool;
            tHowData.ToolName = Resources.Strings.CircleTwoPointsDiameter;
            tHowData.ToolTipText = tHowData.ToolName;
            tHowData.ToolImageIndex = ConstructionalParts.CircleTwoPtDiameterImageIndex;
            tHowData.ToolClickHandler = FoundationCircleDiameterEventHandler;
            tFoundationSubToolData.SubOrHowTools.Add(tHowData);

            // The three-point circle is the last how tool on the single foundation, which ends
            // with five entries.
            tHowData = new ToolsData(ResourceHelper.GetGuid("FoundationCircleThreePoints"));
            tHowData.ToolType = ToolsData.TypeOfTool.SubTool;
            tHowData.ToolName = Resources.Strings.CircleThreePoints;
            tHowData.ToolTipText = tHowData.ToolName;
            tHowData.ToolImageIndex = ConstructionalParts.CircleThreePtsImageIndex;
            tHowData.ToolClickHandler = FoundationCircleThreeEventHandler;
            tFoundationSubToolData.SubOrHowTools.Add(tHowData);

            // The base plate sub tool carries its own rectangle and polygon how tools, built as
            // separate objects from the single foundation's.
            ToolsData tFoundationSubToolDataPlate = new ToolsData(ResourceHelper.GetGuid("FoundationToolDataPlate"));
            tFoundationSubToolDataPlate.ToolName = Resources.Strings.strBasePlate;
            tFoundationSubToolDataPlate.ToolType = ToolsData.TypeOfTool.SubTool;
            tFoundationSubToolDataPlate.ToolImageIndex = ConstructionalParts.BasePlateImageIndex;
            tFoundationSubToolDataPlate.ToolTipText = tFoundationSubToolDataPlate.ToolName;
            tFoundationSubToolDataPlate.SubOrHowTools = new ToolsDataList();

            tFoundationCategoryData.SubOrHowTools.Add(tFoundationSubToolDataPlate);

            ToolsData tHowDataPlate = new ToolsData(ResourceHelper.GetGuid("FoundationToolPlateRect"));
            tHowDataPlate.ToolType = ToolsData.TypeOfTool.SubTool;
            tHowDataPlate.ToolName = Resources.Strings.strHowRect;
            tHowDataPlate.ToolTipText = tHowDataPlate.ToolName;
            tHowDataPlate.ToolImageIndex = ConstructionalParts.CeilingHowRectToolImageIndex;
            tHowDataPlate.ToolClickHandler = FoundationPlateHowRectEventHandler;
            tFoundationSubToolDataPlate.SubOrHowTools.Add(tHowDataPlate);

            tHowDataPlate = new ToolsData(ResourceHelper.GetGuid("FoundationToolPlatePoly"));
            tHowDataPlate.ToolType = ToolsData.TypeOfTool.SubTool;
            tHowDataPlate.ToolName = Resources.Strings.strHowPolygon;
            tHowDataPlate.ToolTipText = tHowDataPlate.ToolName;
            tHowDataPlate.ToolImageIndex = ConstructionalParts.CeilingBuilderToolImageIndex;
            // The plate polygon tool starts through StartFoundationPolygonTool rather than an
            // EventHandler-named method.
            tHowDataPlate.ToolClickHandler = StartFoundationPolygonTool;
            tFoundationSubToolDataPlate.SubOrHowTools.Add(tHowDataPlate);

            // The strip foundation sub tool reuses the general foundation image.
            ToolsData tFoundationSubToolDataStrip = new ToolsData(ResourceHelper.GetGuid("FoundationToolDataStrip"));
            tFoundationSubToolDataStrip.ToolName = Resources.Strings.strStripFoundations;
            tFoundationSubToolDataStrip.ToolType = ToolsData.TypeOfTool.SubTool;
            tFoundationSubToolDataStrip.ToolImageIndex = ConstructionalParts.FoundationImageIndex;
            tFoundationSubToolDataStrip.ToolTipText = tFoundationSubToolDataStrip.ToolName;
            tFoundationSubToolDataStrip.SubOrHowTools = new ToolsDataList();

            tFoundationCategoryData.SubOrHowTools.Add(tFoundationSubToolDataStrip);

            //a HowTool
            ToolsData tHowDataStrip = new ToolsData(ResourceHelper.GetGuid("FoundationToolSingleStrip"));
            tHowDataStrip.ToolType = ToolsData.TypeOfTool.SubTool;
            tHowDataStrip.ToolName = Resources.Strings.strTwoPoints;
            tHowDataStrip.ToolTipText = tHowDataStrip.ToolName;
            tHowDataStrip.ToolImageIndex = ConstructionalParts.WallHow2File;
            // The single-strip tool uses the two-point name and the WallHow2File image, though its
            // handler is a foundation method.
            tHowDataStrip.ToolClickHandler = StartFoundationStripesTool;
            tFoundationSubToolDataStrip.SubOrHowTools.Add(tHowDataStrip);

            //another How class - Multiple 2 Pkt
            tHowDataStrip = new ToolsData(ResourceHelper.GetGuid("FoundationToolStripPoly"));
            tHowDataStrip.ToolType = ToolsData.TypeOfTool.SubTool;
            tHowDataStrip.ToolName = Resources.Strings.strMultiTwoPoints;
            tHowDataStrip.ToolTipText = tHowDataStrip.ToolName;
            tHowDataStrip.ToolImageIndex = ConstructionalParts.CeilingBuilderToolImageIndex;
            // The sequenced strip tool uses the multi two-point name and the ceiling builder
            // image.
            tHowDataStrip.ToolClickHandler = StartFoundationStripesSequencedTool;
            tFoundationSubToolDataStrip.SubOrHowTools.Add(tHowDataStrip);

            // Single and plate foundations get their own properties objects, both built with false
            // as second argument, and share one BaseLayoutProperties keyed only by BaseFoundation.
            plugInHost.RegisterBasePropertiesObject(new BaseFoundationProperties(FoundationType.Single, false));
            plugInHost.RegisterBasePropertiesObject(new BaseFoundationProperties(FoundationType.Plate, false));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseFoundation)));

            // Strip foundations use BaseStripFoundation with the value 10 in both registrations,
            // so the two must be kept equal.
            plugInHost.RegisterBasePropertiesObject(new BaseStripFoundationProperties(typeof(BaseStripFoundation), 10));
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseStripFoundation), 10));

            // Measurement properties for BMeasureMultiAEC with MeasureType.MRoomsRooms are also
            // registered here, once as multi and once as single measure properties.
            plugInHost.RegisterBasePropertiesObject(new MeasureMultiProperties(typeof(BMeasureMultiAEC), (int)MeasureType.MRoomsRooms));
            plugInHost.RegisterBasePropertiesObject(new MeasureProperties(typeof(BMeasureMultiAEC), MeasureType.MRoomsRooms));
            #endregion

            #region Editing tools

            //mouse handler for Edit wall tool
            ToolsData checkEditData = new ToolsData(ResourceHelper.GetGuid("EditWallHow1"));
            // The edit tools are not placed in the category tree; each goes to the host's
            // modification toolbar on the Edit ribbon tab.
            checkEditData.ToolType = ToolsData.TypeOfTool.SubTool;
            // The resource string is formatted with "<v>" as its argument, matching the V key
            // shortcut registered for this same tool object just below.
            string textTmp = string.Format(Resources.Strings.strEditWallHowExtend, "<v>");
            checkEditData.ToolName = textTmp;
            checkEditData.ToolTipText = checkEditData.ToolName;
            checkEditData.ToolImageIndex = ConstructionalParts.WallEditExtendIndex;
            checkEditData.ToolClickHandler = EditWallExtend;

            //add the shortcut for the tool
            ViewMapGeo.RegisteredShortcuts.Add(Keys.V, checkEditData);
            // Every wall edit tool is added with the same group name, wall image, image list, Edit
            // tab and GroupEditWall group, so they gather in one wall group.
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, ConstructionalParts.WallToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditWall.ToString());

            //mouse handler for Edit wall tool
            checkEditData = new ToolsData(ResourceHelper.GetGuid("EditWallHow2"));
            // The checkEditData variable is reused, but each tool is a new object, so earlier
            // registrations keep their own data.
            checkEditData.ToolType = ToolsData.TypeOfTool.SubTool;
            // The trim tool follows the extend tool's pattern, formatted with "<b>" to go with the
            // B key shortcut registered for it below.
            textTmp = string.Format(Resources.Strings.strEditWallHowTrim, "<b>");
            checkEditData.ToolName = textTmp;
            checkEditData.ToolTipText = checkEditData.ToolName;
            checkEditData.ToolImageIndex = ConstructionalParts.WallEditTrimIndex;
            checkEditData.ToolClickHandler += EditWallTrim;

            //add the shortcut for the tool
            ViewMapGeo.RegisteredShortcuts.Add(Keys.B, checkEditData);
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, ConstructionalParts.WallToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditWall.ToString());

            //mouse handler for Edit wall tool
            checkEditData = new ToolsData(ResourceHelper.GetGuid("EditWallHow3"));
            // The direction tool has no keyboard shortcut and uses a plain resource name.
            checkEditData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData.ToolName = Resources.Strings.strEditWallHowDirection;
            checkEditData.ToolTipText = checkEditData.ToolName;
            checkEditData.ToolImageIndex = ConstructionalParts.WallEditDirectionIndex;
            checkEditData.ToolClickHandler += EditWallDirection;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, ConstructionalParts.WallToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditWall.ToString());

            //mouse handler for Edit wall tool
            checkEditData = new ToolsData(ResourceHelper.GetGuid("EditWallHow4"));
            checkEditData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData.ToolName = Resources.Strings.strEditWallHowSplit;
            checkEditData.ToolTipText = checkEditData.ToolName;
            checkEditData.ToolImageIndex = ConstructionalParts.WallEditDivideIndex;
            // The split tool starts through EditWallDivideIntoThree.
            checkEditData.ToolClickHandler += EditWallDivideIntoThree;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, ConstructionalParts.WallToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditWall.ToString());

            //mouse handler for Edit wall tool
            checkEditData = new ToolsData(ResourceHelper.GetGuid("EditWallHow5"));
            // The intersect tool is the fifth wall edit tool added to the group.
            checkEditData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData.ToolName = Resources.Strings.strEditWallHowIntersect;
            checkEditData.ToolTipText = checkEditData.ToolName;
            checkEditData.ToolImageIndex = ConstructionalParts.WallEditJoinIndex;
            checkEditData.ToolClickHandler += EditWallIntersect;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, ConstructionalParts.WallToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditWall.ToString());
            //mouse handler for Edit wall tool
            checkEditData = new ToolsData(ResourceHelper.GetGuid("EditWallRep2D"));
            // The 2D representation tool calls EditWall2DRep.
            checkEditData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData.ToolName = Resources.Strings.strChange2DRep;
            checkEditData.ToolTipText = checkEditData.ToolName;
            checkEditData.ToolImageIndex = ConstructionalParts.WallEdit2DRepIndex;
            checkEditData.ToolClickHandler += EditWall2DRep;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, ConstructionalParts.WallToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditWall.ToString());
            //mouse handler for Transfer layout tool
            checkEditData = new ToolsData(ResourceHelper.GetGuid("EditWallEditAndTransferLayout"));
            // The layout transfer tool and the single layout tool below share the same image index
            // but have different handlers.
            checkEditData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData.ToolName = Resources.Strings.strEditAndTransferLayout;
            checkEditData.ToolTipText = checkEditData.ToolName;
            checkEditData.ToolImageIndex = ConstructionalParts.WallEditLayoutIndex;
            checkEditData.ToolClickHandler += EditWallLayout;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, ConstructionalParts.WallToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditWall.ToString());
            //mouse handler for Edit wall tool
            checkEditData = new ToolsData(ResourceHelper.GetGuid("EditWallLayout"));
            checkEditData.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData.ToolName = Resources.Strings.strEditWallLayout;
            checkEditData.ToolTipText = checkEditData.ToolName;
            checkEditData.ToolImageIndex = ConstructionalParts.WallEditLayoutIndex;
            // EditWallSingleLayout is the last wall edit tool, added after the transfer tool.
            checkEditData.ToolClickHandler += EditWallSingleLayout;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditWallToolName, ConstructionalParts.WallToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditWall.ToString());

            //mouse handler for Edit building tool
            ToolsData checkEditData2 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow1"));
            // Building edit tools use their own variable and go to the GroupEditBuilding group
            // with the building image.
            checkEditData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData2.ToolName = Resources.Strings.strEditBuildingHow1;
            checkEditData2.ToolTipText = checkEditData2.ToolName;
            checkEditData2.ToolImageIndex = ConstructionalParts.BuildingEditIconIndex;
            checkEditData2.ToolClickHandler += EditAddStory;

            // Each building tool is added with the same group name and image, so they gather in
            // one building group.
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, ConstructionalParts.BuildingToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData2,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditBuilding.ToString());

            //mouse handler for Edit building tool
            checkEditData2 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow2"));
            checkEditData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData2.ToolName = Resources.Strings.strEditBuildingHow2;
            checkEditData2.ToolTipText = checkEditData2.ToolName;
            checkEditData2.ToolImageIndex = ConstructionalParts.BuildingRemoveStoryIconIndex;
            // The remove-story tool follows the add-story tool.
            checkEditData2.ToolClickHandler += EditRemoveStory;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, ConstructionalParts.BuildingToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData2,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditBuilding.ToString());

            //mouse handler for Edit building tool
            checkEditData2 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow3"));
            checkEditData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData2.ToolName = Resources.Strings.strEditBuildingHow3;
            checkEditData2.ToolTipText = checkEditData2.ToolName;
            checkEditData2.ToolImageIndex = ConstructionalParts.BuildingCopyToOtherStoriesIconIndex;
            // The next four tools copy the model to other, higher, lower or all other stories,
            // each with its own handler and image.
            checkEditData2.ToolClickHandler += EditCopyModelToOtherStories;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, ConstructionalParts.BuildingToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData2,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditBuilding.ToString());

            //mouse handler for Edit building tool
            checkEditData2 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow4"));
            checkEditData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData2.ToolName = Resources.Strings.strEditBuildingHow4;
            checkEditData2.ToolTipText = checkEditData2.ToolName;
            checkEditData2.ToolImageIndex = ConstructionalParts.BuildingCopyToHigherStoriesIconIndex;
            checkEditData2.ToolClickHandler += EditCopyModelToHigherStories;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, ConstructionalParts.BuildingToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData2,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditBuilding.ToString());

            //mouse handler for Edit building tool
            checkEditData2 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow5"));
            checkEditData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData2.ToolName = Resources.Strings.strEditBuildingHow5;
            checkEditData2.ToolTipText = checkEditData2.ToolName;
            checkEditData2.ToolImageIndex = ConstructionalParts.BuildingCopyToLowerStoriesIconIndex;
            checkEditData2.ToolClickHandler += EditCopyModelToLowerStories;
            // This registration directly follows the handler assignment with no blank line, in the
            // same way as the others.
            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, ConstructionalParts.BuildingToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData2,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditBuilding.ToString());

            //mouse handler for Edit building tool
            checkEditData2 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow6"));
            checkEditData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData2.ToolName = Resources.Strings.strEditBuildingHow6;
            checkEditData2.ToolTipText = checkEditData2.ToolName;
            checkEditData2.ToolImageIndex = ConstructionalParts.BuildingCopyToAllStoriesIconIndex;
            checkEditData2.ToolClickHandler += EditCopyModelToAllOtherStories;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, ConstructionalParts.BuildingToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData2,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditBuilding.ToString());

            //mouse handler for Edit building tool
            checkEditData2 = new ToolsData(ResourceHelper.GetGuid("CopyMirroredBuilding"));
            // The mirrored copy tool reuses the image of the copy-to-all-stories tool.
            checkEditData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData2.ToolName = Resources.Strings.strCopyMirroredBuilding;
            checkEditData2.ToolTipText = checkEditData2.ToolName;
            checkEditData2.ToolImageIndex = ConstructionalParts.BuildingCopyToAllStoriesIconIndex;
            checkEditData2.ToolClickHandler += EditCopyMirroredModel;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, ConstructionalParts.BuildingToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData2,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditBuilding.ToString());

            //mouse handler for Edit building tool
            checkEditData2 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow7"));
            checkEditData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData2.ToolName = Resources.Strings.strEditBuildingHow7;
            checkEditData2.ToolTipText = checkEditData2.ToolName;
            checkEditData2.ToolImageIndex = ConstructionalParts.BuildingCleanUpStoryIconIndex;
            // Two clean-up tools follow: one for the current story and one for all stories.
            checkEditData2.ToolClickHandler += EditCleanUpStory;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, ConstructionalParts.BuildingToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData2,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditBuilding.ToString());

            //mouse handler for Edit building tool
            checkEditData2 = new ToolsData(ResourceHelper.GetGuid("EditBuildingHow8"));
            checkEditData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData2.ToolName = Resources.Strings.strEditBuildingHow8;
            checkEditData2.ToolTipText = checkEditData2.ToolName;
            checkEditData2.ToolImageIndex = ConstructionalParts.BuildingCleanUpAllStoriesIconIndex;
            checkEditData2.ToolClickHandler += EditCleanUpAllStories;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, ConstructionalParts.BuildingToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData2,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditBuilding.ToString());
            //mouse handler for copy story tool
            checkEditData2 = new ToolsData(ResourceHelper.GetGuid("CopyStory"));
            // Copy story and move story are the last two building edit tools, added after the
            // clean-up tools.
            checkEditData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData2.ToolName = Resources.Strings.strCopyCurrentStory;
            checkEditData2.ToolTipText = checkEditData2.ToolName;
            checkEditData2.ToolImageIndex = ConstructionalParts.BuildingCopyStoryIconIndex;
            checkEditData2.ToolClickHandler += CopyCurrentStory;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, ConstructionalParts.BuildingToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData2,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditBuilding.ToString());
            //mouse handler for move story
            checkEditData2 = new ToolsData(ResourceHelper.GetGuid("MoveStory"));
            checkEditData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkEditData2.ToolName = Resources.Strings.strMoveStory;
            checkEditData2.ToolTipText = checkEditData2.ToolName;
            checkEditData2.ToolImageIndex = ConstructionalParts.BuildingMoveStoryIconIndex;
            // MoveCurrentStory is the last handler registered in the building group.
            checkEditData2.ToolClickHandler += MoveCurrentStory;

            plugInHost.ModificationToolbarAddTool(Resources.Strings.strEditBuildingToolName, ConstructionalParts.BuildingToolImageIndex,
                                                    ConstructionalParts.m_images, checkEditData2,
                                                    ApplicationRibbonTabs.Edit, EditRibbonGroups.GroupEditBuilding.ToString());
            #endregion

            #region Register floor base properties to Rooms properties dialog
            // Floor properties are registered here, with the layout variant keyed only by
            // BaseFloor.
            plugInHost.RegisterBasePropertiesObject(new BaseFloorProperties());
            plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseFloor)));
            # endregion

            #region Register handrail tools - Foundation tools Reuse
            //Category Tool data
            CategoryToolsData checkCategoryData1 = new CategoryToolsData(ResourceHelper.GetGuid("ConstructionalPartsHR"));
            // The handrail gets a second CategoryToolsData, owned by this plugin with the same
            // image list and the same category name as the main category, but placed on another
            // ribbon tab.
            checkCategoryData1.CategoryPlugIn = this;
            checkCategoryData1.CategoryAndToolsImageList = ConstructionalParts.m_images;
            checkCategoryData1.CategoryImageIndex = ConstructionalParts.BuildingImageIndex;
            checkCategoryData1.CategoryName = Resources.Strings.CategoryName;
            // The tooltip is taken from the main category's name, which is the same resource
            // string as this category's own name.
            checkCategoryData1.CategoryToolTipText = tCategoryData.CategoryName;
            checkCategoryData1.CategoryTools = new ToolsDataList();

            // The railing tool goes straight into the category as a SubTool with its own element
            // binding and a how-tool list built with the argument 3, though two entries are added.
            ToolsData checkCategoryData2 = new ToolsData(ResourceHelper.GetGuid("ToolHandRail"));
            checkCategoryData2.ToolType = ToolsData.TypeOfTool.SubTool;
            checkCategoryData2.ToolName = Resources.Strings.strToolHandrail;
            checkCategoryData2.ToolTipText = checkCategoryData2.ToolName;
            checkCategoryData2.ToolImageIndex = ConstructionalParts.ToolHandrailToolImageIndex;
            checkCategoryData2.SubOrHowTools = new ToolsDataList(3);
            // BaseRailing with variant 0 pairs with the BaseRailingProperties registration that
            // closes this section.
            checkCategoryData2.AttachToBaseObjectType(typeof(BaseRailing), 0);
            checkCategoryData1.CategoryTools.Add(checkCategoryData2);

            //next Tool Subtool
            ToolsData checkToolData3 = new ToolsData(ResourceHelper.GetGuid("HandrailToolPolyLines"));
            checkToolData3.ToolType = ToolsData.TypeOfTool.SubTool;
            checkToolData3.ToolName = Resources.Strings.strHowPolyline;
            checkToolData3.ToolTipText = checkToolData3.ToolName;
            checkToolData3.ToolImageIndex = ConstructionalParts.ToolHandrailHowFreeImageIndex;
            // The polyline how tool starts through StartRailingTool.
            checkToolData3.ToolClickHandler += StartRailingTool;
            checkCategoryData2.SubOrHowTools.Add(checkToolData3);

            //another Horizontal plane how class
            ToolsData checkToolData4 = new ToolsData(ResourceHelper.GetGuid("HandRailToolPolygon"));
            checkToolData4.ToolType = ToolsData.TypeOfTool.SubTool;
            checkToolData4.ToolName = Resources.Strings.strChooseHorizontalPlane;
            checkToolData4.ToolTipText = checkToolData4.ToolName;
            // The plane-based railing how tool uses the door image and starts through
            // StartRailingToolWithPlane.
            checkToolData4.ToolImageIndex = ConstructionalParts.DoorImageIndex;
            checkToolData4.ToolClickHandler += StartRailingToolWithPlane;
            checkCategoryData2.SubOrHowTools.Add(checkToolData4);

            // Railing properties are built with BaseRailing as type and true as second argument.
            plugInHost.RegisterBasePropertiesObject(new BaseRailingProperties(typeof(BaseRailing), true));
            #endregion
            #region Register category for ribbon bar,Handrail,Add tools
            //First we create the main tab for the tools in the ribbon bar
            plugInHost.CategoryAddTools(tCategoryData, ApplicationRibbonTabs.Building, BuildingRibbonGroups.GroupBuilding.ToString());
            //Create ribbon group for handrail
            RibbonGroupData checkRibbonGroupData = new RibbonGroupData(Resources.Strings.strHandrail);
            // The ribbon group is created with the handrail string as both its key and GroupText,
            // added to the Structures tab, and then that same GroupText names the target group for
            // the handrail tools, so the strings must match.
            checkRibbonGroupData.GroupText = Resources.Strings.strHandrail;
            // The main category was handed to the host just before this, on the Building tab, so
            // every entry added to tCategoryData.CategoryTools above is registered by that one
            // call.
            plugInHost.RibbonTabAddGroup(ApplicationRibbonTabs.Structures.ToString(), checkRibbonGroupData, ConstructionalParts.m_images);
            //Add Handrail tools to the ribbon bar
            plugInHost.CategoryAddTools(checkCategoryData1, ApplicationRibbonTabs.Structures, checkRibbonGroupData.GroupText);

            #endregion

            #region DivideRoomWall handling
            //DivideWall tool handling
            BaseProperties.AddingDialogPages += new AddDialogPagesEventHandler(this.AddDialogPages);
            // These handlers are subscribed through the type names, so they are static events;
            // each Initialize call adds another subscription and keeps this plugin instance
            // reachable from them.
            BaseLayoutProperties.TransferingLayout += new EventHandler(this.OnTransferWallLayoutRequested);
            // Together with the dialog page hook, these route layout transfer and 2D
            // representation requests from the properties objects to this plugin.
            BaseLayoutProperties.Editing2DRep += new EventHandler(this.ConstructionalParts_Editing2DRep);
            #endregion

            #region Set open close tool type
            // Window and door opening categories are tied to their specialized placement tools
            // here, since they have no sub tool in the category tree.
            IFileTypeCategory tmpFileType;

            // A lookup that returns null leaves that category unmapped, so a missing IO category
            // skips its tool type silently.
            tmpFileType = IOManager.IOCategories[AECCategoryType.WindowOpening];
            if (tmpFileType != null)
            {
                // The indexer assignment sets the mapping for this category to WindowTool.
                ToolPlaceObject.SpecializedToolTypes[tmpFileType] = typeof(WindowTool);
            }

            tmpFileType = IOManager.IOCategories[AECCategoryType.DoorOpening];
            if (tmpFileType != null)
            {
                ToolPlaceObject.SpecializedToolTypes[tmpFileType] = typeof(DoorTool);
            }

            // The window construction category is mapped last, to WindowConstructionTool; after
            // this the wall, ceiling polygon and hole polygon tools are registered as options
            // control tools and the paste handler is hooked.
            tmpFileType = IOManager.IOCategories[AECCategoryType.WindowOpeningConstruction];
            if (tmpFileType != null)
            {
                ToolPlaceObject.SpecializedToolTypes[tmpFileType] = typeof(WindowConstructionTool);
            }
            #endregion

            #region Intelliedit Tool

            //Wall tool
            Torvolio.CyCore.Application.RegisterOptionsControlTool(typeof(Torvolio.PlugIns.ConstructionalParts.Wall.WallTool),
                                                               Resources.Strings.strWallToolDescription);

            #endregion
            #region Intelliedit Tool
            //now register Ceiling tool
            Torvolio.CyCore.Application.RegisterOptionsControlTool(typeof(Torvolio.PlugIns.ConstructionalParts.Ceiling.CeilingToolPolygon),
                                                              Resources.Strings.strCeilingToolDescription);

            //and the Hole Tool
            Torvolio.CyCore.Application.RegisterOptionsControlTool(typeof(Torvolio.PlugIns.ConstructionalParts.Openings.HoleToolPolygon),
                                                              Resources.Strings.strHoleToolPolygonDescription);

            #endregion
            //register the paste handler
            Document.PasteCopiedObject += new Document.DocumentDifferentPasteEventHandler(this.OnPasteCopiedObject);
        }
        #endregion IPlugIn Members
    }
}
