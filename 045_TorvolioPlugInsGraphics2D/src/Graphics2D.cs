/*
 * Registers a 2D drawing plug-in with the host: a tool category for points, lines, arrows,
 * circles, rectangles, ellipses, arcs, polygons, triangles and images, plus five edit tools for
 * copying parallel, trimming, splitting and building contours. Initialize first fills the shared
 * static image list, because every tool description refers to images by the indices that list
 * hands out. It then builds each tool with its how-tools, registers a properties object per base
 * object type and hands everything to the host. Each click handler checks the active view, builds
 * a Tool and pushes it onto that document's ToolStack. OnAddingDialogPages, hooked to a static
 * event, picks one property page per properties object.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyPlugIn;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.PlugIn;
using Torvolio.PrilaZo;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PlugIns.Graphics2D.Arrows;
using Torvolio.PlugIns.Graphics2D.Editing;
using Application = Torvolio.CyCore.Application;
using Image = System.Drawing.Image;

namespace Torvolio.PlugIns.Graphics2D
{
    /// <summary>
    /// Plug-in entry type; its four metadata strings are per instance and read once in the
    /// constructor, while the image list and all image indices are static and shared by every
    /// instance, so each new LoadImageList run refills them for all.
    /// </summary>
    public class Graphics2D : IPlugIn
    {
        /// <summary>
        /// One instance of the image list.
        /// </summary>
        private static readonly ImageList _toolsImageList = new();

        /// <summary>
        /// Author text from this plug-in's resources, returned unchanged by Author; the other three
        /// metadata fields below work the same way.
        /// </summary>
        private readonly string _author;

        /// <summary>
        /// Description of the PlugIn.
        /// </summary>
        private readonly string _description;

        /// <summary>
        /// Name of the PlugIn.
        /// </summary>
        private readonly string _name;

        /// <summary>
        /// Version of the PlugIn.
        /// </summary>
        private readonly string _version;

        /// <summary>
        /// Index of the category icon in _toolsImageList; as the first image added after the list
        /// is cleared it comes out as 0. The ribbon category and all five edit tools show this
        /// icon.
        /// </summary>
        private static int _imageIndexCategoryGraphics2D;

        private static int _imageIndexPoint;
        /// <summary>
        /// The how-tool indices pair with the main tool index above them; a ToolsData only stores
        /// the number, so the list and the index must come from the same LoadImageList run.
        /// </summary>
        private static int _imageIndexPointHow1;
        private static int _imageIndexLine;
        private static int _imageIndexLineHow1;
        private static int _imageIndexLineHow2;
        /// <summary>
        /// Arc indices are loaded after the line images, at positions 6 to 9, although the arc tool
        /// comes after circle, rectangle and ellipse in the toolbox.
        /// </summary>
        private static int _imageIndexArc;
        private static int _imageIndexArcHow1;
        private static int _imageIndexArcHow2;
        private static int _imageIndexArcHow3;
        private static int _imageIndexCircle;
        private static int _imageIndexCircleHow1;
        private static int _imageIndexCircleHow2;
        private static int _imageIndexCircleHow3;
        /// <summary>
        /// Polygon images take positions 14 to 17; _imageIndexPolygonHow2, at 16, is also the icon
        /// of the LineHow3 line-path how-tool.
        /// </summary>
        private static int _imageIndexPolygon;
        private static int _imageIndexPolygonHow1;
        private static int _imageIndexPolygonHow2;
        private static int _imageIndexPolygonHow3;
        /// <summary>
        /// Rectangle images take positions 18 to 20: the main tool and its two how-tools.
        /// </summary>
        private static int _imageIndexRect;
        private static int _imageIndexRectHow1;
        private static int _imageIndexRectHow2;
        /// <summary>
        /// The "Oval" indices hold the Ellipse images and belong to the ellipse tool and its three
        /// how-tools.
        /// </summary>
        private static int _imageIndexOval;
        private static int _imageIndexOvalHow1;
        private static int _imageIndexOvalHow2;
        private static int _imageIndexOvalHow3;
        /// <summary>
        /// Image tool indices, at positions 25 to 27, for the main tool and its two how-tools.
        /// </summary>
        private static int _imageIndexImage;
        private static int _imageIndexImageHow1;
        private static int _imageIndexImageHow2;
        /// <summary>
        /// Edit tool icons start here at position 28, after all creation tool images, and are
        /// passed to ModificationToolbarAddTool rather than to the category.
        /// </summary>
        private static int _imageIndexParallelObjeckts;
        private static int _imageIndexTrimLines;
        private static int _imageIndexTrimTwoLines;
        private static int _imageIndexSplitLines;
        private static int _imageIndexCreateContour;
        /// <summary>
        /// Triangle icons are loaded after the edit icons; the isosceles one is used both for the
        /// triangle main tool and its isosceles how-tool.
        /// </summary>
        private static int _imageIndexTriangleEquilateral;
        private static int _imageIndexTriangleIsosceles;
        /// <summary>
        /// Arrow icons, the last two images loaded (35 and 36), belong to the arrow how-tools that
        /// sit under the line tool.
        /// </summary>
        private static int _imageIndexArrow;
        private static int _imageIndexArrowAngled;

        /// <summary>
        /// Reads the display name, description and author from this plug-in's resources and takes
        /// the version from the assembly that contains this code, so the host can show them before
        /// Initialize runs.
        /// </summary>
        public Graphics2D()
        {
            // Get attributes of this plugin
            _name = ResourceHelper.GetString("PlugInName");
            _description = ResourceHelper.GetString("PlugInDescription");
            _author = ResourceHelper.GetString("PlugInAuthor");
            // The null-forgiving operator only silences the nullable warning; if the assembly name
            // carried no version, ToString here would throw.
            _version = Assembly.GetExecutingAssembly().GetName().Version!.ToString();
        }

        /// <summary>
        /// Called by the host with its plug-in interface; the order matters: images first, then the
        /// tool category with properties registrations, then the category hand-over, dialog hook,
        /// option controls and finally the edit tools with their type filters and shortcuts.
        /// </summary>
        public void Initialize(IPlugInHost plugInHost)
        {
            // Load all necessary images
            LoadImageList();

            #region Graphics2D Tools

            // Category with tools
            CategoryToolsData categoryAndTools = new(ResourceHelper.GetGuid("Graphics2D"))
            {
                CategoryPlugIn = this,
                CategoryAndToolsImageList = _toolsImageList,
                CategoryImageIndex = _imageIndexCategoryGraphics2D,
                CategoryName = ResourceHelper.GetString("CategoryName"),
                CategoryToolTipText = ResourceHelper.GetString("CategoryName"),
                CategoryTools = new ToolsDataList()
            };

            // Tools
            #region Add Point to the ToolBox

            ToolsData tool = new(ResourceHelper.GetGuid("Point1"))
            {
                ToolName = ResourceHelper.GetString("Point1"),
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolImageIndex = _imageIndexPoint,
                ToolTipText = ResourceHelper.GetString("Point1"),
                SubOrHowTools = new ToolsDataList(),
            };
            // The point tool joins the category before its object type is attached and its
            // how-tool added; the list holds the same ToolsData object, so the later changes still
            // show up in the category.
            categoryAndTools.CategoryTools.Add(tool);

            // Subtools for Point
            ToolsData howTool = new(ResourceHelper.GetGuid("PointHow1"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("PointHow1"),
                ToolTipText = ResourceHelper.GetString("PointHow1"),
                ToolImageIndex = _imageIndexPointHow1,
                ToolClickHandler = OnMenuPointTool1
            };
            // Ties the point tool to BasePoint objects; every AttachToBaseObjectType call in this
            // method passes 0 as the second argument.
            tool.AttachToBaseObjectType(typeof(BasePoint), 0);

            // Add the How-Tool to the first tool
            tool.SubOrHowTools.Add(howTool);

            // Register special Properties-Class with PlugInHost
            BaseProperties pointProperties = new Point2DProperties(typeof(BasePoint), 0);
            // Registers the point properties object for BasePoint; when a dialog later raises
            // AddingDialogPages with it, OnAddingDialogPages adds the Point2D property page.
            plugInHost.RegisterBasePropertiesObject(pointProperties);

            #endregion

            #region Add Line to the ToolBox

            // Create the line tool
            tool = new ToolsData(ResourceHelper.GetGuid("Line1"))
            {
                ToolName = ResourceHelper.GetString("Line1"),
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolImageIndex = _imageIndexLine,
                ToolTipText = ResourceHelper.GetString("Line1"),
                SubOrHowTools = new ToolsDataList()
            };
            // Ties the line tool to BaseLine; its how-tools below are kept in the order they are
            // added: simple line, line path, parallel line, arrow, angled arrow.
            tool.AttachToBaseObjectType(typeof(BaseLine), 0);
            categoryAndTools.CategoryTools.Add(tool);

            // Line tool
            howTool = new ToolsData(ResourceHelper.GetGuid("LineHow1"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("LineHow1"),
                ToolTipText = ResourceHelper.GetString("LineHow1"),
                ToolImageIndex = _imageIndexLineHow1,
                ToolClickHandler = OnMenuLineTool1
            };
            // First line how-tool, OnMenuLineTool1, pushes a plain LineTool.
            tool.SubOrHowTools.Add(howTool);

            // Alternative line tool
            howTool = new ToolsData(ResourceHelper.GetGuid("LineHow3"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("LineHow3"),
                ToolTipText = ResourceHelper.GetString("LineHow3"),
                ToolImageIndex = _imageIndexPolygonHow2,
                ToolClickHandler = OnMenuLineTool4
            };
            // The line-path how-tool uses the polygon-opened icon and pushes a LinePathTool with
            // an opened polygon type through OnMenuLineTool4.
            tool.SubOrHowTools.Add(howTool);

            // Line tool with help of parallel lines
            howTool = new ToolsData(ResourceHelper.GetGuid("LineHow2"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("LineHow2"),
                ToolTipText = ResourceHelper.GetString("LineHow2"),
                ToolImageIndex = _imageIndexLineHow2,
                ToolClickHandler = OnMenuLineTool3
            };
            // Third line how-tool pushes LineToolParallel through OnMenuLineTool3.
            tool.SubOrHowTools.Add(howTool);

            // Register LineProperties with PlugInHost
            BaseProperties lineProperties = new Line2DProperties(typeof(BaseLine), 0);
            // Line properties are registered for BaseLine here and again for BaseLinePath below,
            // so both object types get the Line2D page in OnAddingDialogPages.
            plugInHost.RegisterBasePropertiesObject(lineProperties);

            // Register LineProperties with PlugInHost
            BaseProperties lineProperties2 = new Line2DProperties(typeof(BaseLinePath), 0);
            // Second Line2DProperties instance, for BaseLinePath, with the same 0 argument as the
            // BaseLine one; LineProperties.LoadUserTypes runs right after it.
            plugInHost.RegisterBasePropertiesObject(lineProperties2);

            // Register special line types
            LineProperties.LoadUserTypes();

            // Arrow-line tool
            howTool = new ToolsData(ResourceHelper.GetGuid("SimpleArrow"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("Arrow"),
                ToolTipText = ResourceHelper.GetString("LineHow1"),
                ToolImageIndex = _imageIndexArrow,
                ToolClickHandler = OnMenuToolArrow
            };
            // The arrow how-tool is added to the line tool, not to a category of its own; its
            // tooltip reuses the LineHow1 string while its name comes from the Arrow string.
            tool.SubOrHowTools.Add(howTool);

            // Angled arrow-line tool
            ToolsData howAngledArrowTool = new(ResourceHelper.GetGuid("AngledArrow"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("ArrowAngled"),
                ToolTipText = ResourceHelper.GetString("LineHow1"),
                ToolImageIndex = _imageIndexArrowAngled,
                ToolClickHandler = OnMenuToolArrowAngled
            };
            // The angled arrow how-tool is held in its own variable but is added to the line tool
            // exactly like the other how-tools.
            tool.SubOrHowTools.Add(howAngledArrowTool);

            // Register BaseArrowProperties with PlugInHost
            BaseProperties baseArrowProperties = new BaseArrowProperties(typeof(BaseArrow), 0);
            // Registers properties for BaseArrow; OnAddingDialogPages keeps the arrow page apart
            // by excluding BaseArrowProperties from its fill-page branch.
            plugInHost.RegisterBasePropertiesObject(baseArrowProperties);
            #endregion

            #region Add Circle to the ToolBox

            // Circle tool
            tool = new ToolsData(ResourceHelper.GetGuid("Circle1"))
            {
                ToolName = ResourceHelper.GetString("Circle1"),
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolImageIndex = _imageIndexCircle,
                ToolTipText = ResourceHelper.GetString("Circle1"),
                SubOrHowTools = new ToolsDataList()
            };
            // Ties the circle tool to BaseCircle; its three how-tools choose centre, diameter or
            // three-point input in their handlers.
            tool.AttachToBaseObjectType(typeof(BaseCircle), 0);
            // The circle tool is added to the category right after the line tool, so the toolbox
            // order follows the order of these Add calls.
            categoryAndTools.CategoryTools.Add(tool);

            // Circle by middle
            howTool = new ToolsData(ResourceHelper.GetGuid("CircleHow1"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("CircleHow1"),
                ToolTipText = ResourceHelper.GetString("CircleHow1"),
                ToolImageIndex = _imageIndexCircleHow1,
                ToolClickHandler = OnMenuToolCircle1
            };
            // Centre-based circle how-tool, handled by OnMenuToolCircle1 with CircleType.CENTER.
            tool.SubOrHowTools.Add(howTool);

            // Circle by diameter
            howTool = new ToolsData(ResourceHelper.GetGuid("CircleHow2"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("CircleHow2"),
                ToolTipText = ResourceHelper.GetString("CircleHow2"),
                ToolImageIndex = _imageIndexCircleHow2,
                ToolClickHandler = OnMenuToolCircle2
            };
            // Diameter circle how-tool, handled by OnMenuToolCircle2 with CircleType.DIAMETER.
            tool.SubOrHowTools.Add(howTool);

            // Circle by three points
            howTool = new ToolsData(ResourceHelper.GetGuid("CircleHow3"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("CircleHow3"),
                ToolTipText = ResourceHelper.GetString("CircleHow3"),
                ToolImageIndex = _imageIndexCircleHow3,
                ToolClickHandler = OnMenuToolCircle3
            };
            // Three-point circle how-tool, handled by OnMenuToolCircle3 with CircleType.THREEPNT.
            tool.SubOrHowTools.Add(howTool);

            // Register Filled2DType.CENTERED with PlugInHost
            BaseProperties circleProperties = new Filled2DProperties(
                typeof (BaseCircle), 0, Filled2DType.CENTERED);
            // Circles use the generic Filled2DProperties with the CENTERED fill type, so they get
            // the fill page in OnAddingDialogPages.
            plugInHost.RegisterBasePropertiesObject(circleProperties);
            #endregion

            #region Add Rect to the ToolBox

            // Rect tool
            tool = new ToolsData(ResourceHelper.GetGuid("Rect1"))
            {
                ToolName = ResourceHelper.GetString("Rect1"),
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolImageIndex = _imageIndexRect,
                ToolTipText = ResourceHelper.GetString("Rect1"),
                SubOrHowTools = new ToolsDataList()
            };
            // Ties the rectangle tool to BaseRect; two properties objects are registered for this
            // one type further down.
            tool.AttachToBaseObjectType(typeof(BaseRect), 0);
            // The rectangle tool follows the circle tool in the category list.
            categoryAndTools.CategoryTools.Add(tool);

            // Rect by middle
            howTool = new ToolsData(ResourceHelper.GetGuid("RectHow1"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("RectHow1"),
                ToolTipText = ResourceHelper.GetString("RectHow1"),
                ToolImageIndex = _imageIndexRectHow1,
                ToolClickHandler = OnMenuToolRect1
            };
            // Middle-based rectangle how-tool, handled by OnMenuToolRect1 with RectType.MIDDLE.
            tool.SubOrHowTools.Add(howTool);

            // Rect by lower right, upper left
            howTool = new ToolsData(ResourceHelper.GetGuid("RectHow2"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("RectHow2"),
                ToolTipText = ResourceHelper.GetString("RectHow2"),
                ToolImageIndex = _imageIndexRectHow2,
                ToolClickHandler = OnMenuToolRect2
            };
            // Two-corner rectangle how-tool, handled by OnMenuToolRect2 with
            // RectType.LOWERRIGHTUPPERLEFT.
            tool.SubOrHowTools.Add(howTool);

            // Register Filled2DType.QUADRANGLE with PlugInHost
            BaseProperties rectProperties = new Filled2DProperties(
                typeof(BaseRect), 0, Filled2DType.QUADRANGLE);
            // First of two BaseRect registrations: the fill properties with the QUADRANGLE type,
            // which yields the fill page.
            plugInHost.RegisterBasePropertiesObject(rectProperties);

            // Register rounded BaseRect with PlugInHost
            BaseRectRoundedProperties rectRoundedProperties = new(typeof(BaseRect), 0);
            // Second BaseRect registration; a dialog raising AddingDialogPages for it gets the
            // rounded-rectangle page, the last branch of OnAddingDialogPages.
            plugInHost.RegisterBasePropertiesObject(rectRoundedProperties);
            #endregion

            #region Add Oval to the ToolBox

            // Ellipse tool
            tool = new ToolsData(ResourceHelper.GetGuid("Ellipse1"))
            {
                ToolName = ResourceHelper.GetString("Ellipse1"),
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolImageIndex = _imageIndexOval,
                ToolTipText = ResourceHelper.GetString("Ellipse1"),
                SubOrHowTools = new ToolsDataList()
            };
            // Ties the ellipse tool to BaseEllipse; its images are the ones stored in the Oval
            // index fields.
            tool.AttachToBaseObjectType(typeof(BaseEllipse), 0);
            // The ellipse tool follows the rectangle tool in the category list.
            categoryAndTools.CategoryTools.Add(tool);

            // Ellipse by middle
            howTool = new ToolsData(ResourceHelper.GetGuid("EllipseHow1"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("EllipseHow1"),
                ToolTipText = ResourceHelper.GetString("EllipseHow1"),
                ToolImageIndex = _imageIndexOvalHow1,
                ToolClickHandler = OnMenuToolOval1
            };
            // Centre-based ellipse how-tool, handled by OnMenuToolOval1.
            tool.SubOrHowTools.Add(howTool);

            // Ellipse by diameter
            howTool = new ToolsData(ResourceHelper.GetGuid("EllipseHow2"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("EllipseHow2"),
                ToolTipText = ResourceHelper.GetString("EllipseHow2"),
                ToolImageIndex = _imageIndexOvalHow2,
                ToolClickHandler = OnMenuToolOval2
            };
            // Diameter ellipse how-tool, handled by OnMenuToolOval2.
            tool.SubOrHowTools.Add(howTool);

            // Ellipse by three points
            howTool = new ToolsData(ResourceHelper.GetGuid("EllipseHow3"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("EllipseHow3"),
                ToolTipText = ResourceHelper.GetString("EllipseHow3"),
                ToolImageIndex = _imageIndexOvalHow3,
                ToolClickHandler = OnMenuToolOval3
            };
            // Third ellipse how-tool, handled by OnMenuToolOval3 with the Diameter2PntsTool type.
            tool.SubOrHowTools.Add(howTool);

            // Register Filled2DType.OVAL with PlugInHost
            BaseProperties ovalProperties = new Filled2DProperties(typeof(BaseEllipse), 0, Filled2DType.Ellipse);
            // Ellipses use Filled2DProperties with the Ellipse fill type, so they also get the
            // fill page.
            plugInHost.RegisterBasePropertiesObject(ovalProperties);
            #endregion

            #region Add Arc to the ToolBox

            // Arc tool
            tool = new ToolsData(ResourceHelper.GetGuid("Arc1"))
            {
                ToolName = ResourceHelper.GetString("Arc1"),
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolImageIndex = _imageIndexArc,
                ToolTipText = ResourceHelper.GetString("Arc1"),
                SubOrHowTools = new ToolsDataList()
            };
            // Ties the arc tool to BaseArc; all three arc how-tools pass 3 to ArcTool and differ
            // only in ArcType.
            tool.AttachToBaseObjectType(typeof(BaseArc), 0);
            // The arc tool follows the ellipse tool in the category list.
            categoryAndTools.CategoryTools.Add(tool);

            // Arc by tow outer points and one in the middle
            howTool = new ToolsData(ResourceHelper.GetGuid("ArcHow1"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("ArcHow1"),
                ToolTipText = ResourceHelper.GetString("ArcHow1"),
                ToolImageIndex = _imageIndexArcHow1,
                ToolClickHandler = OnMenuToolArc1
            };
            // Outer-and-one arc how-tool, handled by OnMenuToolArc1.
            tool.SubOrHowTools.Add(howTool);

            // Arc by middle and borders
            howTool = new ToolsData(ResourceHelper.GetGuid("ArcHow2"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("ArcHow2"),
                ToolTipText = ResourceHelper.GetString("ArcHow2"),
                ToolImageIndex = _imageIndexArcHow2,
                ToolClickHandler = OnMenuToolArc2
            };
            // Arc how-tool handled by OnMenuToolArc2, which uses ArcType.START_START_RADIUS.
            tool.SubOrHowTools.Add(howTool);

            // Arc by starting, end and gain angle
            howTool = new ToolsData(ResourceHelper.GetGuid("ArcHow3"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("ArcHow3"),
                ToolTipText = ResourceHelper.GetString("ArcHow3"),
                ToolImageIndex = _imageIndexArcHow3,
                ToolClickHandler = OnMenuToolArc3
            };
            // Arc how-tool handled by OnMenuToolArc3, which uses ArcType.START_END_ANGLE.
            tool.SubOrHowTools.Add(howTool);

            // Register Filled2DType.ARC with PlugInHost
            BaseProperties arcProperties = new Filled2DProperties(typeof(BaseArc), 0, Filled2DType.Pie);
            // Arcs use Filled2DProperties with the Pie fill type.
            plugInHost.RegisterBasePropertiesObject(arcProperties);
            #endregion

            #region Add Polygon to the ToolBox

            // Polygon tool
            tool = new ToolsData(ResourceHelper.GetGuid("Polygon1"))
            {
                ToolName = ResourceHelper.GetString("Polygon1"),
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolImageIndex = _imageIndexPolygon,
                ToolTipText = ResourceHelper.GetString("Polygon1"),
                SubOrHowTools = new ToolsDataList()
            };
            // Ties the polygon tool to BasePoly; the triangle tool below is tied to the same type.
            tool.AttachToBaseObjectType(typeof(BasePoly), 0);
            // The polygon tool follows the arc tool in the category list.
            categoryAndTools.CategoryTools.Add(tool);

            // Polygon closed
            howTool = new ToolsData(ResourceHelper.GetGuid("PolygonHow1"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("PolygonHow1"),
                ToolTipText = ResourceHelper.GetString("PolygonHow1"),
                ToolImageIndex = _imageIndexPolygonHow1,
                ToolClickHandler = OnMenuToolPolygon1
            };
            // Closed polygon how-tool, handled by OnMenuToolPolygon1 with PolyType.Closed.
            tool.SubOrHowTools.Add(howTool);

            // Polygon opened
            howTool = new ToolsData(ResourceHelper.GetGuid("PolygonHow2"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("PolygonHow2"),
                ToolTipText = ResourceHelper.GetString("PolygonHow2"),
                ToolImageIndex = _imageIndexPolygonHow2,
                ToolClickHandler = OnMenuToolPolygon2
            };
            // Opened polygon how-tool, handled by OnMenuToolPolygon2 with PolyType.Opened; the
            // line-path how-tool shares its icon.
            tool.SubOrHowTools.Add(howTool);

            // Polygon, gradual
            howTool = new ToolsData(ResourceHelper.GetGuid("PolygonHow3"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("PolygonHow3"),
                ToolTipText = ResourceHelper.GetString("PolygonHow3"),
                ToolImageIndex = _imageIndexPolygonHow3,
                ToolClickHandler = OnMenuToolPolygon3
            };
            // Third polygon how-tool pushes PolyToolParallel through OnMenuToolPolygon3.
            tool.SubOrHowTools.Add(howTool);

            // Register Filled2DType.INNER with PlugInHost
            BaseProperties polyProperties = new Filled2DProperties(typeof(BasePoly), 0, Filled2DType.Poly);
            // Polygons use Filled2DProperties with the Poly fill type.
            plugInHost.RegisterBasePropertiesObject(polyProperties);
            #endregion

            #region Add Triangle to the ToolBox

            // Triangle tool
            tool = new ToolsData(ResourceHelper.GetGuid("TriangleTool"))
            {
                ToolName = CyCore.ResourceHelper.GetString("strTriangle"),
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolImageIndex = _imageIndexTriangleIsosceles,
                ToolTipText = CyCore.ResourceHelper.GetString("strTriangle"),
                SubOrHowTools = new ToolsDataList()
            };
            // The triangle tool takes its name from CyCore.ResourceHelper rather than this
            // plug-in's resources and attaches to BasePoly, while its properties further down are
            // registered for BaseTriangle.
            tool.AttachToBaseObjectType(typeof(BasePoly), 0);
            // The triangle tool follows the polygon tool in the category list.
            categoryAndTools.CategoryTools.Add(tool);

            // Triangle isosceles
            howTool = new ToolsData(ResourceHelper.GetGuid("TriangleIsosceles"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("TriangleIsosceles"),
                ToolTipText = ResourceHelper.GetString("TriangleIsosceles"),
                ToolImageIndex = _imageIndexTriangleIsosceles,
                ToolClickHandler = OnMenuTriangleTool1
            };
            // Isosceles triangle how-tool, handled by OnMenuTriangleTool1.
            tool.SubOrHowTools.Add(howTool);

            // Triangle equilateral
            howTool = new ToolsData(ResourceHelper.GetGuid("TriangleEquilateral"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("TriangleEquilateral"),
                ToolTipText = ResourceHelper.GetString("TriangleEquilateral"),
                ToolImageIndex = _imageIndexTriangleEquilateral,
                ToolClickHandler = OnMenuTriangleTool2
            };
            // Equilateral triangle how-tool, handled by OnMenuTriangleTool2.
            tool.SubOrHowTools.Add(howTool);

            // Register Filled2DType.TRIANGLEISOSCELES with PlugInHost
            BaseProperties triangiulProperties = new Filled2DProperties(typeof(BaseTriangle), 0, Filled2DType.Triangle);
            // Registers Filled2DProperties with the Triangle fill type for BaseTriangle objects.
            plugInHost.RegisterBasePropertiesObject(triangiulProperties);
            #endregion

            #region Add Image to the ToolBox

            // Image tool
            tool = new ToolsData(ResourceHelper.GetGuid("Image1"))
            {
                ToolName = ResourceHelper.GetString("Image1"),
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolImageIndex = _imageIndexImage,
                ToolTipText = ResourceHelper.GetString("Image1"),
                SubOrHowTools = new ToolsDataList()
            };
            // Ties the image tool to BaseImage; both image how-tools ask for a file before their
            // tool is pushed.
            tool.AttachToBaseObjectType(typeof(BaseImage), 0);
            // The image tool is the last tool added to the category.
            categoryAndTools.CategoryTools.Add(tool);

            // Image normal size
            howTool = new ToolsData(ResourceHelper.GetGuid("ImageHow1"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("ImageHow1"),
                ToolTipText = ResourceHelper.GetString("ImageHow1"),
                ToolImageIndex = _imageIndexImageHow1,
                ToolClickHandler = OnMenuImageTool1
            };
            // Normal-size image how-tool, handled by OnMenuImageTool1.
            tool.SubOrHowTools.Add(howTool);

            // Image by two corners
            howTool = new ToolsData(ResourceHelper.GetGuid("ImageHow2"))
            {
                ToolType = ToolsData.TypeOfTool.MouseClick,
                ToolName = ResourceHelper.GetString("ImageHow2"),
                ToolTipText = ResourceHelper.GetString("ImageHow2"),
                ToolImageIndex = _imageIndexImageHow2,
                ToolClickHandler = OnMenuImageTool2
            };
            // Two-corner image how-tool, handled by OnMenuImageTool2.
            tool.SubOrHowTools.Add(howTool);

            // Register Filled2DType.QUADRANGLE with PlugInHost
            BaseProperties imageProperties = new Image2DProperties(typeof(BaseImage), 0, Filled2DType.Rectangle);
            // Images get Image2DProperties with the Rectangle fill type; OnAddingDialogPages tests
            // for Image2DProperties before the general fill check.
            plugInHost.RegisterBasePropertiesObject(imageProperties);
            #endregion

            // The finished category, with all tools and how-tools filled in above, is handed to
            // the host and placed on the WorkPlane ribbon tab in the Graphic group.
            plugInHost.CategoryAddTools(categoryAndTools, ApplicationRibbonTabs.WorkPlane,
                LayoutRibbonGroups.Graphic.ToString());
            #endregion

            // Hooks the static dialog event with a static handler, so the hook does not depend on
            // this instance.
            BaseProperties.AddingDialogPages += OnAddingDialogPages;
            // Registers option controls for the LineTool and PolyTool types, each with its
            // resource description.
            Application.RegisterOptionsControlTool(typeof(LineTool),
                ResourceHelper.GetString("strToolLineDescription"));
            // Second option control registration, for PolyTool.
            Application.RegisterOptionsControlTool(typeof(PolyTool),
                ResourceHelper.GetString("strToolPolyDescription"));

            // One category name is shared by all five edit tools passed to
            // ModificationToolbarAddTool below.
            string category = ResourceHelper.GetString("strEditTools");

            #region Parallel objects
            // Edit tool for parallel copies; its tooltip is set to the same text as its name, as
            // for the other edit tools.
            var copy = new EditToolsData(ResourceHelper.GetGuid("ToolCopyParallel"));
            copy.ToolType = ToolsData.TypeOfTool.MouseClick;
            copy.ToolName = ResourceHelper.GetString("strToolCopyParallel");
            copy.ToolTipText = copy.ToolName;
            // Uses the parallel-objects icon at position 28 of the shared list.
            copy.ToolImageIndex = _imageIndexParallelObjeckts;
            // OnMenuCopyParallelTool1 runs when this edit tool is clicked.
            copy.ToolClickHandler = OnMenuCopyParallelTool1;

            // Adds the copy tool to the Modifications ribbon tab in the ModifyGeometry group,
            // passing the category icon and the shared image list so its own index can be
            // resolved.
            plugInHost.ModificationToolbarAddTool(category,
                _imageIndexCategoryGraphics2D, _toolsImageList, copy,            
                ApplicationRibbonTabs.Modifications, EditRibbonGroups.ModifyGeometry.ToString());
            #endregion

            #region Trim Line
            // Trim tool; unlike copy, split and contour it sets SupportView2DOnly.
            var trimLines = new EditToolsData(ResourceHelper.GetGuid("ToolTrimLines"));
            trimLines.ToolType = ToolsData.TypeOfTool.MouseClick;
            trimLines.ToolName = ResourceHelper.GetString("strToolTrimLines");
            trimLines.ToolTipText = trimLines.ToolName;
            trimLines.ToolImageIndex = _imageIndexTrimLines;
            // Marks the trim tool for 2D views only; the two-line trim tool below does the same.
            trimLines.SupportView2DOnly = true;
            // OnMenuTrimLinesTool runs when this edit tool is clicked.
            trimLines.ToolClickHandler = OnMenuTrimLinesTool;

            // Adds the trim tool to the same ribbon tab and group as the copy tool.
            plugInHost.ModificationToolbarAddTool(category,
                _imageIndexCategoryGraphics2D, _toolsImageList, trimLines,
                ApplicationRibbonTabs.Modifications, EditRibbonGroups.ModifyGeometry.ToString());
            #endregion

            #region Trim Line of two
            // Two-line trim tool, also limited to 2D views.
            var trimLinesOfTwo = new EditToolsData(ResourceHelper.GetGuid("ToolTrimTwoLines"));
            trimLinesOfTwo.ToolType = ToolsData.TypeOfTool.MouseClick;
            trimLinesOfTwo.ToolName = ResourceHelper.GetString("strToolTrimTwoLines");
            trimLinesOfTwo.ToolTipText = trimLinesOfTwo.ToolName;
            trimLinesOfTwo.ToolImageIndex = _imageIndexTrimTwoLines;
            trimLinesOfTwo.SupportView2DOnly = true;
            // OnMenuTrimTwoLinesTool runs when this edit tool is clicked.
            trimLinesOfTwo.ToolClickHandler = OnMenuTrimTwoLinesTool;

            // Adds the two-line trim tool to the Modifications tab.
            plugInHost.ModificationToolbarAddTool(category,
                _imageIndexCategoryGraphics2D, _toolsImageList, trimLinesOfTwo,
                ApplicationRibbonTabs.Modifications, EditRibbonGroups.ModifyGeometry.ToString());
            #endregion

            #region Split Lines
            // Split tool; it sets no 2D-only flag.
            var splitLinesTool = new EditToolsData(ResourceHelper.GetGuid("ToolSplitLines"));
            splitLinesTool.ToolType = ToolsData.TypeOfTool.MouseClick;
            splitLinesTool.ToolName = ResourceHelper.GetString("strToolSplitLines");
            splitLinesTool.ToolTipText = splitLinesTool.ToolName;
            splitLinesTool.ToolImageIndex = _imageIndexSplitLines;
            // OnMenuSplitLines runs when this edit tool is clicked.
            splitLinesTool.ToolClickHandler = OnMenuSplitLines;

            // Adds the split tool to the Modifications tab.
            plugInHost.ModificationToolbarAddTool(category,
                _imageIndexCategoryGraphics2D, _toolsImageList, splitLinesTool,
                ApplicationRibbonTabs.Modifications, EditRibbonGroups.ModifyGeometry.ToString());
            #endregion

            #region Contour object
            // Contour tool; its handler builds the contour at once when an object is preselected.
            var contourPartTool = new EditToolsData(ResourceHelper.GetGuid("ToolCreateContour"));
            contourPartTool.ToolType = ToolsData.TypeOfTool.MouseClick;
            contourPartTool.ToolName = ResourceHelper.GetString("strToolCreateContour");
            contourPartTool.ToolTipText = contourPartTool.ToolName;
            contourPartTool.ToolImageIndex = _imageIndexCreateContour;
            // OnMenuContourTool runs when this edit tool is clicked.
            contourPartTool.ToolClickHandler = OnMenuContourTool;

            // Adds the contour tool to the Modifications tab.
            plugInHost.ModificationToolbarAddTool(category,
                _imageIndexCategoryGraphics2D, _toolsImageList, contourPartTool,
                ApplicationRibbonTabs.Modifications, EditRibbonGroups.ModifyGeometry.ToString());
            #endregion

            // The type filters are filled only after the tools were added to the toolbar, but
            // before each RegisterEditToolsData call; each list comes from the tool's own
            // SupportedObjectTypes.
            foreach (var filter in ToolCopyParallel.SupportedObjectTypes)
                copy.TypeFilter.IncludeTypes.Add(filter);

            // Registers the copy tool with the application after its filter is set.
            Application.RegisterEditToolsData(copy);

            // Trim tool filter, taken from ToolTrimLines.SupportedObjectTypes.
            foreach (var filter in ToolTrimLines.SupportedObjectTypes)
                trimLines.TypeFilter.IncludeTypes.Add(filter);

            // Registers the trim tool after its filter is set.
            Application.RegisterEditToolsData(trimLines);

            // Maps the T key to the trim tool; OnMenuTrimLinesTool treats a call with
            // RegisteredShortcutMenuID and one selected object as preselected.
            ViewMapGeo.RegisteredShortcuts.Add(System.Windows.Forms.Keys.T, trimLines);

            // Two-line trim filter, taken from ToolTrimTwoLines.SupportedObjectTypes.
            foreach (var filter in ToolTrimTwoLines.SupportedObjectTypes)
                trimLinesOfTwo.TypeFilter.IncludeTypes.Add(filter);

            // Registers the two-line trim tool after its filter is set.
            Application.RegisterEditToolsData(trimLinesOfTwo);

            // Maps the Z key to the two-line trim tool, which also accepts a single selection when
            // called through the shortcut.
            ViewMapGeo.RegisteredShortcuts.Add(System.Windows.Forms.Keys.Z, trimLinesOfTwo);

            // Split tool filter, taken from ToolSplitLines.SupportedObjectTypes.
            foreach (var filter in ToolSplitLines.SupportedObjectTypes)
                splitLinesTool.TypeFilter.IncludeTypes.Add(filter);

            // Registers the split tool; no shortcut is added for it.
            Application.RegisterEditToolsData(splitLinesTool);

            // Contour tool filter, taken from ToolCreateContour.SupportedObjectTypes.
            foreach (var filter in ToolCreateContour.SupportedObjectTypes)
                contourPartTool.TypeFilter.IncludeTypes.Add(filter);

            // Registers the contour tool; no shortcut is added for it.
            Application.RegisterEditToolsData(contourPartTool);
        }

        /// <summary>
        /// Holds no cleanup: the instance keeps only strings, and the image list and event hook are
        /// static.
        /// </summary>
        public void Dispose()
        {
        }

        /// <summary>
        /// Returns the description read in the constructor; it does not change after construction.
        /// </summary>
        public string Description => _description;

        /// <summary>
        /// Returns the author read in the constructor.
        /// </summary>
        public string Author => _author;

        /// <summary>
        /// Returns the name read in the constructor.
        /// </summary>
        public string Name => _name;

        /// <summary>
        /// Returns the assembly version string built in the constructor.
        /// </summary>
        public string Version => _version;

        /// <summary>
        /// Creation handler pattern: returns without effect when there is no view, the view is not
        /// graphic or it has no document; otherwise pushes a new tool onto that document's
        /// ToolStack.
        /// </summary>
        private static void OnMenuPointTool1(IView activeView, Guid menuID)
        {
            // The null check comes first, so the later member accesses on activeView cannot hit a
            // null reference.
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // The point tool gets the view's document, its active foil and a title from the
            // strPoint resource.
            Tool tool = new PointTool(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strPoint"));

            // Pushing onto the document's stack is what starts the tool; nothing else is kept
            // here.
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Line how-tool handler; builds a LineTool on the view's active foil.
        /// </summary>
        private static void OnMenuLineTool1(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // LineTool takes only the document and active foil, without a title.
            Tool tool = new LineTool(activeView.Document, activeView.ActiveFoil);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Parallel line how-tool handler; pushes LineToolParallel.
        /// </summary>
        private static void OnMenuLineTool3(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // LineToolParallel also takes only the document and active foil.
            Tool tool = new LineToolParallel(activeView.Document, activeView.ActiveFoil);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Line-path how-tool handler; pushes a LinePathTool.
        /// </summary>
        private static void OnMenuLineTool4(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // The path tool gets the strLinePath title and an opened polygon type, the same
            // PolyType.Opened the opened polygon how-tool uses.
            Tool tool = new LinePathTool(activeView.Document, activeView.ActiveFoil,
                ResourceHelper.GetString("strLinePath"),
                 ToolPolygon.PolyType.Opened);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Angled arrow handler; the null-conditional check returns when the view or its document
        /// is missing, before IsGraphicView is read.
        /// </summary>
        private static void OnMenuToolArrowAngled(IView activeView, Guid menuID)
        {
            if (activeView?.Document == null || !activeView.IsGraphicView)
                return;

            // The as cast gives null for view managers that are not ViewMan2D, and the property
            // pattern is false on null, so only a 2D manager with PrefersViewSpecific set blocks
            // the tool.
            ViewMan2D viewMan2D = activeView.ViewMap.ViewMan as ViewMan2D;
            if (viewMan2D is { PrefersViewSpecific: true })
                return;

            // The tool is built on Application.ActiveDocument and Application.ActiveFoil, not on
            // the view's document and foil, yet pushed onto the view document's stack; it passes 3
            // as its last argument.
            var tool = new ToolArrowAngled(Application.ActiveDocument, Application.ActiveFoil,
                ResourceHelper.GetString("ArrowAngled"), null, Tool.ExclusiveMode.IGNORE_OTHERS, 3);
            // Pushes the angled arrow tool onto the view document's stack.
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Straight arrow handler; same guards as the angled one.
        /// </summary>
        private static void OnMenuToolArrow(IView activeView, Guid menuID)
        {
            if (activeView?.Document == null || !activeView.IsGraphicView)
                return;

            // Same 2D view-manager check as in the angled arrow handler.
            ViewMan2D viewMan2D = activeView.ViewMap.ViewMan as ViewMan2D;
            if (viewMan2D is { PrefersViewSpecific: true })
                return;

            // Built like the angled arrow but without the trailing numeric argument.
            var tool = new ToolArrow(Application.ActiveDocument, Application.ActiveFoil,
                ResourceHelper.GetString("Arrow"), null, Tool.ExclusiveMode.IGNORE_OTHERS);
            // Pushes the straight arrow tool onto the view document's stack.
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Centre circle: CircleTool with argument 2, CircleType.CENTER and false as the last flag.
        /// </summary>
        private static void OnMenuToolCircle1(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // All three circle handlers share the strCircle title, a null fifth argument and
            // ExclusiveMode.IGNORE_OTHERS.
            Tool tool = new CircleTool(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strCircle"), null, Tool.ExclusiveMode.IGNORE_OTHERS, 2,
                ToolCircle.CircleType.CENTER, false);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Diameter circle: also 2, with CircleType.DIAMETER.
        /// </summary>
        private static void OnMenuToolCircle2(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Only the CircleType differs from OnMenuToolCircle1.
            Tool tool = new CircleTool(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strCircle"), null, Tool.ExclusiveMode.IGNORE_OTHERS, 2,
                ToolCircle.CircleType.DIAMETER, false);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Three-point circle: the numeric argument rises to 3 along with CircleType.THREEPNT.
        /// </summary>
        private static void OnMenuToolCircle3(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Same title, mode and false flag as the other two circle handlers.
            Tool tool = new CircleTool(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strCircle"), null, Tool.ExclusiveMode.IGNORE_OTHERS, 3,
                ToolCircle.CircleType.THREEPNT, false);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Middle rectangle: RectTool with 2 and RectType.MIDDLE.
        /// </summary>
        private static void OnMenuToolRect1(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // RectTool takes the strRect title and no exclusive-mode argument.
            Tool tool = new RectTool(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strRect"), 2, ToolRectangle.RectType.MIDDLE);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Two-corner rectangle: RectTool with 3 and RectType.LOWERRIGHTUPPERLEFT.
        /// </summary>
        private static void OnMenuToolRect2(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Same title as OnMenuToolRect1; only the number and type differ.
            Tool tool = new RectTool(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strRect"), 3, ToolRectangle.RectType.LOWERRIGHTUPPERLEFT);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Centre ellipse: EllipseTool with 2 and EllipseType.CENTER.
        /// </summary>
        private static void OnMenuToolOval1(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // The ellipse handlers share the strEllipse title, a null fifth argument,
            // IGNORE_OTHERS and a false last flag.
            Tool tool = new EllipseTool(activeView.Document, activeView.ActiveFoil,
                ResourceHelper.GetString("strEllipse"), null, Tool.ExclusiveMode.IGNORE_OTHERS, 2,
                ToolEllipse.EllipseType.CENTER, false);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Wired to the third ellipse how-tool: 3 with EllipseType.Diameter2PntsTool; it stands
        /// before OnMenuToolOval2 in this file.
        /// </summary>
        private static void OnMenuToolOval3(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Only the number and EllipseType differ from the other ellipse handlers.
            Tool tool = new EllipseTool(activeView.Document, activeView.ActiveFoil,
                ResourceHelper.GetString("strEllipse"), null, Tool.ExclusiveMode.IGNORE_OTHERS, 3,
                ToolEllipse.EllipseType.Diameter2PntsTool, false);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Wired to the second ellipse how-tool: 2 with EllipseType.DIAMETER.
        /// </summary>
        private static void OnMenuToolOval2(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Same title, mode and flag as the other ellipse handlers.
            Tool tool = new EllipseTool(activeView.Document, activeView.ActiveFoil,
                ResourceHelper.GetString("strEllipse"), null, Tool.ExclusiveMode.IGNORE_OTHERS, 2,
                ToolEllipse.EllipseType.DIAMETER, false);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// All arc handlers pass 3 and differ only in ArcType; this one uses OUTER_AND_ONE.
        /// </summary>
        private static void OnMenuToolArc1(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Arc handlers share the strArc title, a null fifth argument and IGNORE_OTHERS.
            Tool tool = new ArcTool(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strArc"), null, Tool.ExclusiveMode.IGNORE_OTHERS, 3,
                ToolArc.ArcType.OUTER_AND_ONE);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Arc with ArcType.START_START_RADIUS.
        /// </summary>
        private static void OnMenuToolArc2(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Only the ArcType differs from OnMenuToolArc1.
            Tool tool = new ArcTool(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strArc"), null, Tool.ExclusiveMode.IGNORE_OTHERS, 3,
                ToolArc.ArcType.START_START_RADIUS);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Arc with ArcType.START_END_ANGLE.
        /// </summary>
        private static void OnMenuToolArc3(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Only the ArcType differs from the other arc handlers.
            Tool tool = new ArcTool(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strArc"), null, Tool.ExclusiveMode.IGNORE_OTHERS, 3,
                ToolArc.ArcType.START_END_ANGLE);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Closed polygon: PolyTool with PolyType.Closed.
        /// </summary>
        private static void OnMenuToolPolygon1(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // PolyTool takes the strPoly title and the polygon type.
            Tool tool = new PolyTool(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strPoly"), ToolPolygon.PolyType.Closed);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Opened polygon: PolyTool with PolyType.Opened.
        /// </summary>
        private static void OnMenuToolPolygon2(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Same title as the closed polygon; only the type differs.
            Tool tool = new PolyTool(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strPoly"), ToolPolygon.PolyType.Opened);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Parallel polygon: PolyToolParallel takes only the document and foil.
        /// </summary>
        private static void OnMenuToolPolygon3(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Pushes the parallel polygon tool onto the view document's stack.
            Tool tool = new PolyToolParallel(activeView.Document, activeView.ActiveFoil);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Isosceles triangle; the title comes from CyCore's resources, as for the triangle tool
        /// entry.
        /// </summary>
        private static void OnMenuTriangleTool1(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // TriangleType.ISOCELES selects the isosceles mode, spelled as the enum has it.
            Tool tool = new TriangleTool(activeView.Document, activeView.ActiveFoil, CyCore.ResourceHelper.GetString("strTriangle"), TriangleType.ISOCELES);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Equilateral triangle; same constructor with TriangleType.EQUILATERAL.
        /// </summary>
        private static void OnMenuTriangleTool2(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Only the TriangleType differs from OnMenuTriangleTool1.
            Tool tool = new TriangleTool(activeView.Document, activeView.ActiveFoil, CyCore.ResourceHelper.GetString("strTriangle"), TriangleType.EQUILATERAL);
            activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Normal-size image: clears running tools, then asks for a file and pushes only if
        /// GetFileName returns true.
        /// </summary>
        private static void OnMenuImageTool1(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Runs before the file prompt, so running tools are aborted even when the user then
            // cancels and nothing is pushed.
            activeView.Document.ToolStack.AbortAllTools();

            // ImageTool is set up like the middle rectangle tool: 2 with RectType.MIDDLE.
            ImageTool tool = new(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strImage"), 2, ToolRectangle.RectType.MIDDLE);
            // A false result from the file prompt leaves the aborted stack without a new tool.
            if (tool.GetFileName())
                activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Two-corner image: same steps as OnMenuImageTool1 with 3 and
        /// RectType.LOWERRIGHTUPPERLEFT.
        /// </summary>
        private static void OnMenuImageTool2(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Aborts running tools before the file prompt, as in OnMenuImageTool1.
            activeView.Document.ToolStack.AbortAllTools();

            // Only the number and RectType differ from OnMenuImageTool1.
            ImageTool tool = new(activeView.Document, activeView.ActiveFoil,
                        ResourceHelper.GetString("strImage"), 3, ToolRectangle.RectType.LOWERRIGHTUPPERLEFT);
            // The tool is pushed only when a file was chosen.
            if (tool.GetFileName())
                activeView.Document.ToolStack.Push(tool);
        }

        /// <summary>
        /// Adds one property page for the raising properties object; the else-if chain stops at the
        /// first match, so a sender passing two tests gets only the earlier page, and unmatched
        /// senders add nothing.
        /// </summary>
        private static void OnAddingDialogPages(object sender, AddDialogPagesEventArgs e)
        {
            // The runtime type is used only for the exact SymbolProperties test, which a subclass
            // of SymbolProperties would not pass.
            Type type = sender.GetType();

            // Every branch makes a page, binds it to the sender, sets a 16 tree image and a 32
            // list image, and adds it to the dialog's page nodes.
            if (sender is Point2DProperties)
            {
                Point2DPropertyPage page = new();
                // The as cast gives null if the sender is not CyDialogData; every branch binds
                // this way.
                page.SetDataReference(sender as CyDialogData);
                page.TreeImage = ResourceHelper.LoadBitmap("imgPoint2DPropertyPage16");
                page.ListImage = ResourceHelper.LoadBitmap("imgPoint2DPropertyPage32");
                // Adding to PageNodes is what makes the page appear in the dialog.
                e.PageDialog.PageContainer.PageNodes.Add(page);
            }
            else if (sender is Line2DProperties)
            {
                // Line page, reached for the Line2DProperties registered for both BaseLine and
                // BaseLinePath.
                Line2DPropertyPage page = new();
                page.SetDataReference(sender as CyDialogData);
                page.TreeImage = ResourceHelper.LoadBitmap("imgLine2DPropertyPage16");
                page.ListImage = ResourceHelper.LoadBitmap("imgLine2DPropertyPage32");
                e.PageDialog.PageContainer.PageNodes.Add(page);
            }
            else if (sender is Image2DProperties)
            {
                // Image page; this test comes before the general fill test below.
                Image2DPropertyPage page = new();
                page.SetDataReference(sender as CyDialogData);
                page.TreeImage = ResourceHelper.LoadBitmap("imgImage2DPropertyPage16");
                page.ListImage = ResourceHelper.LoadBitmap("imgImage2DPropertyPage32");
                e.PageDialog.PageContainer.PageNodes.Add(page);
            }
            else if (sender is Filled2DProperties && sender is not BaseArrowProperties)
            {
                // Fill page for circles, rectangles, ellipses, arcs, polygons and triangles,
                // reached only when the sender is not arrow properties.
                Filled2DPropertyPage page = new();
                page.SetDataReference(sender as CyDialogData);
                page.TreeImage = ResourceHelper.LoadBitmap("imgFill2DPropertyPage16");
                page.ListImage = ResourceHelper.LoadBitmap("imgFill2DPropertyPage32");
                e.PageDialog.PageContainer.PageNodes.Add(page);
            }
            else if (type == typeof(SymbolProperties))
            {
                // Symbol page, only for senders whose exact type is SymbolProperties.
                SymbolPropertiesPage page = new();
                page.SetDataReference(sender as CyDialogData);
                page.TreeImage = ResourceHelper.LoadBitmap("imgSymbolPropertiesPage16");
                page.ListImage = ResourceHelper.LoadBitmap("imgSymbolPropertiesPage32");
                e.PageDialog.PageContainer.PageNodes.Add(page);
            }
            else if(sender is BaseArrowProperties)
            {
                // Arrow page, reached after the fill branch skipped arrow properties; its images
                // share resource names with the arrow tool icon.
                ArrowPropertiesPage page = new();
                page.SetDataReference(sender as CyDialogData);
                page.TreeImage = ResourceHelper.LoadBitmap("imgArrow16");
                page.ListImage = ResourceHelper.LoadBitmap("imgArrow32");
                e.PageDialog.PageContainer.PageNodes.Add(page);
            }
            else if (sender is BaseRectRoundedProperties)
            {
                // Rounded-rectangle page, for the second BaseRect registration.
                BaseRectRoundedPropertiesPage page = new();
                page.SetDataReference(sender as CyDialogData);
                page.TreeImage = ResourceHelper.LoadBitmap("imgRectRounded16");
                page.ListImage = ResourceHelper.LoadBitmap("imgRectRounded32");
                e.PageDialog.PageContainer.PageNodes.Add(page);
            }
        }

        /// <summary>
        /// Parallel copy: takes a preselected object only from the edit context menu with exactly
        /// one selection, pushes the copy tool, and pushes an object chooser on top when nothing
        /// was preselected.
        /// </summary>
        private static void OnMenuCopyParallelTool1(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Stays null unless the context-menu case below applies; a selected item that is not a
            // BaseObject also leaves it null.
            BaseObject obj = null;
            if (menuID == ViewMapGeo.EditToolContextMenuID && activeView.Document.SelectedObjects.Count == 1)
                obj = activeView.Document.SelectedObjects[0] as BaseObject;

            ToolCopyParallel tool = new(activeView.Document, activeView.ActiveFoil, obj);
            // Unlike the other edit handlers, this passes false as the second Push argument
            // whether or not an object was found.
            activeView.Document.ToolStack.Push(tool, false);

            if (obj == null)
            {
                // The chooser is pushed after the tool, so it sits on top of the stack; its title
                // is empty.
                ToolChooseObject chooseObject = new(activeView.Document, activeView.ActiveFoil, string.Empty);

                // Limits what the chooser detects to the same types used as the edit tool's filter
                // in Initialize.
                foreach (var type in ToolCopyParallel.SupportedObjectTypes)
                    chooseObject.DetectionArgs.IncludeTypes.Add(type);

                activeView.Document.ToolStack.Push(chooseObject);
            }
        }

        /// <summary>
        /// Trim: a single selection counts as preselected both from the context menu and from the T
        /// shortcut.
        /// </summary>
        private static void OnMenuTrimLinesTool(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // With two or more selected objects, or none, obj stays null and the chooser is used.
            BaseObject obj = null;
            if (menuID == ViewMapGeo.EditToolContextMenuID && activeView.Document.SelectedObjects.Count == 1)
                obj = activeView.Document.SelectedObjects[0] as BaseObject;
            else if (menuID == ViewMapGeo.RegisteredShortcutMenuID && activeView.Document.SelectedObjects.Count == 1)
                obj = activeView.Document.SelectedObjects[0] as BaseObject;

            ToolTrimLines tool = new(activeView.Document, activeView.ActiveFoil, obj);

            // The second Push argument is true only when an object was preselected.
            activeView.Document.ToolStack.Push(tool, obj != null);

            if (obj == null)
            {
                // Without a preselected object, a chooser limited to
                // ToolTrimLines.SupportedObjectTypes is pushed on top of the trim tool.
                ToolChooseObject chooseObject = new(activeView.Document, activeView.ActiveFoil, string.Empty);

                foreach (var type in ToolTrimLines.SupportedObjectTypes)
                    chooseObject.DetectionArgs.IncludeTypes.Add(type);

                activeView.Document.ToolStack.Push(chooseObject);
            }
        }

        /// <summary>
        /// Two-line trim: same flow as OnMenuTrimLinesTool, with the Z shortcut as the shortcut
        /// case.
        /// </summary>
        private static void OnMenuTrimTwoLinesTool(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Stays null unless one object is selected and the call came from the context menu or
            // the shortcut.
            BaseObject obj = null;
            if (menuID == ViewMapGeo.EditToolContextMenuID && activeView.Document.SelectedObjects.Count == 1)
                obj = activeView.Document.SelectedObjects[0] as BaseObject;
            else if (menuID == ViewMapGeo.RegisteredShortcutMenuID && activeView.Document.SelectedObjects.Count == 1)
                obj = activeView.Document.SelectedObjects[0] as BaseObject;

            ToolTrimTwoLines tool = new(activeView.Document, activeView.ActiveFoil, obj);

            // True as the second argument only when an object was preselected.
            activeView.Document.ToolStack.Push(tool, obj != null);

            if (obj == null)
            {
                // Chooser limited to ToolTrimTwoLines.SupportedObjectTypes when nothing was
                // preselected.
                ToolChooseObject chooseObject = new(activeView.Document, activeView.ActiveFoil, string.Empty);

                foreach (var type in ToolTrimTwoLines.SupportedObjectTypes)
                    chooseObject.DetectionArgs.IncludeTypes.Add(type);

                activeView.Document.ToolStack.Push(chooseObject);
            }
        }

        /// <summary>
        /// Split: only the context-menu case preselects an object; there is no shortcut branch.
        /// </summary>
        private static void OnMenuSplitLines(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Stays null unless one object is selected and the call came from the context menu.
            BaseObject obj = null;
            if (menuID == ViewMapGeo.EditToolContextMenuID && activeView.Document.SelectedObjects.Count == 1)
                obj = activeView.Document.SelectedObjects[0] as BaseObject;

            ToolSplitLines tool = new(activeView.Document, activeView.ActiveFoil, obj);

            // True as the second argument only when an object was preselected.
            activeView.Document.ToolStack.Push(tool, obj != null);

            if (obj == null)
            {
                // Chooser limited to ToolSplitLines.SupportedObjectTypes when nothing was
                // preselected.
                ToolChooseObject chooseObject = new(activeView.Document, activeView.ActiveFoil, string.Empty);

                foreach (var type in ToolSplitLines.SupportedObjectTypes)
                    chooseObject.DetectionArgs.IncludeTypes.Add(type);

                activeView.Document.ToolStack.Push(chooseObject);
            }
        }

        /// <summary>
        /// Contour: with a preselected object the contour is built at once and the tool is popped;
        /// otherwise a chooser is pushed as in the other edit handlers.
        /// </summary>
        private static void OnMenuContourTool(IView activeView, Guid menuID)
        {
            if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
                return;

            // Only the context-menu path with exactly one selection preselects an object.
            BaseObject obj = null;
            if (menuID == ViewMapGeo.EditToolContextMenuID && activeView.Document.SelectedObjects.Count == 1)
                obj = activeView.Document.SelectedObjects[0] as BaseObject;

            ToolCreateContour tool = new(activeView.Document, activeView.ActiveFoil, obj);

            // True as the second argument only when an object was preselected.
            activeView.Document.ToolStack.Push(tool, obj != null);

            if (obj == null)
            {
                // Chooser limited to ToolCreateContour.SupportedObjectTypes.
                ToolChooseObject chooseObject = new(activeView.Document, activeView.ActiveFoil, string.Empty);

                foreach (var type in ToolCreateContour.SupportedObjectTypes)
                    chooseObject.DetectionArgs.IncludeTypes.Add(type);

                activeView.Document.ToolStack.Push(chooseObject);
            }
            else
            {
                // With a preselected object the contour is created here, without waiting for mouse
                // input.
                tool.LocalCreateCompleteContour();
                // Pop removes the top of the stack, which is the contour tool pushed above, with
                // the ABORT result.
                activeView.Document.ToolStack.Pop(Tool.Result.ABORT);
            }
        }

        /// <summary>
        /// Loads the image list (<see cref="_toolsImageList"/>).
        /// </summary>
        private static void LoadImageList()
        {
            // Magenta is the transparency key; each Add below passes it so magenta pixels become
            // transparent. The list is cleared first, so a second run gives the same indices:
            // category 0, Point 1, PointHow1 2.
            _toolsImageList.TransparentColor = System.Drawing.Color.Magenta;

            // Remove any existing images
            _toolsImageList.Images.Clear();

            // Add new images
            _imageIndexCategoryGraphics2D = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("Graphics2D.bmp"), _toolsImageList.TransparentColor);

            // For tools
            _imageIndexPoint = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("Point1.bmp"), _toolsImageList.TransparentColor);
            // Indices depend only on load order; inserting an image in the middle shifts every
            // index stored after it.
            _imageIndexPointHow1 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("PointHow1.bmp"), _toolsImageList.TransparentColor);

            // Line images take positions 3 to 5; there is no image of their own for the line-path
            // how-tool.
            _imageIndexLine = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("Line1.bmp"), _toolsImageList.TransparentColor);
            // Icon of the first line how-tool, at position 4.
            _imageIndexLineHow1 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("LineHow1.bmp"), _toolsImageList.TransparentColor);
            // Icon of the parallel line how-tool, at position 5.
            _imageIndexLineHow2 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("LineHow2.bmp"), _toolsImageList.TransparentColor);

            // Arc main image at position 6, loaded before the circle images.
            _imageIndexArc = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("Arc1.bmp"), _toolsImageList.TransparentColor);
            // Arc how-tool images follow at 7, 8 and 9.
            _imageIndexArcHow1 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("ArcHow1.bmp"), _toolsImageList.TransparentColor);
            // Second arc how-tool icon, at position 8.
            _imageIndexArcHow2 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("ArcHow2.bmp"), _toolsImageList.TransparentColor);
            // Third arc how-tool icon, at position 9.
            _imageIndexArcHow3 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("ArcHow3.bmp"), _toolsImageList.TransparentColor);

            // Circle images take positions 10 to 13.
            _imageIndexCircle = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("Circle1.bmp"), _toolsImageList.TransparentColor);
            // First circle how-tool icon, at position 11.
            _imageIndexCircleHow1 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("CircleHow1.bmp"), _toolsImageList.TransparentColor);
            // Second circle how-tool icon, at position 12.
            _imageIndexCircleHow2 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("CircleHow2.bmp"), _toolsImageList.TransparentColor);
            // Third circle how-tool icon, at position 13.
            _imageIndexCircleHow3 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("CircleHow3.bmp"), _toolsImageList.TransparentColor);

            // Polygon images take positions 14 to 17.
            _imageIndexPolygon = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("Polygon1.bmp"), _toolsImageList.TransparentColor);
            // Closed polygon icon, at position 15.
            _imageIndexPolygonHow1 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("PolygonHow1.bmp"), _toolsImageList.TransparentColor);
            // Opened polygon icon at 16, shared with the line-path how-tool.
            _imageIndexPolygonHow2 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("PolygonHow2.bmp"), _toolsImageList.TransparentColor);
            // Third polygon how-tool icon, at position 17.
            _imageIndexPolygonHow3 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("PolygonHow3.bmp"), _toolsImageList.TransparentColor);

            // Rectangle images take positions 18 to 20.
            _imageIndexRect = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("Rect1.bmp"), _toolsImageList.TransparentColor);
            // Middle rectangle icon, at position 19.
            _imageIndexRectHow1 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("RectHow1.bmp"), _toolsImageList.TransparentColor);
            // Two-corner rectangle icon, at position 20.
            _imageIndexRectHow2 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("RectHow2.bmp"), _toolsImageList.TransparentColor);

            // Ellipse images, stored in the Oval fields, take positions 21 to 24.
            _imageIndexOval = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("Ellipse1.bmp"), _toolsImageList.TransparentColor);
            // First ellipse how-tool icon, at position 22.
            _imageIndexOvalHow1 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("EllipseHow1.bmp"), _toolsImageList.TransparentColor);
            // Second ellipse how-tool icon, at position 23.
            _imageIndexOvalHow2 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("EllipseHow2.bmp"), _toolsImageList.TransparentColor);
            // Third ellipse how-tool icon, at position 24.
            _imageIndexOvalHow3 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("EllipseHow3.bmp"), _toolsImageList.TransparentColor);

            // Image tool images take positions 25 to 27.
            _imageIndexImage = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("Image1.bmp"), _toolsImageList.TransparentColor);
            // Normal-size image icon, at position 26.
            _imageIndexImageHow1 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("ImageHow1.bmp"), _toolsImageList.TransparentColor);
            // Two-corner image icon, at position 27.
            _imageIndexImageHow2 = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("ImageHow2.bmp"), _toolsImageList.TransparentColor);

            // Add edit images
            _imageIndexParallelObjeckts = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("imgToolCopyParallel"), _toolsImageList.TransparentColor);
            // Edit icons use resource names without a .bmp suffix; trim is at 29, after
            // copy-parallel at 28.
            _imageIndexTrimLines = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("imgToolTrimLines"), _toolsImageList.TransparentColor);
            // Two-line trim icon, at position 30.
            _imageIndexTrimTwoLines = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("imgToolTrimTwoLines"), _toolsImageList.TransparentColor);
            // Split icon, at position 31.
            _imageIndexSplitLines = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("imgToolSplitLines"), _toolsImageList.TransparentColor);
            // Contour icon, at position 32.
            _imageIndexCreateContour = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("imgToolCreateContour"), _toolsImageList.TransparentColor);
            // Triangle icons come after the edit icons: equilateral at 33, isosceles at 34.
            _imageIndexTriangleEquilateral = _toolsImageList.Images.Add(ResourceHelper.LoadBitmap("imgTriangleEquilateral16"), _toolsImageList.TransparentColor);
            // Isosceles triangle icon, at position 34, also used for the triangle main tool.
            _imageIndexTriangleIsosceles = _toolsImageList.Images.Add(ResourceHelper.LoadBitmap("imgTriangleIsosceles16"), _toolsImageList.TransparentColor);
            // Arrow icon at 35; the same name also supplies the arrow property page image.
            _imageIndexArrow = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("imgArrow16"), _toolsImageList.TransparentColor);
            // Angled arrow icon, the last image added, at 36.
            _imageIndexArrowAngled = _toolsImageList.Images.Add(
                ResourceHelper.LoadBitmap("imgArrowAngled16"), _toolsImageList.TransparentColor);
        }
    }
}
