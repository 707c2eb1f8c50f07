/*
 * Adds property pages for the dialog data object being edited to a dialog page tree, with one
 * static handler that picks pages by the runtime type of that object. An if/else-if chain tests
 * the object against a series of properties types, and only the first matching branch runs, so an
 * object that fits several tests gets only the earliest branch's pages. Each branch follows the
 * same steps: create the page, bind it to the data with SetDataReference, set its 16- and 32-pixel
 * icons, then attach it. A page is attached under the supplied parent node when there is one,
 * otherwise at the top level of the page container. An object that matches no branch, or fails a
 * branch's inner conditions, adds no page at all.
 */
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa.Controls.Creation.Elements.Base;
using Torvolio.CaltaRa.Controls.Creation.Elements.Civil;
using Torvolio.CaltaRa.Controls.Creation.Elements.Construction;
using Torvolio.CaltaRa.Controls.Creation.Elements.Construction.Base;
using Torvolio.CaltaRa.Controls.Creation.Elements.Construction.Gauge;
using Torvolio.CaltaRa.Controls.Creation.Elements.Construction.Measure;
using Torvolio.CaltaRa.Controls.Creation.Elements.Construction.Structural;
using Torvolio.CaltaRa.Controls.Creation.Elements.Construction.Tools;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Base;
using Torvolio.CaltaRa.Elements.Civil.EarthWork;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Styles;
using Torvolio.CyCore;
using Torvolio.CyCore.Measurement;
using Torvolio.CyGUI.Base;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.ConstructionalParts.Bearer;
using Torvolio.PlugIns.ConstructionalParts.Ceiling;
using Torvolio.PlugIns.ConstructionalParts.Chimney;
using Torvolio.PlugIns.ConstructionalParts.Civil;
using Torvolio.PlugIns.ConstructionalParts.Civil.EarthWork;
using Torvolio.PlugIns.ConstructionalParts.Floor;
using Torvolio.PlugIns.ConstructionalParts.Foundation;
using Torvolio.PlugIns.ConstructionalParts.Grids;
using Torvolio.PlugIns.ConstructionalParts.Layer;
using Torvolio.PlugIns.ConstructionalParts.Measurement;
using Torvolio.PlugIns.ConstructionalParts.OpeningConstruction;
using Torvolio.PlugIns.ConstructionalParts.Openings;
using Torvolio.PlugIns.ConstructionalParts.Polyline;
using Torvolio.PlugIns.ConstructionalParts.Railings;
using Torvolio.PlugIns.ConstructionalParts.Support;
using Torvolio.PlugIns.ConstructionalParts.Wall;
using Torvolio.PlugIns.ConstructionalParts.Wall.FacadeGrid;

