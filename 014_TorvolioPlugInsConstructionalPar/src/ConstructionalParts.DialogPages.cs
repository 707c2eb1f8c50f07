/*
 * Builds the property pages of a dialog from the runtime type of the dialog data handed to the
 * plug-in's static OnAddDialogPages handler. A facade grid test runs first on its own. After it,
 * one long if/else-if cascade of type tests picks at most one element kind, with layout data split
 * off at the top and handled at the very end. Each match creates one or two pages, binds them to
 * the same data object through SetDataReference, loads a 16 tree icon and a 32 list icon, and
 * attaches them under e.ParentPageNode or, without one, at the top of e.PageContainer. Data of an
 * unmatched type gets no page.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Ceiling;
using Torvolio.CaltaRa.Elements.Chimney;
using Torvolio.CaltaRa.Elements.Floor;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CaltaRa.Elements.Support;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Measurement;
using Torvolio.CyGUI.Base;
using Torvolio.CyPlugIn;
using Torvolio.PlugIns.ConstructionalParts.Bearer;
using Torvolio.PlugIns.ConstructionalParts.Ceiling;
using Torvolio.PlugIns.ConstructionalParts.Chimney;
using Torvolio.PlugIns.ConstructionalParts.Floor;
using Torvolio.PlugIns.ConstructionalParts.Foundation;
using Torvolio.PlugIns.ConstructionalParts.Grids;
using Torvolio.PlugIns.ConstructionalParts.Layer;
using Torvolio.PlugIns.ConstructionalParts.Measurement;
using Torvolio.PlugIns.ConstructionalParts.OpeningConstruction;
using Torvolio.PlugIns.ConstructionalParts.Openings;
using Torvolio.PlugIns.ConstructionalParts.Railings;
using Torvolio.PlugIns.ConstructionalParts.Support;
using Torvolio.PlugIns.ConstructionalParts.Wall;
using Torvolio.PlugIns.ConstructionalParts.Wall.FacadeGrid;

namespace Torvolio.PlugIns.ConstructionalParts
{
    #region ConstructionalParts
    /// <summary>
    /// Implements the Constructional Parts plug-in
    /// </summary>
    public partial class ConstructionalParts : IPlugIn
    {
        #region Static PlugIn Methods
        /// <summary>
        /// Handles the add-dialog-pages event for one piece of dialog data. The data is only probed
        /// with is and as, never cast blindly before a type test. Null data therefore passes the
        /// layout test of the inner block, fails every as cast and the final MeasureMultiProperties
        /// test, and adds nothing. The handler keeps no fields and no state between calls; pages
        /// are created anew on every call.
        /// </summary>
        private static void OnAddDialogPages(object dialogData, AddDialogPagesEventArgs e)
        {
            // The facade grid's properties (of the facade grid, of the facade wall tool and of a facade
            // wall) get the facade grid page; in a dialog it edits the dialog's copy, which OK applies.
            var facadeWallGridProperties = dialogData as Torvolio.CaltaRa.Elements.Wall.FacadeGrid.FacadeWallGridProperties;
            // This test is not part of the cascade below. After the grid page is added, control
            // still goes on into the following block and runs every remaining type test against
            // the same object, so a type that also passed one of them could get a second page from
            // there.
            if (facadeWallGridProperties != null)
            {
                // The page is built with its parameterless constructor and configured step by step
                // below, in the same create, bind, set icons, attach order that every later branch
                // uses.
                var facadeWallGridPropertiesPage = new FacadeWallGridPropertiesPage();
                // SetDataReference receives the properties object already cast by the as test
                // above, not the raw dialogData, so the page is bound to the facade grid data
                // type.
                facadeWallGridPropertiesPage.SetDataReference(facadeWallGridProperties);
                // The facade grid page has no icons of its own here; it reuses the wall resources,
                // the 16 one for the tree and the 32 one for the list.
                facadeWallGridPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgWall16");
                facadeWallGridPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgWall32");
                // Placement rule repeated in nearly every branch: with a parent page node the new
                // page becomes one of its child nodes; with none it is added at the top level of
                // the page container. The single exception is the railing branch near the end.
                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(facadeWallGridPropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(facadeWallGridPropertiesPage);
            }
            {
                // Layout data is split off before any element test, so none of the element
                // branches can ever receive it. The if and its final else-if are exclusive:
                // non-layout data walks the long element cascade, while layout data goes only to
                // the layout branch at the end, where it may still get no page.
                if (!(dialogData is BaseLayoutProperties))
                {
                    // Strip foundations are tested first and before the general
                    // BaseFoundationProperties test further down. In an else-if cascade the first
                    // successful as cast wins, so any object passing both tests would get only the
                    // strip foundation page and never reach the general foundation page.
                    var baseStripFoundationProperties = dialogData as BaseStripFoundationProperties;
                    if (baseStripFoundationProperties != null)
                    {
                        // Built with its parameterless constructor and bound to the strip
                        // foundation data object as cast above.
                        StripFoundationPropertiesPage stripFoundationPage = new StripFoundationPropertiesPage();
                        stripFoundationPage.SetDataReference(baseStripFoundationProperties);
                        // The strip foundation page uses the wall icons, not the strip foundation
                        // icons that the general foundation page loads further down.
                        stripFoundationPage.TreeImage = ResourceHelper.LoadBitmap("imgWall16");
                        stripFoundationPage.ListImage = ResourceHelper.LoadBitmap("imgWall32");
                        // With a parent node the page nests under it; otherwise it lands at the
                        // top level of the container.
                        if (e.ParentPageNode != null)
                        {
                            e.ParentPageNode.PageNodes.Add(stripFoundationPage);
                        }
                        else
                        {
                            e.PageContainer.PageNodes.Add(stripFoundationPage);
                        }
                    }
                    else
                    {
                        // Wall data branches on its parent element and on its wall type. The three
                        // cases below are tested in order, and the first one that holds decides
                        // which page, if any, is added.
                        var baseWallProperties = dialogData as BaseWallProperties;
                        if (baseWallProperties != null)
                        {
                            // Only a second name for the same object; both variables refer to one
                            // properties instance.
                            var baseWallProperties2 = baseWallProperties;
                            // The normal wall pages apply only when the parent is not a FacadeWall
                            // and WallType, read as an integer, lies in the inclusive range 0 to
                            // 6. Example: an enum value of 3 with a non-facade parent passes; a
                            // value of 7 or -1 fails and drops to the parent tests below. Because
                            // this test runs first, wall data of a BaseBearer whose type is within
                            // 0 to 6 gets a wall page here, not the bearer page.
                            if (!(baseWallProperties2.Parent is FacadeWall) && (int)baseWallProperties2.WallType >= 0 && (int)baseWallProperties2.WallType <= 6)
                            {
                                // Inside the accepted range, DivideRoomWall is the only wall type
                                // with a dedicated page; every other type in the range shares
                                // WallPropertiesPage.
                                if (baseWallProperties2.WallType == WallType.DivideRoomWall)
                                {
                                    // The dedicated page is bound to the same BaseWallProperties
                                    // instance and uses the general wall icons.
                                    var dormerWallPropertyPage = new DivideRoomWallPropertyPage();
                                    dormerWallPropertyPage.SetDataReference(baseWallProperties2);
                                    dormerWallPropertyPage.TreeImage = ResourceHelper.LoadBitmap("imgWall16");
                                    dormerWallPropertyPage.ListImage = ResourceHelper.LoadBitmap("imgWall32");
                                    // Attached like the others, under the parent node when there
                                    // is one.
                                    if (e.ParentPageNode != null)
                                    {
                                        e.ParentPageNode.PageNodes.Add(dormerWallPropertyPage);
                                    }
                                    else
                                    {
                                        e.PageContainer.PageNodes.Add(dormerWallPropertyPage);
                                    }
                                }
                                else
                                {
                                    // Built with a true constructor argument, as are the opening,
                                    // window, sill, window construction, grid row, grid column and
                                    // layout pages; many other pages here use a parameterless
                                    // constructor, and the railing page is the only one given
                                    // false.
                                    var wallPropertiesPage = new WallPropertiesPage(true);
                                    wallPropertiesPage.SetDataReference(baseWallProperties2);
                                    wallPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgWall16");
                                    wallPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgWall32");
                                    // Same placement rule as the other wall branch.
                                    if (e.ParentPageNode != null)
                                    {
                                        e.ParentPageNode.PageNodes.Add(wallPropertiesPage);
                                    }
                                    else
                                    {
                                        e.PageContainer.PageNodes.Add(wallPropertiesPage);
                                    }
                                }
                            }
                            else if (baseWallProperties2.Parent is FacadeWall)
                            {
                                // The facade wall's page comes with its grid properties (above).
                            }
                            else if (baseWallProperties2.Parent is BaseBearer)
                            {
                                // Reached only when the parent is a BaseBearer and the first test
                                // failed, which for a non-facade parent means the WallType lies
                                // outside 0 to 6. Wall data matching none of the three cases, such
                                // as an out-of-range type with a parent of some other kind, gets
                                // no page; the outer else does not run either, because the cast to
                                // BaseWallProperties already succeeded.
                                var bearerPropertiesPage = new BearerPropertiesPage();
                                bearerPropertiesPage.SetDataReference(baseWallProperties2);
                                // The bearer page also uses the wall icons.
                                bearerPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgWall16");
                                bearerPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgWall32");
                                // Attached under the parent node when one is supplied, otherwise
                                // at top level.
                                if (e.ParentPageNode != null)
                                {
                                    e.ParentPageNode.PageNodes.Add(bearerPropertiesPage);
                                }
                                else
                                {
                                    e.PageContainer.PageNodes.Add(bearerPropertiesPage);
                                }
                            }
                        }
                        else
                        {
                            // Support data is tested only after strip foundation and wall data
                            // have failed their casts.
                            var supportProperties = dialogData as BaseSupportProperties;
                            if (supportProperties != null)
                            {
                                BaseSupportProperties baseSupportProperties = supportProperties;
                                // Created before the icon choice below, so the page exists and is
                                // bound before either icon pair is set.
                                var supportPropertyPage = new SupportPropertyPage();
                                supportPropertyPage.SetDataReference(baseSupportProperties);
                                // Only SupportType.Rect selects the rectangle icons; every other
                                // SupportType value falls to the ellipse icons. The choice affects
                                // only the images, since the same page type is used either way.
                                if (baseSupportProperties.SupportType == SupportType.Rect)
                                {
                                    supportPropertyPage.TreeImage = ResourceHelper.LoadBitmap("imgSupportRect16");
                                    supportPropertyPage.ListImage = ResourceHelper.LoadBitmap("imgSupportRect32");
                                }
                                else
                                {
                                    supportPropertyPage.TreeImage = ResourceHelper.LoadBitmap("imgSupportEllipse16");
                                    supportPropertyPage.ListImage = ResourceHelper.LoadBitmap("imgSupportEllipse32");
                                }
                                // Placement follows the shared rule regardless of which icon pair
                                // was chosen.
                                if (e.ParentPageNode != null)
                                {
                                    e.ParentPageNode.PageNodes.Add(supportPropertyPage);
                                }
                                else
                                {
                                    e.PageContainer.PageNodes.Add(supportPropertyPage);
                                }
                            }
                            else
                            {
                                // Chimney data reaches this test only when it is none of the kinds
                                // tested above.
                                var baseChimneyProperties = dialogData as BaseChimneyProperties;
                                if (baseChimneyProperties != null)
                                {
                                    var chimneyPropertiesPage = new ChimneyPropertiesPage();
                                    chimneyPropertiesPage.SetDataReference(baseChimneyProperties);
                                    // The chimney page gets its own chimney icon pair.
                                    chimneyPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgChimney16");
                                    chimneyPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgChimney32");
                                    // Nested under the parent node when one is given.
                                    if (e.ParentPageNode != null)
                                    {
                                        e.ParentPageNode.PageNodes.Add(chimneyPropertiesPage);
                                    }
                                    else
                                    {
                                        e.PageContainer.PageNodes.Add(chimneyPropertiesPage);
                                    }
                                }
                                else
                                {
                                    // Ceiling data is tested after chimneys and before
                                    // foundations.
                                    var baseCeilingProperties = dialogData as BaseCeilingProperties;
                                    if (baseCeilingProperties != null)
                                    {
                                        var ceilingPropertiesPage = new CeilingPropertiesPage();
                                        ceilingPropertiesPage.SetDataReference(baseCeilingProperties);
                                        // This branch sets the list image before the tree image;
                                        // each is a separate resource load with its own name.
                                        ceilingPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseCeiling32");
                                        ceilingPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseCeiling16");
                                        // Nested under the parent node when present, otherwise
                                        // added at the top level.
                                        if (e.ParentPageNode != null)
                                        {
                                            e.ParentPageNode.PageNodes.Add(ceilingPropertiesPage);
                                        }
                                        else
                                        {
                                            e.PageContainer.PageNodes.Add(ceilingPropertiesPage);
                                        }
                                    }
                                    else
                                    {
                                        // Data that is a BaseStripFoundationProperties never
                                        // reaches this test, because the first branch of the
                                        // cascade has already taken it.
                                        var baseFoundationProperties = dialogData as BaseFoundationProperties;
                                        if (baseFoundationProperties != null)
                                        {
                                            var foundationPropertiesPage = new FoundationPropertiesPage();
                                            foundationPropertiesPage.SetDataReference(baseFoundationProperties);
                                            // The general foundation page uses the strip
                                            // foundation icon resources.
                                            foundationPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgStripFoundation32");
                                            foundationPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgStripFoundation16");
                                            // This is the only branch that sets the page Text,
                                            // taking it from the foundation data's GetTypeName, so
                                            // the title comes from the data object rather than
                                            // from the page class.
                                            foundationPropertiesPage.Text = baseFoundationProperties.GetTypeName();
                                            // Placement follows the shared parent-or-container
                                            // rule.
                                            if (e.ParentPageNode != null)
                                            {
                                                e.ParentPageNode.PageNodes.Add(foundationPropertiesPage);
                                            }
                                            else
                                            {
                                                e.PageContainer.PageNodes.Add(foundationPropertiesPage);
                                            }
                                        }
                                        else
                                        {
                                            // Generic opening data is tested before windows,
                                            // doors, holes and cut-outs. An object that was both a
                                            // BaseOpeningProperties and one of those later types
                                            // would get only this page, since the cascade stops at
                                            // the first match.
                                            var baseOpeningProperties = dialogData as BaseOpeningProperties;
                                            if (baseOpeningProperties != null)
                                            {
                                                // Built with the true argument and bound to the
                                                // opening data.
                                                OpeningPropertiesPage openingPropertiesPage = new OpeningPropertiesPage(true);
                                                openingPropertiesPage.SetDataReference(baseOpeningProperties);
                                                openingPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseOpening32");
                                                openingPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseOpening16");
                                                // Nested under the parent node when one is supplied.
                                                if (e.ParentPageNode != null)
                                                {
                                                    e.ParentPageNode.PageNodes.Add(openingPropertiesPage);
                                                }
                                                else
                                                {
                                                    e.PageContainer.PageNodes.Add(openingPropertiesPage);
                                                }
                                            }
                                            else
                                            {
                                                // Window data gets two pages bound to the same
                                                // object: the window properties page and an
                                                // OpeningObjectPage. Both are built with true and
                                                // both use the window icons.
                                                var baseWindowProperties = dialogData as BaseWindowProperties;
                                                if (baseWindowProperties != null)
                                                {
                                                    WindowPropertiesPage windowPropertiesPage = new WindowPropertiesPage(true);
                                                    windowPropertiesPage.SetDataReference(baseWindowProperties);
                                                    windowPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseWindow32");
                                                    windowPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseWindow16");
                                                    // The second page receives the same
                                                    // BaseWindowProperties instance, so both pages read
                                                    // and write one data object.
                                                    OpeningObjectPage openingObjectPage = new OpeningObjectPage(true);
                                                    openingObjectPage.SetDataReference(baseWindowProperties);
                                                    openingObjectPage.ListImage = ResourceHelper.LoadBitmap("imgBaseWindow32");
                                                    openingObjectPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseWindow16");
                                                    // Both pages go into the same collection, the
                                                    // properties page added first and the object page
                                                    // right after it.
                                                    if (e.ParentPageNode != null)
                                                    {
                                                        e.ParentPageNode.PageNodes.Add(windowPropertiesPage);
                                                        e.ParentPageNode.PageNodes.Add(openingObjectPage);
                                                    }
                                                    else
                                                    {
                                                        e.PageContainer.PageNodes.Add(windowPropertiesPage);
                                                        e.PageContainer.PageNodes.Add(openingObjectPage);
                                                    }
                                                }
                                                else
                                                {
                                                    // Window representation data gets a top view page
                                                    // and a section page, both bound to one
                                                    // WindowRepresentationProperties object and both
                                                    // built with true.
                                                    var windowRepresentationProperties = dialogData as WindowRepresentationProperties;
                                                    if (windowRepresentationProperties != null)
                                                    {
                                                        WindowRepTopViewPage windowRepTopViewPage = new WindowRepTopViewPage(true);
                                                        windowRepTopViewPage.SetDataReference(windowRepresentationProperties);
                                                        // Each representation page has its own icon pair:
                                                        // top view icons for the first page, section icons
                                                        // for the second.
                                                        windowRepTopViewPage.ListImage = ResourceHelper.LoadBitmap("imgWindowRepTopView32");
                                                        windowRepTopViewPage.TreeImage = ResourceHelper.LoadBitmap("imgWindowRepTopView16");
                                                        WindowRepSectionPage windowRepSectionPage = new WindowRepSectionPage(true);
                                                        windowRepSectionPage.SetDataReference(windowRepresentationProperties);
                                                        windowRepSectionPage.ListImage = ResourceHelper.LoadBitmap("imgWindowRepSection32");
                                                        windowRepSectionPage.TreeImage = ResourceHelper.LoadBitmap("imgWindowRepSection16");
                                                        // Added as a pair, top view first, under the parent
                                                        // node or the container.
                                                        if (e.ParentPageNode != null)
                                                        {
                                                            e.ParentPageNode.PageNodes.Add(windowRepTopViewPage);
                                                            e.ParentPageNode.PageNodes.Add(windowRepSectionPage);
                                                        }
                                                        else
                                                        {
                                                            e.PageContainer.PageNodes.Add(windowRepTopViewPage);
                                                            e.PageContainer.PageNodes.Add(windowRepSectionPage);
                                                        }
                                                    }
                                                    else
                                                    {
                                                        // Sill data is tested after window representation
                                                        // data.
                                                        var sillProperties = dialogData as SillProperties;
                                                        if (sillProperties != null)
                                                        {
                                                            // Built with true and bound to the sill data.
                                                            SillPropertiesPage sillPropertiesPage = new SillPropertiesPage(true);
                                                            sillPropertiesPage.SetDataReference(sillProperties);
                                                            sillPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgSill32");
                                                            sillPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgSill16");
                                                            // Nested under the parent node when present.
                                                            if (e.ParentPageNode != null)
                                                            {
                                                                e.ParentPageNode.PageNodes.Add(sillPropertiesPage);
                                                            }
                                                            else
                                                            {
                                                                e.PageContainer.PageNodes.Add(sillPropertiesPage);
                                                            }
                                                        }
                                                        else
                                                        {
                                                            // Additional opening elements get a single page,
                                                            // built with its parameterless constructor.
                                                            var additionalElementsProperties = dialogData as AdditionalElementsProperties;
                                                            if (additionalElementsProperties != null)
                                                            {
                                                                AdditionalOpeningElementsPage additionalOpeningElementsPage = new AdditionalOpeningElementsPage();
                                                                additionalOpeningElementsPage.SetDataReference(additionalElementsProperties);
                                                                // This page uses the shutter icon resources.
                                                                additionalOpeningElementsPage.ListImage = ResourceHelper.LoadBitmap("imgShutter32");
                                                                additionalOpeningElementsPage.TreeImage = ResourceHelper.LoadBitmap("imgShutter16");
                                                                // Follows the shared placement rule.
                                                                if (e.ParentPageNode != null)
                                                                {
                                                                    e.ParentPageNode.PageNodes.Add(additionalOpeningElementsPage);
                                                                }
                                                                else
                                                                {
                                                                    e.PageContainer.PageNodes.Add(additionalOpeningElementsPage);
                                                                }
                                                            }
                                                            else
                                                            {
                                                                // Window construction data is tested after
                                                                // additional elements and before doors.
                                                                var windowConstructionProperties = dialogData as WindowConstructionProperties;
                                                                if (windowConstructionProperties != null)
                                                                {
                                                                    WindowConstructionPropertiesPage windowConstructionPropertiesPage = new WindowConstructionPropertiesPage(true);
                                                                    windowConstructionPropertiesPage.SetDataReference(windowConstructionProperties);
                                                                    // The window construction page shares the window
                                                                    // icons with the window properties page.
                                                                    windowConstructionPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseWindow32");
                                                                    windowConstructionPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseWindow16");
                                                                    // Nested under the parent node when one is given.
                                                                    if (e.ParentPageNode != null)
                                                                    {
                                                                        e.ParentPageNode.PageNodes.Add(windowConstructionPropertiesPage);
                                                                    }
                                                                    else
                                                                    {
                                                                        e.PageContainer.PageNodes.Add(windowConstructionPropertiesPage);
                                                                    }
                                                                }
                                                                else
                                                                {
                                                                    // Door data gets the same two-page pairing as
                                                                    // windows: a door properties page and an
                                                                    // OpeningObjectPage, both bound to the one door data
                                                                    // object and both showing the door icons.
                                                                    var baseDoorProperties = dialogData as BaseDoorProperties;
                                                                    if (baseDoorProperties != null)
                                                                    {
                                                                        DoorPropertiesPage doorPropertiesPage = new DoorPropertiesPage();
                                                                        doorPropertiesPage.SetDataReference(baseDoorProperties);
                                                                        doorPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseDoor32");
                                                                        doorPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseDoor16");
                                                                        // Unlike the window branch, this OpeningObjectPage
                                                                        // is built with the parameterless constructor rather
                                                                        // than with true.
                                                                        OpeningObjectPage openingObjectPage2 = new OpeningObjectPage();
                                                                        openingObjectPage2.SetDataReference(baseDoorProperties);
                                                                        openingObjectPage2.ListImage = ResourceHelper.LoadBitmap("imgBaseDoor32");
                                                                        openingObjectPage2.TreeImage = ResourceHelper.LoadBitmap("imgBaseDoor16");
                                                                        // The door properties page is added first, then the
                                                                        // object page, into the same collection.
                                                                        if (e.ParentPageNode != null)
                                                                        {
                                                                            e.ParentPageNode.PageNodes.Add(doorPropertiesPage);
                                                                            e.ParentPageNode.PageNodes.Add(openingObjectPage2);
                                                                        }
                                                                        else
                                                                        {
                                                                            e.PageContainer.PageNodes.Add(doorPropertiesPage);
                                                                            e.PageContainer.PageNodes.Add(openingObjectPage2);
                                                                        }
                                                                    }
                                                                    else
                                                                    {
                                                                        // Door representation data gets a top view page
                                                                        // built with true and a section page built with the
                                                                        // parameterless constructor, both bound to the same
                                                                        // object.
                                                                        var doorRepresentationProperties = dialogData as DoorRepresentationProperties;
                                                                        if (doorRepresentationProperties != null)
                                                                        {
                                                                            DoorRepTopViewPage doorRepTopViewPage = new DoorRepTopViewPage(true);
                                                                            doorRepTopViewPage.SetDataReference(doorRepresentationProperties);
                                                                            doorRepTopViewPage.ListImage = ResourceHelper.LoadBitmap("imgDoorRepTopView32");
                                                                            doorRepTopViewPage.TreeImage = ResourceHelper.LoadBitmap("imgDoorRepTopView16");
                                                                            DoorRepSectionPage doorRepSectionPage = new DoorRepSectionPage();
                                                                            doorRepSectionPage.SetDataReference(doorRepresentationProperties);
                                                                            // The door section page loads the window
                                                                            // representation section icon resources rather than
                                                                            // door-specific ones.
                                                                            doorRepSectionPage.ListImage = ResourceHelper.LoadBitmap("imgWindowRepSection32");
                                                                            doorRepSectionPage.TreeImage = ResourceHelper.LoadBitmap("imgWindowRepSection16");
                                                                            // Added as a pair, top view first.
                                                                            if (e.ParentPageNode != null)
                                                                            {
                                                                                e.ParentPageNode.PageNodes.Add(doorRepTopViewPage);
                                                                                e.ParentPageNode.PageNodes.Add(doorRepSectionPage);
                                                                            }
                                                                            else
                                                                            {
                                                                                e.PageContainer.PageNodes.Add(doorRepTopViewPage);
                                                                                e.PageContainer.PageNodes.Add(doorRepSectionPage);
                                                                            }
                                                                        }
                                                                        else
                                                                        {
                                                                            // Hole data gets one properties page, built with its
                                                                            // parameterless constructor.
                                                                            var baseHoleProperties = dialogData as BaseHoleProperties;
                                                                            if (baseHoleProperties != null)
                                                                            {
                                                                                HolePropertiesPage holePropertiesPage = new HolePropertiesPage();
                                                                                holePropertiesPage.SetDataReference(baseHoleProperties);
                                                                                // Hole icon pair for the list and the tree.
                                                                                holePropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseHole32");
                                                                                holePropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseHole16");
                                                                                // Nested under the parent node when present.
                                                                                if (e.ParentPageNode != null)
                                                                                {
                                                                                    e.ParentPageNode.PageNodes.Add(holePropertiesPage);
                                                                                }
                                                                                else
                                                                                {
                                                                                    e.PageContainer.PageNodes.Add(holePropertiesPage);
                                                                                }
                                                                            }
                                                                            else
                                                                            {
                                                                                // Hole representation data gets only a top view
                                                                                // page; no section page is added for holes.
                                                                                var holeRepresentationProperties = dialogData as HoleRepresentationProperties;
                                                                                if (holeRepresentationProperties != null)
                                                                                {
                                                                                    HoleRepTopViewPage holeRepTopViewPage = new HoleRepTopViewPage();
                                                                                    holeRepTopViewPage.SetDataReference(holeRepresentationProperties);
                                                                                    holeRepTopViewPage.ListImage = ResourceHelper.LoadBitmap("imgHoleRepTopView32");
                                                                                    holeRepTopViewPage.TreeImage = ResourceHelper.LoadBitmap("imgHoleRepTopView16");
                                                                                    // Follows the shared placement rule.
                                                                                    if (e.ParentPageNode != null)
                                                                                    {
                                                                                        e.ParentPageNode.PageNodes.Add(holeRepTopViewPage);
                                                                                    }
                                                                                    else
                                                                                    {
                                                                                        e.PageContainer.PageNodes.Add(holeRepTopViewPage);
                                                                                    }
                                                                                }
                                                                                else
                                                                                {
                                                                                    // Cut-out data gets one properties page, built with
                                                                                    // its parameterless constructor.
                                                                                    var baseCutOutProperties = dialogData as BaseCutOutProperties;
                                                                                    if (baseCutOutProperties != null)
                                                                                    {
                                                                                        CutOutPropertiesPage cutOutPropertiesPage = new CutOutPropertiesPage();
                                                                                        cutOutPropertiesPage.SetDataReference(baseCutOutProperties);
                                                                                        // Cut-out icon pair for the list and the tree.
                                                                                        cutOutPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseCutOut32");
                                                                                        cutOutPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseCutOut16");
                                                                                        if (e.ParentPageNode != null)
                                                                                        {
                                                                                            e.ParentPageNode.PageNodes.Add(cutOutPropertiesPage);
                                                                                        }
                                                                                        else
                                                                                        {
                                                                                            e.PageContainer.PageNodes.Add(cutOutPropertiesPage);
                                                                                        }
                                                                                    }
                                                                                    else
                                                                                    {
                                                                                        // Cut-out representation data, like hole
                                                                                        // representation data, gets only a top view page.
                                                                                        var cutOutRepresentationProperties = dialogData as CutOutRepresentationProperties;
                                                                                        if (cutOutRepresentationProperties != null)
                                                                                        {
                                                                                            CutOutRepTopViewPage cutOutRepTopViewPage = new CutOutRepTopViewPage();
                                                                                            cutOutRepTopViewPage.SetDataReference(cutOutRepresentationProperties);
                                                                                            cutOutRepTopViewPage.ListImage = ResourceHelper.LoadBitmap("imgCutOutRepTopView32");
                                                                                            cutOutRepTopViewPage.TreeImage = ResourceHelper.LoadBitmap("imgCutOutRepTopView16");
                                                                                            // Nested under the parent node when one is given.
                                                                                            if (e.ParentPageNode != null)
                                                                                            {
                                                                                                e.ParentPageNode.PageNodes.Add(cutOutRepTopViewPage);
                                                                                            }
                                                                                            else
                                                                                            {
                                                                                                e.PageContainer.PageNodes.Add(cutOutRepTopViewPage);
                                                                                            }
                                                                                        }
                                                                                        else
                                                                                        {
                                                                                            // Floor data is tested after all opening-related
                                                                                            // kinds.
                                                                                            var baseFloorProperties = dialogData as BaseFloorProperties;
                                                                                            if (baseFloorProperties != null)
                                                                                            {
                                                                                                var floorPropertiesPage = new FloorPropertiesPage();
                                                                                                floorPropertiesPage.SetDataReference(baseFloorProperties);
                                                                                                // Only the list image is set in this branch; the
                                                                                                // tree image stays as the page itself leaves it.
                                                                                                floorPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgFloor32");
                                                                                                // Follows the shared placement rule.
                                                                                                if (e.ParentPageNode != null)
                                                                                                {
                                                                                                    e.ParentPageNode.PageNodes.Add(floorPropertiesPage);
                                                                                                }
                                                                                                else
                                                                                                {
                                                                                                    e.PageContainer.PageNodes.Add(floorPropertiesPage);
                                                                                                }
                                                                                            }
                                                                                            else
                                                                                            {
                                                                                                // Grid row data gets one page built with true.
                                                                                                var baseGridRowElementProperties = dialogData as BaseGridRowElementProperties;
                                                                                                if (baseGridRowElementProperties != null)
                                                                                                {
                                                                                                    GridRowElementPropertiesPage gridRowElementPropertiesPage = new GridRowElementPropertiesPage(true);
                                                                                                    gridRowElementPropertiesPage.SetDataReference(baseGridRowElementProperties);
                                                                                                    // Both the list and the tree image load the same 32
                                                                                                    // grid row resource.
                                                                                                    gridRowElementPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgGridRow32");
                                                                                                    gridRowElementPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgGridRow32");
                                                                                                    // Nested under the parent node when present.
                                                                                                    if (e.ParentPageNode != null)
                                                                                                    {
                                                                                                        e.ParentPageNode.PageNodes.Add(gridRowElementPropertiesPage);
                                                                                                    }
                                                                                                    else
                                                                                                    {
                                                                                                        e.PageContainer.PageNodes.Add(gridRowElementPropertiesPage);
                                                                                                    }
                                                                                                }
                                                                                                else
                                                                                                {
                                                                                                    // Grid column data mirrors the grid row branch: a
                                                                                                    // page built with true and the 32 grid column
                                                                                                    // resource for both images.
                                                                                                    var baseGridColumnElementProperties = dialogData as BaseGridColumnElementProperties;
                                                                                                    if (baseGridColumnElementProperties != null)
                                                                                                    {
                                                                                                        GridColumnElementPropertiesPage gridColumnElementPropertiesPage = new GridColumnElementPropertiesPage(true);
                                                                                                        gridColumnElementPropertiesPage.SetDataReference(baseGridColumnElementProperties);
                                                                                                        gridColumnElementPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgGridColumn32");
                                                                                                        gridColumnElementPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgGridColumn32");
                                                                                                        // Follows the shared placement rule.
                                                                                                        if (e.ParentPageNode != null)
                                                                                                        {
                                                                                                            e.ParentPageNode.PageNodes.Add(gridColumnElementPropertiesPage);
                                                                                                        }
                                                                                                        else
                                                                                                        {
                                                                                                            e.PageContainer.PageNodes.Add(gridColumnElementPropertiesPage);
                                                                                                        }
                                                                                                    }
                                                                                                    else
                                                                                                    {
                                                                                                        // The railing page is added only when the data's
                                                                                                        // BaseObjectType is exactly typeof(BaseRailing).
                                                                                                        // Type objects are compared for equality, so a type
                                                                                                        // derived from BaseRailing does not match. Railing
                                                                                                        // data for any other object type falls through to
                                                                                                        // the MeasureMultiProperties test and, unless it is
                                                                                                        // also measure data, gets no page.
                                                                                                        var baseRailingProperties = dialogData as BaseRailingProperties;
                                                                                                        if (baseRailingProperties != null && baseRailingProperties.BaseObjectType == typeof(BaseRailing))
                                                                                                        {
                                                                                                            var baseRailingProperties2 = baseRailingProperties;
                                                                                                            // When the parent does not implement
                                                                                                            // IHighlightSubNodeProvider, or is null, the as cast
                                                                                                            // yields null and the flag below is set to false.
                                                                                                            IHighlightSubNodeProvider highlightSubNodeProvider = baseRailingProperties2.Parent as IHighlightSubNodeProvider;
                                                                                                            // OnlyCurrentSegment becomes true only when all
                                                                                                            // three hold: the parent offers highlighting, it is
                                                                                                            // currently highlighted, and the data has a current
                                                                                                            // segment. Example: a highlighted parent with
                                                                                                            // CurrentSegment null still gives false.
                                                                                                            if (highlightSubNodeProvider != null && highlightSubNodeProvider.IsHighlighted && baseRailingProperties2.CurrentSegment != null)
                                                                                                            {
                                                                                                                // The flag is written on the data object before the
                                                                                                                // page is created and bound, so the page is bound to
                                                                                                                // data that already carries it.
                                                                                                                baseRailingProperties2.OnlyCurrentSegment = true;
                                                                                                            }
                                                                                                            else
                                                                                                            {
                                                                                                                // Setting false explicitly matters because the flag
                                                                                                                // lives on the data object; without it a true left
                                                                                                                // from an earlier call on the same object would
                                                                                                                // persist.
                                                                                                                baseRailingProperties2.OnlyCurrentSegment = false;
                                                                                                            }
                                                                                                            // The only page in this handler given false as its
                                                                                                            // constructor argument.
                                                                                                            var baseRailingPropertiesPage = new BaseRailingPropertiesPage(false);
                                                                                                            baseRailingPropertiesPage.SetDataReference(baseRailingProperties2);
                                                                                                            baseRailingPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgHandrail16");
                                                                                                            baseRailingPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgHandrail32");
                                                                                                            // Unlike every other branch, the railing page always
                                                                                                            // goes to the top level of e.PageContainer, even
                                                                                                            // when a ParentPageNode is supplied.
                                                                                                            e.PageContainer.PageNodes.Add(baseRailingPropertiesPage);
                                                                                                        }
                                                                                                        else if (dialogData is MeasureMultiProperties)
                                                                                                        {
                                                                                                            // Measure data is recognised with an is test instead
                                                                                                            // of an as cast, and is reached only when the
                                                                                                            // railing condition above failed.
                                                                                                            var measureMultiPropertiesPage = new MeasureMultiPropertiesPage();
                                                                                                            // The page is bound through an as cast to
                                                                                                            // CyDialogData, the same way the layout page below
                                                                                                            // is bound.
                                                                                                            measureMultiPropertiesPage.SetDataReference(dialogData as CyDialogData);
                                                                                                            measureMultiPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgMultiMeasurePropertyPage16");
                                                                                                            measureMultiPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgMultiMeasurePropertyPage32");
                                                                                                            // Nested under the parent node when one is given,
                                                                                                            // otherwise added at the top level.
                                                                                                            if (e.ParentPageNode != null)
                                                                                                            {
                                                                                                                e.ParentPageNode.PageNodes.Add(measureMultiPropertiesPage);
                                                                                                            }
                                                                                                            else
                                                                                                            {
                                                                                                                e.PageContainer.PageNodes.Add(measureMultiPropertiesPage);
                                                                                                            }
                                                                                                        }
                                                                                                    }
                                                                                                }
                                                                                            }
                                                                                        }
                                                                                    }
                                                                                }
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                else if (((BaseLayoutProperties) dialogData).BaseObjectType != typeof(DivideRoomWall) && ((BaseLayoutProperties) dialogData).BaseObjectType != typeof(FacadeWall))
                {
                    // Reached only for layout data whose BaseObjectType is neither DivideRoomWall
                    // nor FacadeWall; layout data for those two types gets no page from this
                    // handler. The cast to BaseLayoutProperties in the condition cannot fail,
                    // because the is test at the top of the block already confirmed that type.
                    LayoutPropertiesPage layoutPropertiesPage2 = new LayoutPropertiesPage(true);
                    // Bound through an as cast to CyDialogData, like the measure page.
                    layoutPropertiesPage2.SetDataReference(dialogData as CyDialogData);
                    // The icon is chosen by exact type equality: the wall layout icons appear only
                    // when BaseObjectType is BaseWall itself, and any other type, including one
                    // derived from BaseWall, gets the general layout icons.
                    if (((BaseProperties) dialogData).BaseObjectType == typeof(BaseWall))
                    {
                        layoutPropertiesPage2.TreeImage = ResourceHelper.LoadBitmap("imgWallLayout16");
                        layoutPropertiesPage2.ListImage = ResourceHelper.LoadBitmap("imgWallLayout32");
                    }
                    else
                    {
                        layoutPropertiesPage2.TreeImage = ResourceHelper.LoadBitmap("imgBaseLayout16");
                        layoutPropertiesPage2.ListImage = ResourceHelper.LoadBitmap("imgBaseLayout32");
                    }
                    // Follows the shared placement rule, nesting under the parent node when
                    // present.
                    if (e.ParentPageNode != null)
                    {
                        e.ParentPageNode.PageNodes.Add(layoutPropertiesPage2);
                    }
                    else
                    {
                        e.PageContainer.PageNodes.Add(layoutPropertiesPage2);
                    }
                }
            }
        }
        #endregion PlugIn-Funktionen
    }
    #endregion ConstructionalParts
}
