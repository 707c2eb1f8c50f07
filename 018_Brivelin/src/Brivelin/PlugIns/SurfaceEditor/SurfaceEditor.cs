/*
 * Registers a surface-editing plug-in with the host. Initialize checks the host application and
 * builds two tool groups with their sub-tools, a report menu entry, property objects, object
 * categories and a toolbox panel. It wires each tool click to a handler that pushes one or more
 * interactive tools onto the view document's tool stack. The static helpers serve those tools:
 * InsertSurface turns picked contours into a BaseSurface after a dialog, while ibReload,
 * MyQQZClipping and SetBorders flatten a contour to 2D, subtract masks, rotate its start point,
 * offset its edges by per-side borders and return it as 3D. State is static and shared across
 * instances: the image list and its indices, the parts-list control, the toolbox key, the material
 * allocation mode and a lazily read list of mounting systems. OnStartup relies on Initialize
 * having stored the toolbox key.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Surfaces;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using static Torvolio.CyMath.Util;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Brivelin.PlugIns.SurfaceEditor.GridElements.Elements;
using Brivelin.PlugIns.SurfaceEditor.GridElements.Grid;
using Brivelin.PlugIns.SurfaceEditor.GridElements.PartsList;
using Brivelin.PlugIns.SurfaceEditor.GridElements.Plants;
using Brivelin.PlugIns.SurfaceEditor.GridElements.Tools;
using Brivelin.PlugIns.SurfaceEditor.Resources;
using Brivelin.PlugIns.SurfaceEditor.Tools;
using Strings = Brivelin.PlugIns.SurfaceEditor.Resources.Strings;
using Geo2D = Torvolio.CyMath.Geo2D;
using Geo3D = Torvolio.CyMath.Geo3D;
using Torvolio.PlugIns.SurfaceEditor;
using CyCore = Torvolio.CyCore;
using CyMath = Torvolio.CyMath;
using ResourceHelper = Torvolio.PlugIns.SurfaceEditor.ResourceHelper;
using CyPlugIn = Torvolio.CyPlugIn;
using CyAEC = Torvolio.CaltaRa;
using SurfaceContour = Torvolio.CaltaRa.Elements.Surfaces.SurfaceContour;

namespace Brivelin.PlugIns.SurfaceEditor
{
    /// <summary>
    /// One object serves both plug-in interfaces, and Initialize hands this same instance to the
    /// host as category owner and as config category, so the click handlers below run as its
    /// instance or static methods.
    /// </summary>
    public class SurfaceEditor : CyPlugIn.IPlugIn, CyPlugIn.IStartupPlugIn
    {
        #region Fields

        /// <summary>
        /// Shared by every instance; the constructor clears and refills it, so the id fields below
        /// index the images added by the most recent construction.
        /// </summary>
        private static readonly ImageList imagesTools = new ImageList();

        /// <summary>
        /// Indices returned by ImageList.Add and used as ToolImageIndex and CategoryImageIndex
        /// values in Initialize.
        /// </summary>
        private static int idSurfaceEditor;
        private static int idSelectionTool;
        private static int idRasterTool;
        private static int idSelectAreaHow1;
        private static int idSelectAreaHow2;
        private static int idSelectAreaHow3;
        private static int idFrontIcon;
        private static int idEditElement;

        /// <summary>
        /// Process-wide material allocation mode read and written through MateriaAllocation; it
        /// starts at ActualField and is not tied to any document.
        /// </summary>
        private static MaterialAllocationEnum ma = MaterialAllocationEnum.ActualField;
        /// <summary>
        /// Parts-list panel created in Initialize and hosted as a toolbox item; being static, it is
        /// reachable without the plug-in instance.
        /// </summary>
        internal static PartsListHandlingControl plhc;

        /// <summary>
        /// Members carry explicit values 0 to 3, so any stored or compared numeric value stays the
        /// same if the members are reordered.
        /// </summary>
        internal enum MaterialAllocationEnum
        {
            ActualField = 0,
            ActualRow = 1,
            ActualColumn = 2,
            All = 3
        }

        /// <summary>
        /// Cache behind AvailableMountingSystems; null until the first read, after which the same
        /// list object is returned.
        /// </summary>
        private static List<BaseMountingSystem> AvailableMountingSystems_backing;

        /// <summary>
        /// Display strings are resolved from resources when the instance is created; version is the
        /// executing assembly's version number as text.
        /// </summary>
        private readonly string name = ResourceHelper.GetString("strPlugInName");
        private readonly string description = ResourceHelper.GetString("strPlugInDescription");
        private readonly string author = ResourceHelper.GetString("strPlugInAuthor");
        private readonly string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

        /// <summary>
        /// Read by ibPanel to decide whether to resize the panel's container; OnDeleted sets it to
        /// false.
        /// </summary>
        private bool initialized;
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="SurfaceEditor"/> class.
        /// </summary>
        public SurfaceEditor()
        {
            // Magenta pixels in the loaded bitmaps become transparent; the same colour is passed
            // to each Add call.
            imagesTools.TransparentColor = System.Drawing.Color.Magenta;
            imagesTools.Images.Clear();
            // Because the list was just cleared, each Add returns the next index in call order:
            // surface editor 0, raster 1, selection 2, the three area modes 3 to 5, front 6, edit
            // element 7.
            idSurfaceEditor = imagesTools.Images.Add(ResourceHelper.LoadBitmap("imgSurfaceEditor"), imagesTools.TransparentColor);
            idRasterTool = imagesTools.Images.Add(ResourceHelper.LoadBitmap("imgGrid16"), imagesTools.TransparentColor);
            idSelectionTool = imagesTools.Images.Add(ResourceHelper.LoadBitmap("imgSelectionTool"), imagesTools.TransparentColor);
            idSelectAreaHow1 = imagesTools.Images.Add(ResourceHelper.LoadBitmap("imgSelectAreaHow1"), imagesTools.TransparentColor);
            idSelectAreaHow2 = imagesTools.Images.Add(ResourceHelper.LoadBitmap("imgSelectAreaHow2"), imagesTools.TransparentColor);
            idSelectAreaHow3 = imagesTools.Images.Add(ResourceHelper.LoadBitmap("imgSelectAreaHow3"), imagesTools.TransparentColor);
            idFrontIcon = imagesTools.Images.Add(Brivelin.PlugIns.SurfaceEditor.Resources.Images.imgFrontTool16, imagesTools.TransparentColor);
            idEditElement = imagesTools.Images.Add(ResourceHelper.LoadBitmap("imgEditElement"), imagesTools.TransparentColor);
        }

        /// <summary>
        /// Initializes this instance.
        /// </summary>
        /// <param name="plugInHost">The plugIn host.</param>
        /// <exception cref="Torvolio.CyCore.PlugIn.InvalidHostAppException"></exception>
        public void Initialize(CyPlugIn.IPlugInHost plugInHost)
        {
            // Any host whose application GUID differs from this fixed value is refused; the
            // exception ends registration before any tool, category or menu entry is added.
            if (!CyCore.Application.AppGuid.Equals(new Guid("{4A5A6443-4888-43d7-8048-A78984EE9D7D}")))
            {
                throw new InvalidHostAppException();
            }

            // create a category, that is linked with this plugin instance
            // fill in all category attributes
            CategoryToolsData category = new CategoryToolsData(ResourceHelper.GetGuid("ObjSurfaceEditor"));
            // The category carries the image list shared with its tools, so every ToolImageIndex
            // set below indexes imagesTools.
            category.CategoryPlugIn = this;

            category.CategoryAndToolsImageList = imagesTools;
            category.CategoryImageIndex = idSurfaceEditor;
            category.CategoryName = ResourceHelper.GetString("strCategoryName");
            category.CategoryToolTipText = category.CategoryName;
            category.DocumentRelated = false;
            category.CategoryTools = new ToolsDataList();

            // fill in main menu tool attributes
            ToolsData selectionTool = new ToolsData(ResourceHelper.GetGuid("SelectionTool"));
            selectionTool.ToolName = ResourceHelper.GetString("strSelectionTool");
            // The selection tool is a parent: its three area modes go into SubOrHowTools, and it
            // is attached to the BaseSurface object type.
            selectionTool.ToolType = ToolsData.TypeOfTool.SubTool;
            selectionTool.ToolImageIndex = idSelectionTool;
            selectionTool.ToolTipText = selectionTool.ToolName;

            // mainmenu tool owns sub tools, fill in a suitable collection
            selectionTool.SubOrHowTools = new ToolsDataList();
            selectionTool.AttachToBaseObjectType(typeof(BaseSurface));

            // connect the main menu tool with category
            category.CategoryTools.Add(selectionTool);

            // create sub tool and fill in the attributes
            ToolsData rectangleTool = new ToolsData(ResourceHelper.GetGuid("RectangleTool"));
            rectangleTool.ToolName = ResourceHelper.GetString("strRectangle");
            rectangleTool.ToolType = ToolsData.TypeOfTool.SubTool;
            rectangleTool.ToolImageIndex = idSelectAreaHow1;
            rectangleTool.ToolTipText = selectionTool.ToolName;

            // connect a sub tool click event
            rectangleTool.ToolClickHandler += new ToolClickEventHandler(SurfaceRectangleToolClick);

            // insert sub tool to main menu 
            selectionTool.SubOrHowTools.Add(rectangleTool);

            // create how tool and fill in the attributes
            ToolsData polygonTool = new ToolsData(ResourceHelper.GetGuid("PolygonTool"));
            polygonTool.ToolName = ResourceHelper.GetString("strPolygon");
            polygonTool.ToolType = ToolsData.TypeOfTool.SubTool;
            polygonTool.ToolImageIndex = idSelectAreaHow2;
            polygonTool.ToolTipText = selectionTool.ToolName;

            // connect a sub tool click event
            polygonTool.ToolClickHandler += new ToolClickEventHandler(SurfacePolygonToolClick);

            // insert sub tool to main menu 
            selectionTool.SubOrHowTools.Add(polygonTool);

            // create how tool and fill in the attributes
            ToolsData planTool = new ToolsData(ResourceHelper.GetGuid("PlaneTool"));
            planTool.ToolName = ResourceHelper.GetString("strPlane");
            planTool.ToolType = ToolsData.TypeOfTool.SubTool;
            planTool.ToolImageIndex = idSelectAreaHow3;
            planTool.ToolTipText = selectionTool.ToolName;

            // connect a sub tool click event
            planTool.ToolClickHandler += new ToolClickEventHandler(SurfacePlaneToolClick);

            // insert sub tool to main menu 
            selectionTool.SubOrHowTools.Add(planTool);

            // create a tool and fill in the attributes
            ToolsData elementTool = new ToolsData(ResourceHelper.GetGuid("RasterTool"));
            // The second parent tool groups the grid-element workflows, added in this order:
            // rectangle, polygon, grid plane, front plane and edit element.
            elementTool.ToolName = Strings.strRasterTool;
            elementTool.ToolType = ToolsData.TypeOfTool.SubTool;
            elementTool.ToolImageIndex = idRasterTool;
            elementTool.ToolTipText = elementTool.ToolName;

            // mainmenu tool owns sub tools, fill in a suitable collection
            elementTool.SubOrHowTools = new ToolsDataList();

            // create sub tool and fill in the attributes
            var elementTool_rectangle = new ToolsData(new Guid("095B0E40-E1BD-4739-97E8-0ABF79EDD72A"));
            elementTool_rectangle.ToolName = Strings.strRectangle;
            elementTool_rectangle.ToolType = ToolsData.TypeOfTool.SubTool;
            elementTool_rectangle.ToolImageIndex = idSelectAreaHow1;
            elementTool_rectangle.ToolTipText = elementTool_rectangle.ToolName;

            // connect a sub tool click event
            elementTool_rectangle.ToolClickHandler = new ToolClickEventHandler(InsertElementToolClick_Rectangle);

            // insert sub tool to main tool 
            elementTool.SubOrHowTools.Add(elementTool_rectangle);

            // create sub tool and fill in the attributes
            var elementTool_polygon = new ToolsData(new Guid("C38A8D7E-E44B-4B3F-BD95-11112147ED40"));
            elementTool_polygon.ToolName = Strings.strPolygon;
            elementTool_polygon.ToolType = ToolsData.TypeOfTool.SubTool;
            elementTool_polygon.ToolImageIndex = idSelectAreaHow2;
            elementTool_polygon.ToolTipText = elementTool_polygon.ToolName;

            // connect a sub tool click event
            elementTool_polygon.ToolClickHandler += new ToolClickEventHandler(InsertElementToolClick_Polygon);

            // insert sub tool to main menu 
            elementTool.SubOrHowTools.Add(elementTool_polygon);

            // create sub tool and fill in the attributes
            var gridPlaneTool = new ToolsData(new Guid("7E4CC3FB-EDD7-4E0A-8E23-FA93C5C2A62E"));
            gridPlaneTool.ToolName = Strings.strGridPlane;
            gridPlaneTool.ToolType = ToolsData.TypeOfTool.SubTool;
            gridPlaneTool.ToolImageIndex = idSelectAreaHow3;
            // Grid plane, front plane and edit element are the three sub-tools set to the
            // CheckButton display style.
            gridPlaneTool.DisplayStyle = ToolsData.ToolStyle.CheckButton;

            // connect a sub tool click event
            gridPlaneTool.ToolClickHandler = new ToolClickEventHandler(InsertElementToolClick_GridPlane);

            // insert sub tool to main menu 
            elementTool.SubOrHowTools.Add(gridPlaneTool);

            // create sub tool and fill in the attributes
            var frontPlaneTool = new ToolsData(new Guid("D97A989D-66F3-4C2C-81EC-EDC1599304BC"));
            frontPlaneTool.ToolName = Strings.strFrontPlane;
            frontPlaneTool.ToolType = ToolsData.TypeOfTool.SubTool;
            frontPlaneTool.ToolImageIndex = idFrontIcon;
            frontPlaneTool.DisplayStyle = ToolsData.ToolStyle.CheckButton;

            // connect a sub tool click event
            frontPlaneTool.ToolClickHandler = new ToolClickEventHandler(InsertElementToolClick_FrontPlane);

            // insert sub tool to main menu 
            elementTool.SubOrHowTools.Add(frontPlaneTool);

            // create sub tool and fill in the attributes
            var EditElement = new ToolsData(new Guid("CC856EB4-FB15-46E6-8B30-231E620CDDD7"));
            EditElement.ToolName = Strings.strEditElement;
            EditElement.ToolType = ToolsData.TypeOfTool.SubTool;
            EditElement.ToolImageIndex = idEditElement;
            EditElement.ToolTipText = EditElement.ToolName;
            EditElement.DisplayStyle = ToolsData.ToolStyle.CheckButton;

            // connect a sub tool click event
            EditElement.ToolClickHandler = new ToolClickEventHandler(EditElement_click);

            // insert sub tool to main menu 
            elementTool.SubOrHowTools.Add(EditElement);

            // Adds a Reports menu entry; its handler ignores the view and tool name and calls
            // PrintRasterElementsReport.
            var reportEntry = new PlugInMenuEntry(this, Strings.strRasterElements, CyCore.PlugIn.MenuCategories.Reports, CyCore.PlugIn.SubMenuCategories.Reports_PlugInReports, new MenuEntryEventHandler(PrintRasterElementsReportClick));
            plugInHost.MenuAddEntry(reportEntry);

            // push tool into category
            category.CategoryTools.Add(elementTool);

            // insert category into host
            plugInHost.CategoryAddTools(category, CyCore.ApplicationRibbonTabs.Insert, CyCore.ConstructionRibbonGroups.Gable.ToString());

            // Property objects are registered in this order: general surface properties, three
            // bound to SurfaceGridElement, then row and column element properties.
            plugInHost.RegisterBasePropertiesObject(new SurfaceProperties());
            plugInHost.RegisterBasePropertiesObject(new ElementSurfaceProperties(typeof(SurfaceGridElement), 0, ElementSurfaceProperties.ElementUsage.OnElement, false));
            plugInHost.RegisterBasePropertiesObject(new SurfaceGridElementProperties(typeof(SurfaceGridElement), 0));
            plugInHost.RegisterBasePropertiesObject(new FacadePartsListProperties(typeof(SurfaceGridElement), 0));

            plugInHost.RegisterBasePropertiesObject(new FacadeRowElementProperties());
            plugInHost.RegisterBasePropertiesObject(new SurfaceGridColumnElementProperties());

            string sstrCategoryName = Strings.strCategoryName;
            // An object category with the same name is reused when FindCategoryByName finds one;
            // otherwise a new category with no parent is created.
            BaseObjectCategory objectCategory = CyCore.Application.Categories.FindCategoryByName(sstrCategoryName, false) ?? new BaseObjectCategory(null, sstrCategoryName);

            plugInHost.RegisterBaseObjectType(objectCategory, typeof(BaseSurface), Strings.strIndividual3DAreas);

            // The subtraction-elements registry keeps its own category of that name, created and
            // added only when the lookup returns null, and BaseSurface is then listed in it.
            BaseObjectCategory subsCategory = AECManager.SubtractionElements.FindCategoryByName(sstrCategoryName, false);
            if (subsCategory == null)
            {
                subsCategory = new BaseObjectCategory(sstrCategoryName);
                AECManager.SubtractionElements.AddCategory(subsCategory);
            }

            subsCategory.BaseObjectTypes.Add(typeof(BaseSurface), Strings.strIndividual3DAreas);

            // Raster elements get a child category under the object category; grid, row and column
            // element types are registered into it, each with its subtype labels.
            var itemCategory = new BaseObjectCategory(objectCategory, Strings.strRasterElements);
            plugInHost.RegisterBaseObjectType(itemCategory, typeof(SurfaceGridElement), Strings.strRasterElementsCategory);
            // Subtype labels for SurfaceGridElement are added to the parent category
            // (objectCategory), while row and column subtypes below go on the child category
            // itself.
            itemCategory.Parent.BaseObjectSubTypes.Add(typeof(SurfaceGridElement), new[] { Strings.strCategoryrProfilesHorizontal, Strings.strCategoryProfilesVert });

            plugInHost.RegisterBaseObjectType(itemCategory, typeof(SurfaceGridRowElement), Strings.strCategoryRowElements);

            itemCategory.BaseObjectSubTypes.Add(typeof(SurfaceGridRowElement), new[] { Strings.strMarker, Strings.strCategoryrProfilesHorizontal });

            plugInHost.RegisterBaseObjectType(itemCategory, typeof(SurfaceGridColumnElement), Strings.strColumnHelpElements);
            itemCategory.BaseObjectSubTypes.Add(typeof(SurfaceGridColumnElement), new[] { Strings.strMarker, Strings.strCategoryProfilesVert });

            subsCategory = AECManager.SubtractionElements.FindCategoryByName(Strings.strRasterElements, false);
            if (subsCategory == null)
            {
                subsCategory = new BaseObjectCategory(null, sstrCategoryName);
                AECManager.SubtractionElements.AddCategory(subsCategory);
            }

            // Creates the shared parts-list control and hosts it in the main window as a toolbox
            // item labelled with the raster elements string.
            plhc = new PartsListHandlingControl();
            ToolboxItemData toolbaritem = new ToolboxItemData(plhc, Strings.strRasterElements, Brivelin.PlugIns.SurfaceEditor.Resources.Images.imgEditElement);
            CyCore.Application.MDIParent.AddToolboxItem(toolbaritem);

            // The key is kept so OnStartup can hide this toolbox item.
            ToolBoxKey = toolbaritem.Key;
            // Entering the panel resets initialized, and each visibility change is routed to
            // ibPanel, which widens the container.
            toolbaritem.Control.Enter += new EventHandler(OnDeleted);
            toolbaritem.Control.VisibleChanged += new EventHandler(this.ibPanel);

            // Registers ToolSurfacePolygon as an options-control tool together with its
            // description string.
            CyCore.Application.RegisterOptionsControlTool(typeof(ToolSurfacePolygon), ResourceHelper.GetString("strSurfaceToolDescription"));

            plugInHost.RegisterConfigCategory(this);
        }

        public void Dispose()
        {
        }

        /// <summary>
        /// Gets the description.
        /// </summary>
        /// <value>The description.</value>
        public string Description
        {
            get { return description; }
        }

        /// <summary>
        /// Gets the author.
        /// </summary>
        /// <value>The author.</value>
        public string Author
        {
            get { return author; }
        }

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        {
            get { return name; }
        }

        /// <summary>
        /// Gets the version as a string.
        /// </summary>
        /// <value>The version.</value>
        public string Version
        {
            get { return version; }
        }

        /// <summary>
        /// Static getter and setter over ma; a change is seen by every caller in the process.
        /// </summary>
        internal static MaterialAllocationEnum MateriaAllocation
        {
            get { return ma; }
            set { ma = value; }
        }

        /// <summary>
        /// Assigned in Initialize and null until then.
        /// </summary>
        internal static string ToolBoxKey { get; set; }

        /// <summary>
        /// Starts rectangle surface picking only when toolId equals the SelectionTool GUID and the
        /// view is a graphic view with a document; any other id does nothing. A ToolDistance for
        /// the same document and foil is pushed right after the rectangle tool.
        /// </summary>
        private static void SurfaceRectangleToolClick(IView mv, Guid toolId)
        {
            if (toolId == ResourceHelper.GetGuid("SelectionTool") && mv != null && mv.IsGraphicView && mv.Document != null)
            {
                Tool tool = new ToolSurfaceRectangle(mv.Document, mv.ActiveFoil, ResourceHelper.GetString("strCreateRegtangle"), null);
                mv.Document.ToolStack.Push(tool, true);
                Tool DistanceTool = new ToolDistance(mv.Document, mv.ActiveFoil, ResourceHelper.GetString("strCreateRegtangle"));
                mv.Document.ToolStack.Push(DistanceTool, true);
            }
        }

        /// <summary>
        /// Same guard and tool pairing as the rectangle handler, with ToolSurfacePolygon and the
        /// polygon string.
        /// </summary>
        private static void SurfacePolygonToolClick(IView mv, Guid toolId)
        {
            if (toolId == ResourceHelper.GetGuid("SelectionTool") && mv != null && mv.IsGraphicView && mv.Document != null)
            {
                Tool tool = new ToolSurfacePolygon(mv.Document, mv.ActiveFoil, ResourceHelper.GetString("strPolygon"));
                mv.Document.ToolStack.Push(tool, true);
                Tool DistanceTool = new ToolDistance(mv.Document, mv.ActiveFoil, ResourceHelper.GetString("strPolygon"));
                mv.Document.ToolStack.Push(DistanceTool, true);
            }
        }

        /// <summary>
        /// Unlike the two handlers above, this one ignores toolId; it pushes one ToolSurfacePlane
        /// created with true, while the grid-plane handler creates it with false.
        /// </summary>
        private static void SurfacePlaneToolClick(IView mv, Guid toolId)
        {
            if (mv != null && mv.IsGraphicView && mv.Document != null)
            {
                Tool tool = new ToolSurfacePlane(mv.Document, mv.ActiveFoil, ResourceHelper.GetString("strPlane"), true);
                mv.Document.ToolStack.Push(tool, true);
            }
        }

        /// <summary>
        /// Pushes ToolInsertGridElement first and a MultiWallPlaneTool after it, so the plane tool
        /// sits above the insert tool on the document's tool stack.
        /// </summary>
        private void InsertElementToolClick_FrontPlane(IView mv, Guid toolId)
        {
            if (mv != null && mv.IsGraphicView && mv.Document != null)
            {
                ToolInsertGridElement toolInsert = new ToolInsertGridElement(mv.Document, mv.ActiveFoil, Strings.strPlane);
                mv.Document.ToolStack.Push(toolInsert, true);

                var toolPlane = new Torvolio.CaltaRa.Elements.Wall.MultiWallPlaneTool(mv.Document, mv.ActiveFoil, Strings.strPlane);
                mv.Document.ToolStack.Push(toolPlane, true);
            }
        }

        /// <summary>
        /// Same insert-then-plane pattern as the front-plane handler, but the plane comes from
        /// ToolSurfacePlane created with false.
        /// </summary>
        private void InsertElementToolClick_GridPlane(IView mv, Guid toolId)
        {
            if (mv != null && mv.IsGraphicView && mv.Document != null)
            {
                ToolInsertGridElement toolInsert = new ToolInsertGridElement(mv.Document, mv.ActiveFoil, Strings.strPlane);
                mv.Document.ToolStack.Push(toolInsert, true);

                if (mv != null && mv.IsGraphicView && mv.Document != null)
                {
                    Tool tool = new ToolSurfacePlane(mv.Document, mv.ActiveFoil, ResourceHelper.GetString("strPlane"), false);
                    mv.Document.ToolStack.Push(tool, true);
                }
            }
        }

        /// <summary>
        /// Three tools are stacked in order: grid-element insertion, then the facade polygon, then
        /// ToolChoosePlaneAndElement on top.
        /// </summary>
        private void InsertElementToolClick_Polygon(IView mv, Guid toolId)
        {
            if (mv == null || mv.Document == null || !mv.IsGraphicView) return;

            ToolInsertGridElement toolInsert = new ToolInsertGridElement(mv.Document, mv.ActiveFoil, Strings.strPlane);
            mv.Document.ToolStack.Push(toolInsert, true);
            Tool toolPolygon = new ToolFacadePolygon(mv.Document, mv.ActiveFoil, Strings.strPolygon);
            mv.Document.ToolStack.Push(toolPolygon, true);
            Tool tool = new ToolChoosePlaneAndElement(mv.Document, mv.ActiveFoil, Strings.strPolygon);
            mv.Document.ToolStack.Push(tool, true);
        }

        /// <summary>
        /// Rectangle counterpart of the polygon handler, using ToolFacadeRectangle and the
        /// create-rectangle string.
        /// </summary>
        private void InsertElementToolClick_Rectangle(IView mv, Guid toolId)
        {
            if (mv != null && mv.IsGraphicView && mv.Document != null)
            {
                ToolInsertGridElement toolInsert = new ToolInsertGridElement(mv.Document, mv.ActiveFoil, Strings.strPlane);
                mv.Document.ToolStack.Push(toolInsert, true);
                Tool toolPolygon = new ToolFacadeRectangle(mv.Document, mv.ActiveFoil, Strings.strCreateRectangle, null);
                mv.Document.ToolStack.Push(toolPolygon, true);
                Tool tool = new ToolChoosePlaneAndElement(mv.Document, mv.ActiveFoil, Strings.strCreateRectangle);
                mv.Document.ToolStack.Push(tool, true);
            }
        }

        /// <summary>
        /// Pushes a ToolEditGridField for the view's document and active foil.
        /// </summary>
        private void EditElement_click(IView mv, Guid toolId)
        {
            ToolEditGridField toolEditElement = new ToolEditGridField(mv.Document, mv.ActiveFoil);
            mv.Document.ToolStack.Push(toolEditElement, true);
        }

        private void PrintRasterElementsReportClick(IView mv, string toolName)
        {
            PrintRasterElementsReport();
        }

        /// <summary>
        /// Builds a BaseSurface from the picked contours, ids and plane, shows its dialog, and
        /// inserts it only when the dialog returns OK.
        /// </summary>
        internal static void InsertSurface(Tool tool, Poly3ExList contours, List<Guid> ids, Plane plane)
        {
            // Redraws are suspended while the dialog runs; the returned flag records whether this
            // call disabled them, so the finally block re-enables views only in that case,
            // including after an exception.
            bool viewsDisabled = tool.Document.DisableAllViewMans(ViewManEnableToggleFlags.NoRedraw);
            try
            {
                // The tool's first property object supplies the settings; when the tool has none,
                // a new SurfaceProperties with its defaults is used.
                SurfaceProperties properties = tool.Properties.Count == 0 ? new SurfaceProperties() : (SurfaceProperties)tool.Properties[0];
                BaseSurface surface = new BaseSurface(tool.Document, contours, properties, ids, plane);
                if (surface.ShowDialog() == DialogResult.OK)
                {
                    // Insertion goes to the application's active document, on the tool's foil,
                    // with a resource string as description.
                    CyCore.Application.ActiveDocument.Insert(surface, tool.Foil, ResourceHelper.GetString("strInsertSurface"));
                }
            }
            catch (Exception ex)
            {
                // Exceptions are logged and not rethrown, so the caller gets no sign of failure.
                Logging.Log(null, ex);
            }
            finally
            {
                if (viewsDisabled)
                {
                    tool.Document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Produces the 3D outline for polygon nr of the first contour entry: flatten to XY,
        /// subtract masks when nr is 0, rotate the start point, offset borders, clip, and return
        /// with a fixed orientation.
        /// </summary>
        internal static Geo3D.Poly3 ibReload(SurfaceContour borderData, Poly3ExList contour, int nr)
        {
            Geo3D.Poly3 surfacePoly = new Geo3D.Poly3();
            // contour[0] supplies the outline to work on; entries from index 1 on are used only as
            // masks below.
            contour[0][nr].CopyValuesTo(surfacePoly);

            // Convert all Points to 2D
            Geo2D.Poly2 surfacePoly2 = new Geo2D.Poly2();
            // Each point keeps only x and y, so all clipping below happens in the XY plane.
            foreach (Vector3 pt in surfacePoly.Points)
            {
                surfacePoly2.Points.Add(new Vector2(pt.x, pt.y));
            }

            // borderS is a separate copy, so mask subtraction and border offsets leave
            // surfacePoly2 untouched for the later clip against it.
            Geo2D.Poly2 borderS = new Geo2D.Poly2(surfacePoly2); //store all surfaces outline

            // Masks are subtracted only for polygon 0; any other nr keeps its outline whole. Each
            // mask contributes its first polygon, and only the first piece of each Difference
            // result is kept, so a mask that splits the outline leaves a single part.
            if (nr == 0)
            {
                // Now clip all masked outlines
                for (int i = 1; i < contour.Count; i++)
                {
                    Geo3D.Poly3 cuPoly = new Geo3D.Poly3(contour[i][0]);
                    Geo2D.Poly2 curPoly2 = new Geo2D.Poly2();
                    foreach (Vector3 pt in cuPoly.Points)
                    {
                        curPoly2.Points.Add(new Vector2(pt.x, pt.y));
                    }

                    borderS = Geo2D.Poly2Clipper.Clip(Geo2D.Poly2Clipper.OperationType.Difference, borderS, curPoly2)[0];
                }
            }

            // Closing and reordering before simplification puts the start vertex at the lower-left
            // point chosen by MyQQZClipping, and SetBorders then reads edges in that order.
            borderS.Closed = true;
            borderS = MyQQZClipping(borderS);
            borderS.Winding = WindingRule.UpDown;

            borderS.RemoveUnnecessaryPoints();

            // Default result is the unclipped flattened outline, kept when neither clip below
            // runs.
            Poly2List result = new Poly2List();
            result.Add(surfacePoly2);

            // Edges are offset only when some border is nonzero; with all four zero, borderS keeps
            // its shape.
            if (borderData.LeftBorder != 0 || borderData.RightBorder != 0 || borderData.LowerBorder != 0 || borderData.UpperBorder != 0)
            {
                SetBorders(borderS, borderData);
            }

            // With at least three points, result becomes borderS minus the outline, and then
            // borderS intersected with the first piece of that difference; each step keeps only
            // result[0].
            if (borderS.Points.Count > 2)
                result = Geo2D.Poly2Clipper.Clip(Geo2D.Poly2Clipper.OperationType.Difference, borderS, surfacePoly2);

            if (borderS.Points.Count > 2 && result.Count > 0)
                result = Geo2D.Poly2Clipper.Clip(Geo2D.Poly2Clipper.OperationType.Intersection, borderS, result[0]);

            // Compute the 3D polyline

            if (result == null || result.Count == 0)
                surfacePoly = new Geo3D.Poly3(new Geo3D.Poly3(surfacePoly2));
            else
                surfacePoly = new Geo3D.Poly3(new Geo3D.Poly3(result[0]));

            // After simplification, a polygon with three or more points is reversed when its
            // winding is UpDown; polygons with fewer points are returned unchanged.
            surfacePoly.RemoveUnnecessaryPoints();
            if (surfacePoly.Points.Count > 2)
            {
                if (surfacePoly.Winding == WindingRule.UpDown)
                {
                    surfacePoly.Revert();
                }
            }
            return surfacePoly;
        }

        /// <summary>
        /// Returns a new closed polygon with the same points in the same cyclic order, rotated to
        /// start at the leftmost, then lowest, vertex. Example: (2,0),(0,3),(0,1),(4,4); the first
        /// pass picks (0,3), the first point at the smallest x, and the second pass moves to (0,1),
        /// same x and lower y; startPos 2 gives (0,1),(4,4),(2,0),(0,3). DownUp winding is set on
        /// the input, not on the returned polygon.
        /// </summary>
        internal static Geo2D.Poly2 MyQQZClipping(Geo2D.Poly2 plFac)
        {
            // set initial winding
            plFac.Winding = WindingRule.DownUp;

            // Starting value for the minimum search; a point replaces it only when its x is
            // smaller.
            Vector2 A = new Vector2(9999, 9999);
            // search for the lower left corner

            for (int i = 0; i < plFac.Points.Count; i++)
            {
                // Strict less-than keeps the first point met among points with equal x.
                if (plFac.Points[i].x < A.x)
                    A = plFac.Points[i];
            }

            // Search for the point which is lower one than A 
            for (int i = 0; i < plFac.Points.Count; i++)
            {
                // check if next point on the left, but not on 
                // the bottom 
                if (CyMath.Util.Round(plFac.Points[i].y, 4) < CyMath.Util.Round(A.y, 4) && CyMath.Util.Round(plFac.Points[i].x, 4) == CyMath.Util.Round(A.x, 4))
                    A = plFac.Points[i];
            }
            // The second pass compared coordinates rounded to 4 decimals, so points within that
            // rounding of A's x count as the same column; IndexOf then gives A's first position in
            // the list.
            int startPos = plFac.Points.IndexOf(A);

            // Construct the HATCH
            Poly2 p = new Poly2();
            for (int i = startPos; i < plFac.Points.Count; i++)
            {
                p.Points.Add(plFac.Points[i]);
            }
            for (int i = 0; i < startPos; i++)
            {
                p.Points.Add(plFac.Points[i]);
            }
            p.Closed = true;
            return p;
        }

        /// <summary>
        /// Computes one offset per edge from its direction and moves all edges in parallel in one
        /// call. An edge rising more than it runs gets the left border; one running right more than
        /// it rises or falls gets the upper border; one falling more than it runs gets the right
        /// border; every other edge, including leftward ones, exact 45-degree edges and zero-length
        /// edges, gets the lower border. Example: (0,0)-(0,5) left, (0,0)-(5,1) upper, (5,5)-(5,0)
        /// right, (5,0)-(0,0) lower.
        /// </summary>
        internal static void SetBorders(Geo2D.Poly2 hatch, SurfaceContour partData)
        {
            // A polygon with no edges is returned untouched.
            if (hatch.EdgeCount < 1)
                return;

            // Construct the start polygon.
            Geo2D.Line2 line = new Geo2D.Line2();

            // One width per edge, filled in GetEdge order and passed as a whole to
            // MoveEdgesParallelEx.
            double[] widthX = new double[hatch.EdgeCount];
            for (int i = 0; i < hatch.EdgeCount; i++)
            {
                hatch.GetEdge(i, line);
                double difX = line.p2.x - line.p1.x;
                double difY = line.p2.y - line.p1.y;

                if (difX < 0 && difY > 0 && difY > CyMath.Util.Abs(difX) || difX >= 0 && difY > 0 && difY > difX)
                {
                    // Inverted swaps left with right and upper with lower; InnerContour negates
                    // the width, so the edge moves the opposite way.
                    if (!partData.Inverted)
                    {
                        widthX[i] = partData.InnerContour ? -partData.LeftBorder : partData.LeftBorder;
                    }
                    else
                    {
                        widthX[i] = partData.InnerContour ? -partData.RightBorder : partData.RightBorder;
                    }
                }

                else if (difX > 0 && difY > 0 && difX > difY || difX > 0 && difY <= 0 && difX > CyMath.Util.Abs(difY))
                {
                    if (!partData.Inverted)
                    {
                        widthX[i] = partData.InnerContour ? -partData.UpperBorder : partData.UpperBorder;
                    }
                    else
                    {
                        widthX[i] = partData.InnerContour ? -partData.LowerBorder : partData.LowerBorder;
                    }
                }

                else if (difX > 0 && difY < 0 && difX < CyMath.Util.Abs(difY) || difX <= 0 && difY < 0 && CyMath.Util.Abs(difX) < CyMath.Util.Abs(difY))
                {
                    if (!partData.Inverted)
                    {
                        widthX[i] = partData.InnerContour ? -partData.RightBorder : partData.RightBorder;
                    }
                    else
                    {
                        widthX[i] = partData.InnerContour ? -partData.LeftBorder : partData.LeftBorder;
                    }
                }
                else
                {
                    if (!partData.Inverted)
                    {
                        widthX[i] = partData.InnerContour ? -partData.LowerBorder : partData.LowerBorder;
                    }
                    else
                    {
                        widthX[i] = partData.InnerContour ? -partData.UpperBorder : partData.UpperBorder;
                    }
                }
            }
            // All edges are moved in a single call with their own widths.
            hatch.MoveEdgesParallelEx(widthX);
        }

        /// <summary>
        /// Built on first read from the facade configuration's Mounting category and cached in the
        /// static field; nothing shown here clears it, so later configuration changes are not
        /// reread.
        /// </summary>
        internal static List<BaseMountingSystem> AvailableMountingSystems
        {
            get
            {
                if (AvailableMountingSystems_backing == null)
                {
                    AvailableMountingSystems_backing = new List<BaseMountingSystem>();

                    CyConfigCategory profileCategory = GlobalConfig.FacadeConfig.Categories["Mounting"];
                    CyConfigCategory systemsCategory = profileCategory.Categories["Systems"];

                    // Every entry under Mounting/Profiles becomes a MountingProfileItem; option
                    // values are cast directly, so each entry needs ProductId, Name, ItemFile,
                    // Offset and MountingDirection of the expected types.
                    List<MountingSystemItem> allprofiles = new List<MountingSystemItem>();
                    // "ProductId";     "Name";     "ItemFile"; "Offset"
                    foreach (CyConfigCategory c in profileCategory.Categories["Profiles"].Categories)
                    {
                        MountingProfileItem prof = new MountingProfileItem((string)c.Options["ProductId"].Value)
                        {
                            Name = c.Options["Name"].Value.ToString(),
                            ItemFile = (string)c.Options["ItemFile"].Value,
                            Offset = (Vector3)c.Options["Offset"].Value,
                            MountingDirection = (GridElements.Enums.MountingDirection)c.Options["MountingDirection"].Value
                        };

                        allprofiles.Add(prof);
                    }

                    for (int s = 0; s < systemsCategory.Categories.Count; s++)
                    {
                        CyConfigCategory systemCategory = systemsCategory.Categories[s];
                        string name = systemCategory.GetValue<string>("Name", systemCategory.ItemName);
                        // A system is identified by its category ItemName; the Name option
                        // supplies the display name, with ItemName passed to GetValue as the
                        // fallback.
                        BaseMountingSystem sys = new BaseMountingSystem(systemCategory.ItemName)
                        {
                            Name = systemCategory.GetValue<string>("Name", systemCategory.ItemName)
                        };

                        // Each profile group lists profile identifiers as option ItemNames and is
                        // skipped when missing. Find returns null for an unknown identifier, the
                        // is-pattern then fails, and that entry is dropped; iSearch gives the
                        // lambda its own copy of the index.
                        CyConfigCategory profileFiles = systemCategory.Categories["SingleProfiles"];
                        if (profileFiles != null)
                        {
                            for (int i = 0; i < profileFiles.Options.Count; i++)
                            {
                                int iSearch = i;
                                if (allprofiles.Find(a => a.Identifier == profileFiles.Options[iSearch].ItemName) is MountingProfileItem profile)
                                    sys.SingleProfiles.Add(profile);
                            }
                        }

                        CyConfigCategory profileFilesH = systemCategory.Categories["ProfileFilesH"];
                        if (profileFilesH != null)
                        {
                            for (int i = 0; i < profileFilesH.Options.Count; i++)
                            {
                                int iSearch = i;
                                if (allprofiles.Find(a => a.Identifier == profileFilesH.Options[iSearch].ItemName) is MountingProfileItem profile)
                                    sys.ProfilesH.Add(profile);
                            }
                        }

                        CyConfigCategory profileFilesV = systemCategory.Categories["ProfileFilesV"];
                        if (profileFilesV != null)
                        {
                            for (int i = 0; i < profileFilesV.Options.Count; i++)
                            {
                                int iSearch = i;
                                if (allprofiles.Find(a => a.Identifier == profileFilesV.Options[iSearch].ItemName) is MountingProfileItem profile)
                                    sys.ProfilesV.Add(profile);
                            }
                        }
                        // A system is added even when all three profile groups are missing or
                        // match nothing.
                        AvailableMountingSystems_backing.Add(sys);
                    }
                }
                return AvailableMountingSystems_backing;
            }
        }

        internal static void ComputeElement(CyCore.Document document, SurfaceGridElement gridElement)
        {
        }

        /// <summary>
        /// On a visibility change, while initialized is false and the control is visible, the
        /// control's grandparent is set to the control's width plus 5; a hidden control, or one
        /// with fewer than two parent levels, is left alone.
        /// </summary>
        private void ibPanel(object sender, System.EventArgs e)
        {
            Control c = sender as Control;
            if (!initialized)
            {
                if (c?.Parent?.Parent != null && c.Visible)
                {
                    c.Parent.Parent.Width = c.Width + 5;
                }
            }
        }

        /// <summary>
        /// Handles the panel's Enter event by clearing initialized, so the next visibility change
        /// resizes the container again.
        /// </summary>
        private void OnDeleted(object sender, System.EventArgs e)
        {
            initialized = false;
        }

        /// <summary>
        /// Returns without showing anything when the active document has no environment or the
        /// AllNoGroups search finds no SurfaceGridElement. The report is built around the dialog's
        /// data object before the dialog opens and is written as a quick view only on OK.
        /// </summary>
        public static void PrintRasterElementsReport()
        {
            BEnvironment environment = AECManager.GetEnvironment(CyCore.Application.ActiveDocument);
            if (environment == null)
                return;
            if (environment.GetObjects(ObjectSearchScope.AllNoGroups, null, typeof(SurfaceGridElement)).Count == 0)
                return;

            RasterElementReportUserInterface data = new RasterElementReportUserInterface();
            RasterElementReport report = new RasterElementReport(data);

            if (data.ShowDialog((IWin32Window)CyCore.Application.MDIParent) == DialogResult.OK)
            {
                report.Write(ExportMode.QuickView);
            }
        }

        /// <summary>
        /// Hides the parts-list toolbox item by the key stored in Initialize; Initialize has to
        /// have run first for the key to be set.
        /// </summary>
        public void OnStartup()
        {
            // Hide the toolbox item
            CyCore.Application.MDIParent.HideToolboxItem(ToolBoxKey);
        }

        public bool ShowOnStartup
        {
            get { return true; }
        }
    }

}