namespace Torvolio.PlugIns.ConstructionalParts
{
    public partial class ConstructionalParts : IPlugIn
    {
        /// <summary>
        /// Handler that receives the data object as the sender-style argument and the page tree
        /// targets in the event arguments; it returns nothing and changes the dialog only by adding
        /// pages to e.ParentPageNode or e.PageContainer.
        /// </summary>
        static void AddDialogPages(object d, AddDialogPagesEventArgs e)
        {
            // Layout properties are tested first, so any object that is a BaseLayoutProperties is
            // handled here even if it would also pass a later test.
            if (d is BaseLayoutProperties)
            {
                // Objects whose BaseObjectType is DivideRoomWall or FacadeWall are excluded here,
                // and because this is already the matched branch they get no layout page and no
                // other page from this handler.
                if ((d as BaseLayoutProperties).BaseObjectType != typeof(DivideRoomWall) && (d as BaseLayoutProperties).BaseObjectType != typeof(FacadeWall))
                {
                    // The layout page is bound to the data before its icons are set; the same
                    // bind-then-decorate order is used in every branch below.
                    LayoutPropertiesPage layoutPropertiesPage = new LayoutPropertiesPage(true);

                    layoutPropertiesPage.SetDataReference(d as CyDialogData);
                    // This is an exact Type comparison, so only an object type of BaseWall itself
                    // gets the wall layout icons; any other type, including a class derived from
                    // BaseWall, falls to the generic base layout icons.
                    if ((d as BaseProperties).BaseObjectType == typeof(BaseWall))
                    {
                        layoutPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgWallLayout16");
                        layoutPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgWallLayout32");
                    }
                    else
                    {
                        // Fallback icon pair for every layout object type other than BaseWall.
                        layoutPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseLayout16");
                        layoutPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseLayout32");
                    }

                    // Nesting rule shared by the branches: with a parent node the page becomes its
                    // child, and with no parent node it goes directly into the container's
                    // top-level nodes.
                    if (e.ParentPageNode != null)
                        e.ParentPageNode.PageNodes.Add(layoutPropertiesPage);
                    else
                        e.PageContainer.PageNodes.Add(layoutPropertiesPage);
                }
            }
            else if (d is BaseStripFoundationProperties)
            {
                // This test runs before the BaseFoundationProperties test further down, so an
                // object that matches both gets only the strip foundation page.
                BaseStripFoundationProperties s = d as BaseStripFoundationProperties;
                StripFoundationPropertiesPage stripFoundationPropertiesPage = new StripFoundationPropertiesPage();

                // The typed variable s is passed directly here, while most other branches pass d
                // cast to CyDialogData.
                stripFoundationPropertiesPage.SetDataReference(s);
                // The strip foundation page uses the same wall icon pair as the wall pages below.
                stripFoundationPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgWall16");
                stripFoundationPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgWall32");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(stripFoundationPropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(stripFoundationPropertiesPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Wall.BaseWallProperties)
            {
                // The wall branch chooses among four outcomes based on WallType and on the type of
                // the wall's Parent.
                Torvolio.CaltaRa.Elements.Wall.BaseWallProperties wall = d as Torvolio.CaltaRa.Elements.Wall.BaseWallProperties;

                // The range check depends on the declared order of the WallType enum, with both
                // Normal and Sunroom included. A non-facade wall whose type falls in that range
                // gets a wall page here; a wall outside the range whose parent is not a facade
                // wall goes on to the BaseBearer test.
                if (!(wall.Parent is FacadeWall) && wall.WallType >= WallType.Normal && wall.WallType <= WallType.Sunroom)
                {
                    // Within the accepted range, only DevideWall gets the divide-room page; every
                    // other wall type in the range gets the general wall page.
                    if (wall.WallType == WallType.DevideWall)
                    {
                        // Divide-room walls get their own page type but keep the same wall icon
                        // pair.
                        var divRoomWallPropertyPage = new DivideRoomWallPropertyPage();

                        divRoomWallPropertyPage.SetDataReference(wall);
                        divRoomWallPropertyPage.TreeImage = ResourceHelper.LoadBitmap("imgWall16");
                        divRoomWallPropertyPage.ListImage = ResourceHelper.LoadBitmap("imgWall32");

                        if (e.ParentPageNode != null)
                            e.ParentPageNode.PageNodes.Add(divRoomWallPropertyPage);
                        else
                            e.PageContainer.PageNodes.Add(divRoomWallPropertyPage);
                    }
                    else
                    {
                        // General wall page, built with the true constructor flag as the layout
                        // page is.
                        WallPropertiesPage wallPropertiesPage = new WallPropertiesPage(true);

                        wallPropertiesPage.SetDataReference(wall);
                        wallPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgWall16");
                        wallPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgWall32");

                        if (e.ParentPageNode != null)
                            e.ParentPageNode.PageNodes.Add(wallPropertiesPage);
                        else
                            e.PageContainer.PageNodes.Add(wallPropertiesPage);
                    }
                }
                else if (wall.Parent is FacadeWall)
                {
                    // Reached for any wall whose parent is a FacadeWall, whatever its WallType,
                    // because the first test excludes facade parents; these walls get the facade
                    // grid page.
                    FacadeWallGridPropertiesPage facadeWallGridPropertyPage = new FacadeWallGridPropertiesPage();

                    facadeWallGridPropertyPage.SetDataReference(wall);
                    facadeWallGridPropertyPage.TreeImage = ResourceHelper.LoadBitmap("imgWall16");
                    facadeWallGridPropertyPage.ListImage = ResourceHelper.LoadBitmap("imgWall32");

                    if (e.ParentPageNode != null)
                        e.ParentPageNode.PageNodes.Add(facadeWallGridPropertyPage);
                    else
                        e.PageContainer.PageNodes.Add(facadeWallGridPropertyPage);
                }
                else if (wall.Parent is BaseBearer)
                {
                    // Only reached when WallType is outside the Normal to Sunroom range and the
                    // parent is not a facade wall. A bearer parent with a wall type inside the
                    // range gets the wall page above instead. A wall outside the range with some
                    // other parent adds no page.
                    BearerPropertiesPage bearerPropertiesPage = new BearerPropertiesPage();

                    bearerPropertiesPage.SetDataReference(wall);
                    bearerPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgWall16");
                    bearerPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgWall32");

                    if (e.ParentPageNode != null)
                        e.ParentPageNode.PageNodes.Add(bearerPropertiesPage);
                    else
                        e.PageContainer.PageNodes.Add(bearerPropertiesPage);
                }
            }
            else if (d is Torvolio.CaltaRa.Elements.Support.BaseSupportProperties)
            {
                // Support objects get one page whose icon depends on the support's shape.
                Torvolio.CaltaRa.Elements.Support.BaseSupportProperties ss = d as Torvolio.CaltaRa.Elements.Support.BaseSupportProperties;
                SupportPropertyPage supPropertyPage = new SupportPropertyPage();

                // The typed variable ss is also used below to read SupportType, so the cast
                // happens once.
                supPropertyPage.SetDataReference(ss);

                // Only SupportType.Rectangle gets the rectangle icons; every other support type
                // shows the ellipse icons.
                if (ss.SupportType == Torvolio.CaltaRa.Elements.Support.SupportType.Rectangle)
                {
                    supPropertyPage.TreeImage = ResourceHelper.LoadBitmap("imgSupportRect16");
                    supPropertyPage.ListImage = ResourceHelper.LoadBitmap("imgSupportRect32");
                }
                else
                {
                    // Fallback icon pair for all non-rectangle support types.
                    supPropertyPage.TreeImage = ResourceHelper.LoadBitmap("imgSupportEllipse16");
                    supPropertyPage.ListImage = ResourceHelper.LoadBitmap("imgSupportEllipse32");
                }

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(supPropertyPage);
                else
                    e.PageContainer.PageNodes.Add(supPropertyPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Chimney.BaseChimneyProperties)
            {
                // Chimney properties get a single chimney page with its own icon pair.
                Torvolio.CaltaRa.Elements.Chimney.BaseChimneyProperties cc = d as Torvolio.CaltaRa.Elements.Chimney.BaseChimneyProperties;
                ChimneyPropertiesPage chpropertyPage = new ChimneyPropertiesPage();

                chpropertyPage.SetDataReference(cc);
                chpropertyPage.TreeImage = ResourceHelper.LoadBitmap("imgChimney16");
                chpropertyPage.ListImage = ResourceHelper.LoadBitmap("imgChimney32");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(chpropertyPage);
                else
                    e.PageContainer.PageNodes.Add(chpropertyPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Ceiling.BaseCeilingProperties)
            {
                // Ceiling page; the list icon is assigned before the tree icon here, which makes
                // no difference because the two are independent properties.
                CeilingPropertiesPage ceilingPropertiesPage = new CeilingPropertiesPage();

                // SetDataReference takes the data as CyDialogData, so the object is cast to that
                // type in this and most other branches.
                ceilingPropertiesPage.SetDataReference(d as CyDialogData);
                ceilingPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseCeiling32");
                ceilingPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseCeiling16");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(ceilingPropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(ceilingPropertiesPage);
            }
            else if (d is BaseFoundationProperties)
            {
                // General foundation page, reached only by foundation objects that are not
                // BaseStripFoundationProperties, because that type is tested earlier; it reuses
                // the strip foundation icons.
                FoundationPropertiesPage foundationPropertiesPage = new FoundationPropertiesPage();

                foundationPropertiesPage.SetDataReference(d as CyDialogData);
                foundationPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgStripFoundation32");
                foundationPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgStripFoundation16");

                // A direct cast is safe here because the branch condition has already confirmed
                // the type.
                BaseFoundationProperties foundation = (BaseFoundationProperties)d;

                // The page caption comes from the data object's GetTypeName, so different
                // foundation kinds get their own page titles while sharing this one page class.
                foundationPropertiesPage.Text = foundation.GetTypeName();

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(foundationPropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(foundationPropertiesPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Openings.BaseOpeningProperties)
            {
                // Generic opening page; because the chain stops at the first match, the window,
                // door, hole and cut-out branches below are reached only by objects that did not
                // already match this test.
                OpeningPropertiesPage openingPropertiesPage = new OpeningPropertiesPage(true);

                openingPropertiesPage.SetDataReference(d as CyDialogData);
                openingPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseOpening32");
                openingPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseOpening16");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(openingPropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(openingPropertiesPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Openings.BaseWindowProperties)
            {
                // Windows get two pages, the window properties page and a shared opening object
                // page, and both are bound to the same data object.
                WindowPropertiesPage windowPropertiesPage = new WindowPropertiesPage(true);

                windowPropertiesPage.SetDataReference(d as CyDialogData);
                windowPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseWindow32");
                windowPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseWindow16");

                // The fully qualified name selects the OpeningObjectPage from this plug-in's
                // Openings namespace; the door branch creates the same class without the true
                // argument.
                Torvolio.PlugIns.ConstructionalParts.Openings.OpeningObjectPage wopp = new Torvolio.PlugIns.ConstructionalParts.Openings.OpeningObjectPage(true);

                wopp.SetDataReference(d as CyDialogData);
                wopp.ListImage = ResourceHelper.LoadBitmap("imgBaseWindow32");
                wopp.TreeImage = ResourceHelper.LoadBitmap("imgBaseWindow16");


                // The two pages are added in a fixed order, so the properties page always comes
                // before the opening object page under whichever parent they go to.
                if (e.ParentPageNode != null)
                {
                    e.ParentPageNode.PageNodes.Add(windowPropertiesPage);
                    e.ParentPageNode.PageNodes.Add(wopp);
                }
                else
                {
                    e.PageContainer.PageNodes.Add(windowPropertiesPage);
                    e.PageContainer.PageNodes.Add(wopp);
                }
            }
            else if (d is Torvolio.CaltaRa.Elements.Openings.WindowRepresentationProperties)
            {
                // Window representation data is split across a top view page and a section page,
                // each bound to the same object.
                WindowRepTopViewPage windowRepTopViewPage = new WindowRepTopViewPage(true);

                windowRepTopViewPage.SetDataReference(d as CyDialogData);
                windowRepTopViewPage.ListImage = ResourceHelper.LoadBitmap("imgWindowRepTopView32");
                windowRepTopViewPage.TreeImage = ResourceHelper.LoadBitmap("imgWindowRepTopView16");

                // The section page is created with the true flag like the top view page.
                WindowRepSectionPage windowRepSectionPage = new WindowRepSectionPage(true);

                windowRepSectionPage.SetDataReference(d as CyDialogData);
                windowRepSectionPage.ListImage = ResourceHelper.LoadBitmap("imgWindowRepSection32");
                windowRepSectionPage.TreeImage = ResourceHelper.LoadBitmap("imgWindowRepSection16");

                // Top view is added before section, fixing their order in the page tree.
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
            else if (d is Torvolio.CaltaRa.Elements.Openings.SillProperties)
            {
                // Sill properties get a single page with the sill icon pair.
                SillPropertiesPage sillPropertiesPage = new SillPropertiesPage(true);

                sillPropertiesPage.SetDataReference(d as CyDialogData);
                sillPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgSill32");
                sillPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgSill16");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(sillPropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(sillPropertiesPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Openings.AdditionalElementsProperties)
            {
                // Additional opening elements are shown on one page that uses the shutter icons.
                AdditionalOpeningElementsPage additionalOpeningElementsPage = new AdditionalOpeningElementsPage();

                additionalOpeningElementsPage.SetDataReference(d as CyDialogData);
                additionalOpeningElementsPage.ListImage = ResourceHelper.LoadBitmap("imgShutter32");
                additionalOpeningElementsPage.TreeImage = ResourceHelper.LoadBitmap("imgShutter16");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(additionalOpeningElementsPage);
                else
                    e.PageContainer.PageNodes.Add(additionalOpeningElementsPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.OpeningConstruction.WindowConstructionProperties)
            {
                // Window construction data gets its own page but reuses the base window icons used
                // by the window properties page.
                WindowConstructionPropertiesPage windowConstructionPropertiesPage = new WindowConstructionPropertiesPage(true);

                windowConstructionPropertiesPage.SetDataReference(d as CyDialogData);
                windowConstructionPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseWindow32");
                windowConstructionPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseWindow16");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(windowConstructionPropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(windowConstructionPropertiesPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Openings.BaseDoorProperties)
            {
                // Doors follow the window pattern, a properties page plus a shared opening object
                // page, but both are created with the parameterless constructor.
                Torvolio.PlugIns.ConstructionalParts.Openings.DoorPropertiesPage doorPropertiesPage = new Torvolio.PlugIns.ConstructionalParts.Openings.DoorPropertiesPage();

                doorPropertiesPage.SetDataReference(d as CyDialogData);
                doorPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseDoor32");
                doorPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseDoor16");

                // A second OpeningObjectPage instance bound to the door data; it shares the door
                // icons with the properties page.
                Torvolio.PlugIns.ConstructionalParts.Openings.OpeningObjectPage doorop = new Torvolio.PlugIns.ConstructionalParts.Openings.OpeningObjectPage();

                doorop.SetDataReference(d as CyDialogData);
                doorop.ListImage = ResourceHelper.LoadBitmap("imgBaseDoor32");
                doorop.TreeImage = ResourceHelper.LoadBitmap("imgBaseDoor16");

                if (e.ParentPageNode != null)
                {
                    e.ParentPageNode.PageNodes.Add(doorPropertiesPage);
                    e.ParentPageNode.PageNodes.Add(doorop);
                }
                else
                {
                    e.PageContainer.PageNodes.Add(doorPropertiesPage);
                    e.PageContainer.PageNodes.Add(doorop);
                }
            }
            else if (d is Torvolio.CaltaRa.Elements.Openings.DoorRepresentationProperties)
            {
                // Door representation gets two pages; despite its name, the second variable below
                // holds a section page, not a top view page.
                Torvolio.PlugIns.ConstructionalParts.Openings.DoorRepTopViewPage doorRepTopViewPage1 = new Torvolio.PlugIns.ConstructionalParts.Openings.DoorRepTopViewPage(true);

                doorRepTopViewPage1.SetDataReference(d as CyDialogData);
                doorRepTopViewPage1.ListImage = ResourceHelper.LoadBitmap("imgDoorRepTopView32");
                doorRepTopViewPage1.TreeImage = ResourceHelper.LoadBitmap("imgDoorRepTopView16");

                // The door section page is created without the true flag that the door top view
                // page receives.
                Torvolio.PlugIns.ConstructionalParts.Openings.DoorRepSectionPage doorRepTopViewPage2 = new Torvolio.PlugIns.ConstructionalParts.Openings.DoorRepSectionPage();

                doorRepTopViewPage2.SetDataReference(d as CyDialogData);
                // The door section page shows the same section icons as the window section page.
                doorRepTopViewPage2.ListImage = ResourceHelper.LoadBitmap("imgWindowRepSection32");
                doorRepTopViewPage2.TreeImage = ResourceHelper.LoadBitmap("imgWindowRepSection16");

                if (e.ParentPageNode != null)
                {
                    e.ParentPageNode.PageNodes.Add(doorRepTopViewPage1);
                    e.ParentPageNode.PageNodes.Add(doorRepTopViewPage2);
                }
                else
                {
                    e.PageContainer.PageNodes.Add(doorRepTopViewPage1);
                    e.PageContainer.PageNodes.Add(doorRepTopViewPage2);
                }
            }
            else if (d is Torvolio.CaltaRa.Elements.Openings.BaseHoleProperties)
            {
                // Holes get a single properties page with the base hole icons.
                HolePropertiesPage holePropertiesPage = new HolePropertiesPage();

                holePropertiesPage.SetDataReference(d as CyDialogData);
                holePropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseHole32");
                holePropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseHole16");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(holePropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(holePropertiesPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Openings.HoleRepresentationProperties)
            {
                // Hole representation gets only a top view page, unlike windows and doors, which
                // also get a section page.
                HoleRepTopViewPage holeRepTopViewPage = new HoleRepTopViewPage();

                holeRepTopViewPage.SetDataReference(d as CyDialogData);
                holeRepTopViewPage.ListImage = ResourceHelper.LoadBitmap("imgHoleRepTopView32");
                holeRepTopViewPage.TreeImage = ResourceHelper.LoadBitmap("imgHoleRepTopView16");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(holeRepTopViewPage);
                else
                    e.PageContainer.PageNodes.Add(holeRepTopViewPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Openings.BaseCutOutProperties)
            {
                // Cut-outs get a single properties page with their own icon pair.
                CutOutPropertiesPage cutOutPropertiesPage = new CutOutPropertiesPage();

                cutOutPropertiesPage.SetDataReference(d as CyDialogData);
                cutOutPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseCutOut32");
                cutOutPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseCutOut16");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(cutOutPropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(cutOutPropertiesPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Openings.CutOutRepresentationProperties)
            {
                // Cut-out representation, like hole representation, gets only a top view page.
                CutOutRepTopViewPage cutOutRepTopViewPage = new CutOutRepTopViewPage();

                cutOutRepTopViewPage.SetDataReference(d as CyDialogData);
                cutOutRepTopViewPage.ListImage = ResourceHelper.LoadBitmap("imgCutOutRepTopView32");
                cutOutRepTopViewPage.TreeImage = ResourceHelper.LoadBitmap("imgCutOutRepTopView16");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(cutOutRepTopViewPage);
                else
                    e.PageContainer.PageNodes.Add(cutOutRepTopViewPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Floor.BaseFloorProperties)
            {
                // Floor page; only the list icon is assigned here, so the tree icon is whatever
                // the page class provides on its own.
                FloorPropertiesPage floorPropertiesPage = new FloorPropertiesPage();

                floorPropertiesPage.SetDataReference(d as CyDialogData);
                floorPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgFloor32");

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(floorPropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(floorPropertiesPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Grids.BaseGridRowElementProperties)
            {
                // Grid row page, created with the true flag.
                GridRowElementPropertiesPage gridRowElementPropertiesPage = new GridRowElementPropertiesPage(true);

                gridRowElementPropertiesPage.SetDataReference(d as CyDialogData);
                gridRowElementPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgGridRow32");
                // The tree icon is loaded from the same 32-pixel resource as the list icon, not
                // from a 16-pixel one.
                gridRowElementPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgGridRow32"); ;

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(gridRowElementPropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(gridRowElementPropertiesPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Grids.BaseGridColumnElementProperties)
            {
                // Grid column page follows the same pattern as the grid row page, including the
                // 32-pixel tree icon.
                GridColumnElementPropertiesPage gridColumnElementPropertiesPage = new GridColumnElementPropertiesPage(true);

                gridColumnElementPropertiesPage.SetDataReference(d as CyDialogData);
                gridColumnElementPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgGridColumn32");
                gridColumnElementPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgGridColumn32"); ;

                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(gridColumnElementPropertiesPage);
                else
                    e.PageContainer.PageNodes.Add(gridColumnElementPropertiesPage);
            }
            else if (d is Torvolio.CaltaRa.Elements.Railing.BaseRailingProperties railP && railP.BaseObjectType == typeof(BaseRailing))
            {
                // OnlyCurrentSegment becomes true only when all three checks pass: the parent
                // implements IHighlightSubNodeProvider, that provider reports IsHighlighted, and a
                // current segment exists. If the parent is not a provider, is not highlighted, or
                // CurrentSegment is null, the flag becomes false.
                if (railP.Parent is IHighlightSubNodeProvider hit && hit.IsHighlighted && railP.CurrentSegment != null)
                {
                    // Tells the railing data to limit editing to the current segment.
                    railP.OnlyCurrentSegment = true;
                }
                else
                {
                    // Assigned on every call, so a true value left from an earlier call does not
                    // remain when the conditions no longer hold.
                    railP.OnlyCurrentSegment = false;
                }

                // The railing page is the only one here built with a false constructor flag.
                BaseRailingPropertiesPage railingPropertiesPage = new BaseRailingPropertiesPage(false);

                railingPropertiesPage.SetDataReference(railP);
                railingPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgHandrail16");
                railingPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgHandrail32");

                // Unlike the other branches, the railing page always goes to the container's top
                // level, even when a parent node is supplied.
                e.PageContainer.PageNodes.Add(railingPropertiesPage);
            }
            else if (d is MeasureMultiProperties)
            {
                // Multi-measure properties get a single page; this is the last test, so any object
                // that reaches this point without matching adds no page.
                MeasureMultiPropertiesPage measureMultiPropertyPage = new MeasureMultiPropertiesPage();

                measureMultiPropertyPage.SetDataReference(d as CyDialogData);
                measureMultiPropertyPage.TreeImage = ResourceHelper.LoadBitmap("imgMultiMeasurePropertyPage16");
                measureMultiPropertyPage.ListImage = ResourceHelper.LoadBitmap("imgMultiMeasurePropertyPage32");

                // Same nesting rule as the other branches: under the parent node if there is one,
                // otherwise at the container's top level.
                if (e.ParentPageNode != null)
                    e.ParentPageNode.PageNodes.Add(measureMultiPropertyPage);
                else
                    e.PageContainer.PageNodes.Add(measureMultiPropertyPage);
            }
        }
    }
}
