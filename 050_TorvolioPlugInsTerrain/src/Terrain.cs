/*
 * Registers a terrain plug-in with a host application. The constructor loads the names, the
 * version and one shared image list. Initialize then builds a tree of ToolsData nodes: one
 * category, its groups and direct tools, the element nodes and the drawing tools below them. It
 * also registers a properties object per element kind with the host and gives the tree to the host
 * on the Terrain ribbon tab. Most leaf tools have a click handler that builds a Tool on the
 * clicked view's document and active foil and pushes it onto the document's tool stack, while two
 * direct tools open a dialog instead. When a properties object raises AddingDialogPages, a static
 * handler picks the matching page by the sender's type and adds it to the dialog tree.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Fence;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyPlugIn;
using Torvolio.PlugIns.Terrain;
using Torvolio.PlugIns.Terrain.Excavation;
using Torvolio.PlugIns.Terrain.PathConstruction;
using Torvolio.PlugIns.Terrain.Resources;

namespace Torvolio.Plugins.Terrain
{
	/// <summary>
	/// One instance owns the image list and the category tree it hands to the host. The click
	/// handlers bound into that tree are mostly static and keep no state between clicks.
	/// </summary>
	public class Terrain : IPlugIn
	{
		#region Felder
		/// <summary>
		/// Index of the category icon in img_ImageList. The constructor overwrites the initializer
		/// with the index that Add returns. That index is also 0, because the category bitmap is
		/// the first image added after Clear.
		/// </summary>
		private int img_idxCategory = 0;
		/// <summary>
		/// Single image list shared by the category and every tool node. Nodes refer to icons only
		/// through the index fields below, so the order of the Add calls in the constructor fixes
		/// their values.
		/// </summary>
		private ImageList img_ImageList;
		/// <summary>
		/// Icon of the hill element, reused by the forming group node.
		/// </summary>
		private int img_idxFormHill;
		private int img_idxFormHole;
		private int img_idxFormPlateau;
		private int img_idxFormBank;
		private int img_idxFormSlope;
		private int img_idxFormDrain;
		/// <summary>
		/// Icon of the bed element, reused by the elements group node.
		/// </summary>
		private int img_idxElementsBed;
		private int img_idxElementsPath;
		private int img_idxElementsTerrace;
		private int img_idxElementsWater;
		/// <summary>
		/// Rectangle icon, shared by the hill, hollow, plateau and slope rectangle tools and by the
		/// estate rectangle tool.
		/// </summary>
		private int img_idxToolRectangle;
		/// <summary>
		/// Polygon icon for the bed, terrace, pond and outer-wall polygon tools. The estate polygon
		/// tool has its own icon in img_idxToolEstatePolygon.
		/// </summary>
		private int img_idxToolPolygon;
		/// <summary>
		/// Line icon, used by the bank and drain line tools and also by the path and river polygon
		/// tools.
		/// </summary>
		private int img_idxToolLineSegment;
		/// <summary>
		/// Icon of the contour node that holds both height tools.
		/// </summary>
		private int img_idxToolEditContour;
		/// <summary>
		/// Icon of the height-point tool under the contour node.
		/// </summary>
		private int img_idxToolGeoPoint;
		/// <summary>
		/// Spline icon loaded from "imgSpline". The path, river, estate and outer-wall spline tools
		/// and the height-line tool all show it.
		/// </summary>
		private int img_idxToolElevationPointS;
		/// <summary>
		/// Estate node icon. Its polygon tool uses img_idxToolEstatePolygon, and its rectangle tool
		/// uses the shared rectangle icon.
		/// </summary>
		private int img_idxEstate;
		private int img_idxToolEstatePolygon;
		private int img_idxExcavation;
		/// <summary>
		/// Fence group icon. The four fence tools each have their own icon: horizontal, plane path,
		/// follow terrain and follow terrain planar.
		/// </summary>
		private int img_idxFence;
		private int img_idxFenceTerrain;
		private int img_idxFenceTerrainPlane;
		private int img_idxFenceHorizontal;
		/// <summary>
		/// Plane path icon, shown by the fence tool that also pushes a plane chooser.
		/// </summary>
		private int img_idxPlanePath;
		private int img_idxOuterWall;
		/// <summary>
		/// Icon of the north arrow node. The arrow's properties page loads its own 16 and 32 pixel
		/// bitmaps instead.
		/// </summary>
		private int img_idxNorthArrow;

		/// <summary>
		/// Display strings read from resources once in the constructor and returned unchanged by
		/// Name, Author and Description.
		/// </summary>
		private string c_TerrainName;
		private string c_TerrainAuthor;
		private string c_TerrainDescription;
		//
		// Private variables
		//
		private CategoryToolsData m_Terrain = null;
		/// <summary>
		/// Host reference, null until Initialize stores it. Only Initialize uses it, and the click
		/// handlers work through the IView they receive.
		/// </summary>
		private IPlugInHost m_plugInHost = null;
		private string m_version;
		#endregion

		#region Konstruktoren
		/// <summary>
		/// Loads texts and icons only and makes no host calls, so the instance can exist before a
		/// host is known. Initialize must follow before the tool tree exists.
		/// </summary>
		public Terrain()
		{
			this.c_TerrainName = ResourceHelper.GetString("strTerrainName");
			this.c_TerrainDescription = ResourceHelper.GetString("strTerrainDescription");
			this.c_TerrainAuthor = ResourceHelper.GetString("strTerrainAuthor");
			// The version comes from the assembly that contains this class, read by reflection
			// when the instance is built.
			this.m_version = Assembly.GetExecutingAssembly().GetName().Version.ToString();

			this.m_plugInHost = null;
			this.m_Terrain = null;
			this.img_ImageList = new ImageList();

			// Magenta is both the list's transparent color and the mask color passed with each
			// bitmap, so magenta pixels in every icon are masked out.
			this.img_ImageList.TransparentColor = Color.Magenta;
			this.img_ImageList.Images.Clear();

			// Add returns the index of the new image, so each field records the slot of its own
			// bitmap. Reordering these lines changes the numbers but keeps them consistent,
			// because the nodes read the fields and hard-code no index.
			this.img_idxCategory = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgTerrainName16"), this.img_ImageList.TransparentColor);
			this.img_idxElementsTerrace = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgTerrace"), this.img_ImageList.TransparentColor);
			this.img_idxElementsPath = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgPath"), this.img_ImageList.TransparentColor);
			this.img_idxElementsBed = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgBed"), this.img_ImageList.TransparentColor);
			this.img_idxElementsWater = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgWater"), this.img_ImageList.TransparentColor);
			this.img_idxFormPlateau = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgPlateau"), this.img_ImageList.TransparentColor);
			this.img_idxFormBank = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgBank"), this.img_ImageList.TransparentColor);
			this.img_idxFormSlope = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgSlope"), this.img_ImageList.TransparentColor);
			this.img_idxFormHill = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgHill"), this.img_ImageList.TransparentColor);
			this.img_idxFormHole = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgHollow"), this.img_ImageList.TransparentColor);
			this.img_idxFormDrain = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgDrain"), this.img_ImageList.TransparentColor);
			this.img_idxToolRectangle = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgRect"), this.img_ImageList.TransparentColor);
			this.img_idxToolPolygon = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgPolygon"), this.img_ImageList.TransparentColor);
			this.img_idxToolEditContour = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgEditContour"), this.img_ImageList.TransparentColor);
			this.img_idxToolGeoPoint = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgGeoPoint"), this.img_ImageList.TransparentColor);
			this.img_idxToolElevationPointS = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgSpline"), this.img_ImageList.TransparentColor);
			this.img_idxEstate = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgEstate"), this.img_ImageList.TransparentColor);
			this.img_idxToolEstatePolygon = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgEstateHow1"), this.img_ImageList.TransparentColor);
			this.img_idxToolLineSegment = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgLineSegment"), this.img_ImageList.TransparentColor);

			// Icons for the single-node groups and direct tools further down the tree, appended
			// after the drawing-tool icons.
			this.img_idxExcavation = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgDigger16"), this.img_ImageList.TransparentColor);
			this.img_idxFence = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgFence16"), this.img_ImageList.TransparentColor);
			this.img_idxFenceTerrain = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgFenceTerrain16"), this.img_ImageList.TransparentColor);
			this.img_idxFenceTerrainPlane = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgFence16TerrainPlanar"), this.img_ImageList.TransparentColor);
			this.img_idxFenceHorizontal = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgFence16Horizontal"), this.img_ImageList.TransparentColor);
			this.img_idxPlanePath = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgPlanePath"), this.img_ImageList.TransparentColor);
			this.img_idxOuterWall = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgOuterWall16"), this.img_ImageList.TransparentColor);

			this.img_idxNorthArrow = this.img_ImageList.Images.Add(ResourceHelper.LoadBitmap("imgNorthArrow16"), this.img_ImageList.TransparentColor);
 		}
		#endregion

		#region IPlugIn-Implementierung
		/// <summary>
		/// Builds the whole tool tree in memory first and passes it to the host in a single
		/// CategoryAddTools call near the end. The properties registrations are placed next to the
		/// node they belong to.
		/// </summary>
		public void Initialize(IPlugInHost plugInHost)
		{
			// Stored first, because every RegisterBasePropertiesObject call below goes through
			// this field.
			this.m_plugInHost = plugInHost;
			//
			// Terrain Tool Group
			//
			this.m_Terrain = new CategoryToolsData(ResourceHelper.GetGuid("TerrainDesigner"));
			// The category node points back to this plug-in and shares its image list, so every
			// ToolImageIndex below is an index into img_ImageList.
			this.m_Terrain.CategoryPlugIn = this;
			this.m_Terrain.CategoryAndToolsImageList = this.img_ImageList;
			this.m_Terrain.CategoryImageIndex = this.img_idxCategory;
			this.m_Terrain.CategoryName = Strings.TerrainDesigner;
			// The tooltip reuses the category name instead of a separate resource string.
			this.m_Terrain.CategoryToolTipText = this.m_Terrain.CategoryName;
			this.m_Terrain.CategoryTools = new ToolsDataList();
			//
			// Terrain- Forming Tools
			//
			ToolsData formingTools = new ToolsData(ResourceHelper.GetGuid("TerrainForm"));
			formingTools.ToolName = ResourceHelper.GetString("TerrainForm");
			// Menu group: it only holds sub-tools and has no click handler of its own. The
			// forming tools are attached to it below.
			formingTools.ToolType = ToolsData.TypeOfTool.TYPE_0;
			// The forming group shows the same icon as its first element, the hill.
			formingTools.ToolImageIndex = this.img_idxFormHill;
			formingTools.SubOrHowTools = new ToolsDataList();
			// Groups take RibbonGroup1 to RibbonGroup6, while the category itself is registered
			// under RibbonGroup0 further down. The contour node sets no RibbonGroup.
			formingTools.RibbonGroup = TerrainRibbonGroups.RibbonGroup1;
			// Nodes are added to CategoryTools in this order: forming, elements, contour, estate,
			// fence, outer wall, north arrow, excavation.
			this.m_Terrain.CategoryTools.Add(formingTools);
			//
			// Create Hill
			//
			ToolsData terrainFormHill = new ToolsData(ResourceHelper.GetGuid("TerrainFormHill"));
			terrainFormHill.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainFormHill.ToolName = ResourceHelper.GetString("TerrainFormHill");
			terrainFormHill.ToolTipText = terrainFormHill.ToolName;
			terrainFormHill.ToolImageIndex = this.img_idxFormHill;
			// Each element node gets its own list, so that its drawing tools can be added after
			// the element is already in its group.
			terrainFormHill.SubOrHowTools = new ToolsDataList();
			terrainFormHill.AttachToBaseObjectType(typeof(TerrainFormHill));
			formingTools.SubOrHowTools.Add(terrainFormHill);
			// TerrainFormHillProperties is one of the types matched by
			// OnAddingBaseObjectDialogPages, which adds TerrainFormHillPropertiesPage for it.
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainFormHillProperties());
							
			// Leaf tool with a click handler and no sub-list. The hill, hollow and plateau
			// rectangle nodes share the caption key "TerrainFormToolRect", while the hill handler
			// passes "TerrainFormHillToolRect" to the Tool it builds.
			ToolsData terrainFormHillToolRect = new ToolsData(ResourceHelper.GetGuid("TerrainFormHillToolRect"));
			terrainFormHillToolRect.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainFormHillToolRect.ToolName = ResourceHelper.GetString("TerrainFormToolRect");
			terrainFormHillToolRect.ToolTipText = terrainFormHillToolRect.ToolName;
			terrainFormHillToolRect.ToolImageIndex = this.img_idxToolRectangle;
			terrainFormHillToolRect.ToolClickHandler += OnTerrainFormHillToolRect;
			terrainFormHill.SubOrHowTools.Add(terrainFormHillToolRect);
			//
			// Create Hole
			//
			ToolsData terrainFormHollow = new ToolsData(ResourceHelper.GetGuid("TerrainFormHollow"));
			terrainFormHollow.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainFormHollow.ToolName = ResourceHelper.GetString("TerrainFormHollow");
			terrainFormHollow.ToolTipText = terrainFormHollow.ToolName;
			terrainFormHollow.ToolImageIndex = this.img_idxFormHole;
			terrainFormHollow.SubOrHowTools = new ToolsDataList();
			terrainFormHollow.AttachToBaseObjectType(typeof(TerrainFormHollow));
			formingTools.SubOrHowTools.Add(terrainFormHollow);
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainFormHollowProperties());

			ToolsData terrainFormHollowToolRect = new ToolsData(ResourceHelper.GetGuid("TerrainFormHollowToolRect"));
			terrainFormHollowToolRect.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainFormHollowToolRect.ToolName = ResourceHelper.GetString("TerrainFormToolRect");
			terrainFormHollowToolRect.ToolTipText = terrainFormHollowToolRect.ToolName;
			terrainFormHollowToolRect.ToolImageIndex = this.img_idxToolRectangle;
			terrainFormHollowToolRect.ToolClickHandler += OnTerrainFormHollowToolRect;
			terrainFormHollow.SubOrHowTools.Add(terrainFormHollowToolRect);
			//
			// Create Plateau
			//
			ToolsData terrainFormPlateau = new ToolsData(ResourceHelper.GetGuid("TerrainFormPlateau"));
			terrainFormPlateau.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainFormPlateau.ToolName = ResourceHelper.GetString("TerrainFormPlateau");
			terrainFormPlateau.ToolTipText = terrainFormPlateau.ToolName;
			terrainFormPlateau.ToolImageIndex = this.img_idxFormPlateau;
			terrainFormPlateau.SubOrHowTools = new ToolsDataList();
			terrainFormPlateau.AttachToBaseObjectType(typeof(TerrainFormPlateau));
			formingTools.SubOrHowTools.Add(terrainFormPlateau);
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainFormPlateauProperties());

			ToolsData terrainFormPlateauToolRect = new ToolsData(ResourceHelper.GetGuid("TerrainFormPlateauToolRect"));
			terrainFormPlateauToolRect.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainFormPlateauToolRect.ToolName = ResourceHelper.GetString("TerrainFormToolRect");
			terrainFormPlateauToolRect.ToolTipText = terrainFormPlateauToolRect.ToolName;
			terrainFormPlateauToolRect.ToolImageIndex = this.img_idxToolRectangle;
			terrainFormPlateauToolRect.ToolClickHandler += OnTerrainFormPlateauToolRect;
			terrainFormPlateau.SubOrHowTools.Add(terrainFormPlateauToolRect);
			//
			// Create Bank
			//
			ToolsData terrainFormBank = new ToolsData(ResourceHelper.GetGuid("TerrainFormBank"));
			terrainFormBank.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainFormBank.ToolName = ResourceHelper.GetString("TerrainFormBank");
			terrainFormBank.ToolTipText = terrainFormBank.ToolName;
			terrainFormBank.ToolImageIndex = this.img_idxFormBank;
			terrainFormBank.SubOrHowTools = new ToolsDataList();
			// Like the other forming elements, bank registers its own properties object, which the
			// dialog handler maps to TerrainFormBankPropertiesPage.
			terrainFormBank.AttachToBaseObjectType(typeof(TerrainFormBank));
			formingTools.SubOrHowTools.Add(terrainFormBank);
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainFormBankProperties());

			ToolsData terrainFormBankToolLine = new ToolsData(ResourceHelper.GetGuid("TerrainFormBankToolLine"));
			terrainFormBankToolLine.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainFormBankToolLine.ToolName = ResourceHelper.GetString("TerrainFormToolLine");
			terrainFormBankToolLine.ToolTipText = terrainFormBankToolLine.ToolName;
			terrainFormBankToolLine.ToolImageIndex = this.img_idxToolLineSegment;
			terrainFormBankToolLine.ToolClickHandler += OnTerrainFormBankToolLine;
			terrainFormBank.SubOrHowTools.Add(terrainFormBankToolLine);
			//
			// Create Drain
			//
			ToolsData terrainFormDrain = new ToolsData(ResourceHelper.GetGuid("TerrainFormDrain"));
			terrainFormDrain.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainFormDrain.ToolName = ResourceHelper.GetString("TerrainFormDrain");
			terrainFormDrain.ToolTipText = terrainFormDrain.ToolName;
			terrainFormDrain.ToolImageIndex = this.img_idxFormDrain;
			terrainFormDrain.SubOrHowTools = new ToolsDataList();
			terrainFormDrain.AttachToBaseObjectType(typeof(TerrainFormDrain));
			formingTools.SubOrHowTools.Add(terrainFormDrain);
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainFormDrainProperties());

			ToolsData terrainFormDrainToolLine = new ToolsData(ResourceHelper.GetGuid("TerrainFormDrainToolLine"));
			terrainFormDrainToolLine.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainFormDrainToolLine.ToolName = ResourceHelper.GetString("TerrainFormToolLine");
			terrainFormDrainToolLine.ToolTipText = terrainFormDrainToolLine.ToolName;
			terrainFormDrainToolLine.ToolImageIndex = this.img_idxToolLineSegment;
			terrainFormDrainToolLine.ToolClickHandler += OnTerrainFormDrainToolLine;
			terrainFormDrain.SubOrHowTools.Add(terrainFormDrainToolLine);
			//
			// Create Slope
			//
			ToolsData terrainFormSlope = new ToolsData(ResourceHelper.GetGuid("TerrainFormSlope"));
			terrainFormSlope.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainFormSlope.ToolName = ResourceHelper.GetString("TerrainFormSlope");
			terrainFormSlope.ToolTipText = terrainFormSlope.ToolName;
			terrainFormSlope.ToolImageIndex = this.img_idxFormSlope;
			terrainFormSlope.SubOrHowTools = new ToolsDataList();
			terrainFormSlope.AttachToBaseObjectType(typeof(TerrainFormSlope));
			formingTools.SubOrHowTools.Add(terrainFormSlope);
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainFormSlopeProperties());

			ToolsData terrainFormSlopeToolRect = new ToolsData(ResourceHelper.GetGuid("TerrainFormSlopeToolRect"));
			terrainFormSlopeToolRect.ToolType = ToolsData.TypeOfTool.TYPE_2;
			// Unlike the hill, hollow and plateau rectangle nodes, the slope rectangle node takes
			// its caption from its own key instead of the shared "TerrainFormToolRect".
			terrainFormSlopeToolRect.ToolName = ResourceHelper.GetString("TerrainFormSlopeToolRect");
			terrainFormSlopeToolRect.ToolTipText = terrainFormSlopeToolRect.ToolName;
			terrainFormSlopeToolRect.ToolImageIndex = this.img_idxToolRectangle;
			terrainFormSlopeToolRect.ToolClickHandler += OnTerrainFormSlopeToolRect;
			terrainFormSlope.SubOrHowTools.Add(terrainFormSlopeToolRect);
			//
			// Terrain- Elements Tools
			//
			ToolsData elementsTools = new ToolsData(ResourceHelper.GetGuid("TerrainElements"));
			elementsTools.ToolName = ResourceHelper.GetString("TerrainElements");
			// A second Menu group for garden elements. It has a tooltip, which the forming group
			// does not set.
			elementsTools.ToolType = ToolsData.TypeOfTool.TYPE_0;
			// The group reuses the bed icon, the icon of its first element.
			elementsTools.ToolImageIndex = this.img_idxElementsBed;
			elementsTools.ToolTipText = elementsTools.ToolName;
			elementsTools.SubOrHowTools = new ToolsDataList();
			elementsTools.RibbonGroup = TerrainRibbonGroups.RibbonGroup2;
			this.m_Terrain.CategoryTools.Add(elementsTools);
			//
			// Create Bed
			//
			ToolsData terrainElementBed = new ToolsData(ResourceHelper.GetGuid("TerrainElementBed"));
			terrainElementBed.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainElementBed.ToolName = ResourceHelper.GetString("TerrainElementBed");
			terrainElementBed.ToolTipText = terrainElementBed.ToolName;
			terrainElementBed.ToolImageIndex = this.img_idxElementsBed;
			terrainElementBed.SubOrHowTools = new ToolsDataList();
			terrainElementBed.AttachToBaseObjectType(typeof(TerrainElementBed));
			elementsTools.SubOrHowTools.Add(terrainElementBed);
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainElementBedProperties());
			// Bed gets a second properties object for its border, bound to TerrainElementBed.
			// Terrace and estate register the same kind, and the single TerrainBorderProperties
			// branch of the dialog handler serves all three.
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainBorderProperties(typeof(TerrainElementBed), 0));

			ToolsData terrainElementBedToolPolygon = new ToolsData(ResourceHelper.GetGuid("TerrainElementBedToolPolygon"));
			terrainElementBedToolPolygon.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainElementBedToolPolygon.ToolName = ResourceHelper.GetString("TerrainElementBedToolPolygon");
			terrainElementBedToolPolygon.ToolTipText = terrainElementBedToolPolygon.ToolName;
			terrainElementBedToolPolygon.ToolImageIndex = this.img_idxToolPolygon;
			terrainElementBedToolPolygon.ToolClickHandler += OnTerrainElementBedToolPolygon;
			terrainElementBed.SubOrHowTools.Add(terrainElementBedToolPolygon);
			//
			// Create Path
			//
			ToolsData terrainElementPath = new ToolsData(ResourceHelper.GetGuid("TerrainElementPath"));
			terrainElementPath.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainElementPath.ToolName = ResourceHelper.GetString("TerrainElementPath");
			terrainElementPath.ToolTipText = terrainElementPath.ToolName;
			terrainElementPath.ToolImageIndex = this.img_idxElementsPath;
			terrainElementPath.SubOrHowTools = new ToolsDataList();
			terrainElementPath.AttachToBaseObjectType(typeof(TerrainElementPath));
			elementsTools.SubOrHowTools.Add(terrainElementPath);
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainElementPathProperties());

			ToolsData terrainElementPathToolPolygon = new ToolsData(ResourceHelper.GetGuid("TerrainElementPathToolPolygon"));
			terrainElementPathToolPolygon.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainElementPathToolPolygon.ToolName = ResourceHelper.GetString("TerrainElementPathToolPolygon");
			terrainElementPathToolPolygon.ToolTipText = terrainElementPathToolPolygon.ToolName;
			// The path polygon tool shows the line icon, not the polygon icon used by bed and
			// terrace.
			terrainElementPathToolPolygon.ToolImageIndex = this.img_idxToolLineSegment;
			terrainElementPathToolPolygon.ToolClickHandler += OnTerrainElementPathToolPolygon;
			terrainElementPath.SubOrHowTools.Add(terrainElementPathToolPolygon);

			// The node caption "strToolSpline" is shared with the river, estate and outer-wall
			// spline nodes.
			ToolsData terrainElementPathToolPath = new ToolsData(ResourceHelper.GetGuid("TerrainElementPathToolSpline"));
			terrainElementPathToolPath.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainElementPathToolPath.ToolName = ResourceHelper.GetString("strToolSpline");
			terrainElementPathToolPath.ToolTipText = terrainElementPathToolPath.ToolName;
			terrainElementPathToolPath.ToolImageIndex = this.img_idxToolElevationPointS;
			terrainElementPathToolPath.ToolClickHandler += OnTerrainElementPathToolSpline;
			terrainElementPath.SubOrHowTools.Add(terrainElementPathToolPath);
			//
			// Create Terrace
			//
			ToolsData terrainElementTerrace = new ToolsData(ResourceHelper.GetGuid("TerrainElementTerrace"));
			terrainElementTerrace.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainElementTerrace.ToolName = ResourceHelper.GetString("TerrainElementTerrace");
			terrainElementTerrace.ToolTipText = terrainElementTerrace.ToolName;
			terrainElementTerrace.ToolImageIndex = this.img_idxElementsTerrace;
			terrainElementTerrace.SubOrHowTools = new ToolsDataList();
			terrainElementTerrace.AttachToBaseObjectType(typeof(TerrainElementTerrace));
			elementsTools.SubOrHowTools.Add(terrainElementTerrace);
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainElementTerraceProperties());
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainBorderProperties(typeof(TerrainElementTerrace), 0));

			ToolsData terrainElementTerraceToolPolygon = new ToolsData(ResourceHelper.GetGuid("TerrainElementTerraceToolPolygon"));
			terrainElementTerraceToolPolygon.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainElementTerraceToolPolygon.ToolName = ResourceHelper.GetString("TerrainElementTerraceToolPolygon");
			terrainElementTerraceToolPolygon.ToolTipText = terrainElementTerraceToolPolygon.ToolName;
			terrainElementTerraceToolPolygon.ToolImageIndex = this.img_idxToolPolygon;
			terrainElementTerraceToolPolygon.ToolClickHandler += OnTerrainElementTerraceToolPolygon;
			terrainElementTerrace.SubOrHowTools.Add(terrainElementTerraceToolPolygon);
			//
			// Create Water
			//
			ToolsData terrainElementWater = new ToolsData(ResourceHelper.GetGuid("TerrainElementWater"));
			terrainElementWater.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainElementWater.ToolName = ResourceHelper.GetString("TerrainElementWater");
			terrainElementWater.ToolTipText = terrainElementWater.ToolName;
			terrainElementWater.ToolImageIndex = this.img_idxElementsWater;
			terrainElementWater.SubOrHowTools = new ToolsDataList();
			terrainElementWater.AttachToBaseObjectType(typeof(TerrainElementWater));
			elementsTools.SubOrHowTools.Add(terrainElementWater);
			// One TerrainElementWaterProperties object is registered for both pond and river
			// tools. At run time the dialog handler picks the water page or the river page from
			// its Style.
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainElementWaterProperties(true));

			ToolsData terrainElementWaterToolPolygon = new ToolsData(ResourceHelper.GetGuid("TerrainElementWaterToolPolygon"));
			terrainElementWaterToolPolygon.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainElementWaterToolPolygon.ToolName = ResourceHelper.GetString("TerrainElementWaterToolPolygon");
			terrainElementWaterToolPolygon.ToolTipText = terrainElementWaterToolPolygon.ToolName;
			terrainElementWaterToolPolygon.ToolImageIndex = this.img_idxToolPolygon;
			terrainElementWaterToolPolygon.ToolClickHandler += OnTerrainElementWaterToolPolygon;
			terrainElementWater.SubOrHowTools.Add(terrainElementWaterToolPolygon);

			// River polygon tool. Like the path polygon tool, it shows the line icon.
			ToolsData terrainElementRiverToolPolygon = new ToolsData(ResourceHelper.GetGuid("TerrainElementRiverToolPolygon"));
			terrainElementRiverToolPolygon.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainElementRiverToolPolygon.ToolName = ResourceHelper.GetString("TerrainElementRiverToolPolygon");
			terrainElementRiverToolPolygon.ToolTipText = terrainElementRiverToolPolygon.ToolName;
			terrainElementRiverToolPolygon.ToolImageIndex = this.img_idxToolLineSegment;
			terrainElementRiverToolPolygon.ToolClickHandler += OnTerrainElementRiverToolPolygon;
			terrainElementWater.SubOrHowTools.Add(terrainElementRiverToolPolygon);
			
			ToolsData terrainElementRiverToolSpline = new ToolsData(ResourceHelper.GetGuid("TerrainElementRiverToolSpline"));
			terrainElementRiverToolSpline.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainElementRiverToolSpline.ToolName = ResourceHelper.GetString("strToolSpline");
			terrainElementRiverToolSpline.ToolTipText = terrainElementRiverToolSpline.ToolName;
			terrainElementRiverToolSpline.ToolImageIndex = this.img_idxToolElevationPointS;
			terrainElementRiverToolSpline.ToolClickHandler += OnTerrainElementRiverToolSpline;
			terrainElementWater.SubOrHowTools.Add(terrainElementRiverToolSpline);
			//
			// Hightpoint- Tools
			//
			ToolsData terrainGeoPointToolsHowEdit = new ToolsData(ResourceHelper.GetGuid("TerrainEditContour"));
			terrainGeoPointToolsHowEdit.ToolName = ResourceHelper.GetString("TerrainEditContour");
			terrainGeoPointToolsHowEdit.ToolType = ToolsData.TypeOfTool.TYPE_2;
			terrainGeoPointToolsHowEdit.ToolImageIndex = this.img_idxToolEditContour;
			terrainGeoPointToolsHowEdit.ToolTipText = terrainGeoPointToolsHowEdit.ToolName;
			terrainGeoPointToolsHowEdit.SubOrHowTools = new ToolsDataList();
			this.m_Terrain.CategoryTools.Add(terrainGeoPointToolsHowEdit);

			ToolsData editToolContourHow1 = new ToolsData(ResourceHelper.GetGuid("TerrainContoursHow1"));
			editToolContourHow1.ToolType = ToolsData.TypeOfTool.TYPE_2;
			editToolContourHow1.ToolName = ResourceHelper.GetString("TerrainContoursHow1");
			editToolContourHow1.ToolTipText = editToolContourHow1.ToolName;
			editToolContourHow1.ToolImageIndex = this.img_idxToolGeoPoint;
			editToolContourHow1.ToolClickHandler += OnTerrainFormHeightPointToolPoint;
			terrainGeoPointToolsHowEdit.SubOrHowTools.Add(editToolContourHow1);
			// Two properties objects come with the height-point tool: TextProperties for
			// BHeightPointText labels and TerrainFormHeightPointProperties. TextProperties is
			// matched by no branch of OnAddingBaseObjectDialogPages, so that handler adds no page
			// for it.
			this.m_plugInHost.RegisterBasePropertiesObject(new TextProperties(typeof(BHeightPointText)));
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainFormHeightPointProperties());

			// Second contour tool, for height lines. It shows the spline icon and has no
			// properties registration beside it.
			ToolsData editToolContourHow2 = new ToolsData(ResourceHelper.GetGuid("TerrainContoursHow2"));
			editToolContourHow2.ToolType = ToolsData.TypeOfTool.TYPE_2;
			editToolContourHow2.ToolName = ResourceHelper.GetString("TerrainContoursHow2");
			editToolContourHow2.ToolTipText = editToolContourHow2.ToolName;
			editToolContourHow2.ToolImageIndex = this.img_idxToolElevationPointS;
			editToolContourHow2.ToolClickHandler += OnTerrainFormHeightLineToolPolygon;
			terrainGeoPointToolsHowEdit.SubOrHowTools.Add(editToolContourHow2);
			//
			//Estate- Tools
			//
			ToolsData certainToolsEstate = new ToolsData(ResourceHelper.GetGuid("Estate"));
			certainToolsEstate.ToolName = ResourceHelper.GetString("Estate");
			certainToolsEstate.ToolType = ToolsData.TypeOfTool.TYPE_2;
			certainToolsEstate.ToolImageIndex = this.img_idxEstate;
			certainToolsEstate.ToolTipText = certainToolsEstate.ToolName;
			certainToolsEstate.RibbonGroup = TerrainRibbonGroups.RibbonGroup4;
			certainToolsEstate.SubOrHowTools = new ToolsDataList();
			this.m_Terrain.CategoryTools.Add(certainToolsEstate);
			this.m_plugInHost.RegisterBasePropertiesObject(new EstateProperties(true));
			this.m_plugInHost.RegisterBasePropertiesObject(new TerrainBorderProperties(typeof(BEstate), 0));

			ToolsData certainToolsElementsHow1 = new ToolsData(ResourceHelper.GetGuid("EstateHow1"));
			certainToolsElementsHow1.ToolType = ToolsData.TypeOfTool.TYPE_2;
			certainToolsElementsHow1.ToolName = ResourceHelper.GetString("strToolPolygon");
			certainToolsElementsHow1.ToolTipText = certainToolsElementsHow1.ToolName;
			certainToolsElementsHow1.ToolImageIndex = this.img_idxToolEstatePolygon;
			// Bound to a static handler, while the rectangle and spline nodes below bind instance
			// methods. All handlers have the same (IView, Guid) shape.
			certainToolsElementsHow1.ToolClickHandler += OnTerrainElementsHow4Polygon;
			certainToolsEstate.SubOrHowTools.Add(certainToolsElementsHow1);

			ToolsData certainToolsElementsHow5 = new ToolsData(ResourceHelper.GetGuid("EstateHowRectangle"));
			certainToolsElementsHow5.ToolType = ToolsData.TypeOfTool.TYPE_2;
			certainToolsElementsHow5.ToolName = ResourceHelper.GetString("strToolRectangle");
			certainToolsElementsHow5.ToolTipText = certainToolsElementsHow5.ToolName;
			certainToolsElementsHow5.ToolImageIndex = this.img_idxToolRectangle;
			certainToolsElementsHow5.ToolClickHandler += this.OnTerrainElementsHow5Rectangle;
			certainToolsEstate.SubOrHowTools.Add(certainToolsElementsHow5);

			ToolsData certainToolsElementsHow4Spline = new ToolsData(ResourceHelper.GetGuid("EstateToolSpline"));
			certainToolsElementsHow4Spline.ToolType = ToolsData.TypeOfTool.TYPE_2;
			certainToolsElementsHow4Spline.ToolName = ResourceHelper.GetString("strToolSpline");
			certainToolsElementsHow4Spline.ToolTipText = certainToolsElementsHow4Spline.ToolName;
			certainToolsElementsHow4Spline.ToolImageIndex = this.img_idxToolElevationPointS;
			certainToolsElementsHow4Spline.ToolClickHandler += this.OnTerrainElementsHow4Spline;
			certainToolsEstate.SubOrHowTools.Add(certainToolsElementsHow4Spline);
			//
			// Fence Tools
			//
			ToolsData fenceTools = new ToolsData(ResourceHelper.GetGuid("Fence"));
			fenceTools.ToolName = Strings.Fence;
			fenceTools.ToolType = ToolsData.TypeOfTool.TYPE_2;
			fenceTools.ToolImageIndex = this.img_idxFence;
			fenceTools.ToolTipText = fenceTools.ToolName;
			fenceTools.RibbonGroup = TerrainRibbonGroups.RibbonGroup5;
			fenceTools.SubOrHowTools = new ToolsDataList();
			this.m_Terrain.CategoryTools.Add(fenceTools);

			// Two fence properties objects are registered for BaseFence, the second also given
			// PathPlaneType.PLANE as an int. The dialog handler selects them by BaseObjectType,
			// not by this plane value.
			this.m_plugInHost.RegisterBasePropertiesObject(new BaseFenceProperties(typeof(BaseFence), true));
			this.m_plugInHost.RegisterBasePropertiesObject(new BaseFenceProperties(typeof(BaseFence), (int)PathPlaneType.PLANE, true));

			// The four fence handlers differ only in the PathPlaneType they give FenceToolPolygon
			// and, for the plane node, an extra plane-picking tool. Their false and true arguments
			// are the same in all four.
			ToolsData fenceToolsHorizontalPolygon = new ToolsData(ResourceHelper.GetGuid("FencePolyHorizontal"));
			fenceToolsHorizontalPolygon.ToolType = ToolsData.TypeOfTool.TYPE_2;
			// The fence tool captions come from the fully qualified resources Strings class. The
			// outer wall tools below read the same polygon key through ResourceHelper.
			fenceToolsHorizontalPolygon.ToolName = Torvolio.PlugIns.Terrain.Resources.Strings.strToolPolygon;
			fenceToolsHorizontalPolygon.ToolTipText = fenceToolsHorizontalPolygon.ToolName;
			fenceToolsHorizontalPolygon.ToolImageIndex = this.img_idxFenceHorizontal;
			fenceToolsHorizontalPolygon.ToolClickHandler += OnTerrainFenceHorizontalPolygon;
			fenceTools.SubOrHowTools.Add(fenceToolsHorizontalPolygon);
						
			ToolsData fenceToolsBaseToPlanePolygon = new ToolsData(ResourceHelper.GetGuid("FencePolyPlane"));
			fenceToolsBaseToPlanePolygon.ToolType = ToolsData.TypeOfTool.TYPE_2;
			fenceToolsBaseToPlanePolygon.ToolName = Torvolio.PlugIns.Terrain.Resources.Strings.strChooseHorizontalPlane;
			fenceToolsBaseToPlanePolygon.ToolTipText = fenceToolsBaseToPlanePolygon.ToolName;
			fenceToolsBaseToPlanePolygon.ToolImageIndex = this.img_idxPlanePath;
			fenceToolsBaseToPlanePolygon.ToolClickHandler += OnTerrainFencePlanePolygon;
			fenceTools.SubOrHowTools.Add(fenceToolsBaseToPlanePolygon);
						
			ToolsData fenceToolsTerrainPolygon = new ToolsData(ResourceHelper.GetGuid("FencePolyFollowTerrain"));
			fenceToolsTerrainPolygon.ToolType = ToolsData.TypeOfTool.TYPE_2;
			fenceToolsTerrainPolygon.ToolName = Torvolio.PlugIns.Terrain.Resources.Strings.strFollowTerrain;
			fenceToolsTerrainPolygon.ToolTipText = fenceToolsTerrainPolygon.ToolName;
			fenceToolsTerrainPolygon.ToolImageIndex = this.img_idxFenceTerrain;
			fenceToolsTerrainPolygon.ToolClickHandler += this.OnTerrainFenceTerrainPolygon;
			fenceTools.SubOrHowTools.Add(fenceToolsTerrainPolygon);

			ToolsData fenceToolsTerrainPlanePolygon = new ToolsData(ResourceHelper.GetGuid("FencePolyFollowTerrainPlanar"));
			fenceToolsTerrainPlanePolygon.ToolType = ToolsData.TypeOfTool.TYPE_2;
			fenceToolsTerrainPlanePolygon.ToolName = Torvolio.PlugIns.Terrain.Resources.Strings.strFollowTerrainPlanar;
			fenceToolsTerrainPlanePolygon.ToolTipText = fenceToolsTerrainPlanePolygon.ToolName;
			fenceToolsTerrainPlanePolygon.ToolImageIndex = this.img_idxFenceTerrainPlane;
			fenceToolsTerrainPlanePolygon.ToolClickHandler += this.OnTerrainFenceTerrainPlanePolygon;
			fenceTools.SubOrHowTools.Add(fenceToolsTerrainPlanePolygon);
			//
			// OuterWall
			//
			ToolsData outerWallTools = new ToolsData(ResourceHelper.GetGuid("OuterWall"));
			outerWallTools.ToolName = ResourceHelper.GetString("OuterWall");
			outerWallTools.ToolType = ToolsData.TypeOfTool.TYPE_2;
			outerWallTools.ToolImageIndex = this.img_idxOuterWall;
			outerWallTools.ToolTipText = outerWallTools.ToolName;
			// Placed in RibbonGroup5 beside the fence group.
			outerWallTools.RibbonGroup = TerrainRibbonGroups.RibbonGroup5;
			outerWallTools.SubOrHowTools = new ToolsDataList();
			this.m_Terrain.CategoryTools.Add(outerWallTools);

			// Matched by the OuterWallProperties branch of the dialog handler, which uses
			// wall-specific 16 and 32 pixel bitmaps instead of the terrain ones.
			this.m_plugInHost.RegisterBasePropertiesObject(new OuterWallProperties());

			ToolsData outerWallToolsPolygon = new ToolsData(ResourceHelper.GetGuid("OuterWallPoly"));
			outerWallToolsPolygon.ToolType = ToolsData.TypeOfTool.TYPE_2;
			outerWallToolsPolygon.ToolName = ResourceHelper.GetString("strToolPolygon");
			outerWallToolsPolygon.ToolTipText = outerWallToolsPolygon.ToolName;
			outerWallToolsPolygon.ToolImageIndex = this.img_idxToolPolygon;
			outerWallToolsPolygon.ToolClickHandler += OnTerrainOuterWallPolygon;
			outerWallTools.SubOrHowTools.Add(outerWallToolsPolygon);

			ToolsData outerWallToolsSpline = new ToolsData(ResourceHelper.GetGuid("OuterWallSpline"));
			outerWallToolsSpline.ToolType = ToolsData.TypeOfTool.TYPE_2;
			outerWallToolsSpline.ToolName = ResourceHelper.GetString("strToolSpline");
			outerWallToolsSpline.ToolTipText = outerWallToolsSpline.ToolName;
			outerWallToolsSpline.ToolImageIndex = this.img_idxToolElevationPointS;
			outerWallToolsSpline.ToolClickHandler += OnTerrainOuterWallSpline;
			outerWallTools.SubOrHowTools.Add(outerWallToolsSpline);
			//
			// NorthArrow
			//
			ToolsData northArrowTools = new ToolsData(ResourceHelper.GetGuid("NorthArrow"));
			northArrowTools.ToolName = Strings.strNorthArrow;
			// ButtonWithoutState in the category with RibbonToolType TYPE_2 on the ribbon. This is a
			// single-action button that has a click handler and no sub-tools.
			northArrowTools.ToolType = ToolsData.TypeOfTool.TYPE_1;
			northArrowTools.ToolImageIndex = this.img_idxNorthArrow;
			northArrowTools.ToolTipText = northArrowTools.ToolName;
			northArrowTools.RibbonGroup = TerrainRibbonGroups.RibbonGroup6;
			northArrowTools.RibbonToolType = ToolsData.TypeOfTool.TYPE_2;
			northArrowTools.SubOrHowTools = new ToolsDataList();
			northArrowTools.ToolClickHandler += OnNorthArrow;
			this.m_Terrain.CategoryTools.Add(northArrowTools);
			//
			// Excavation
			//
			ToolsData excavationTools = new ToolsData(ResourceHelper.GetGuid("TerrainVolume"));
			excavationTools.ToolName = Strings.strTerrainVolume;
			excavationTools.ToolType = ToolsData.TypeOfTool.TYPE_1;
			excavationTools.RibbonToolType = ToolsData.TypeOfTool.TYPE_2;
			excavationTools.ToolImageIndex = this.img_idxExcavation;
			excavationTools.SubOrHowTools = new ToolsDataList();
			excavationTools.RibbonGroup = TerrainRibbonGroups.RibbonGroup3;
			excavationTools.ToolClickHandler += OnExcavation;
			this.m_Terrain.CategoryTools.Add(excavationTools);
			//
			// Register Terrain- Tool Category
			//
			this.m_plugInHost.CategoryAddTools(this.m_Terrain,
				ApplicationRibbonTabs.Terrain,
				TerrainRibbonGroups.RibbonGroup0.ToString());
			//
			// Register Config data
			//
			this.m_plugInHost.RegisterConfigCategory(this);

			// Registered after the category is added. BaseTerrainProperties is the first type
			// tested in the dialog handler.
			this.m_plugInHost.RegisterBasePropertiesObject(new BaseTerrainProperties(false));

			// AddingDialogPages is a static event of BaseProperties, so the static handler
			// receives every properties object that raises it. It acts only on the types it
			// recognizes.
			BaseProperties.AddingDialogPages += OnAddingBaseObjectDialogPages;
		}

		public void Dispose()
		{
		}

		/// <summary>
		/// Name, Author, Description and Version return values fixed in the constructor and do not
		/// change after Initialize.
		/// </summary>
		public string Description
		{
			get { return this.c_TerrainDescription; }
		}

		public string Author
		{
			get { return this.c_TerrainAuthor; }
		}

		public string Name
		{
			get { return this.c_TerrainName; }
		}

		public string Version
		{
			get { return this.m_version; }
		}
		#endregion
		//
		//Behaviors
		//

		//
		// Bed Tools
		//
		private static void OnTerrainElementBedToolPolygon(IView view, Guid sender)
		{
			// Every drawing handler follows the same pattern. It builds the tool on the view's
			// document and active foil, with a resource caption, a null fourth argument and
			// Exclusive mode, and then pushes it onto the document's tool stack. The true flag is
			// passed the same way everywhere.
			Tool tool =
				new TerrainElementBedToolPolygon(view.Document,
													view.ActiveFoil,
													ResourceHelper.GetString("TerrainElementBedToolPolygon"),
													null,
													Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}
		//
		// Path Tools
		//
		private static void OnTerrainElementPathToolPolygon(IView view, Guid sender)
		{
			Tool tool =
				new TerrainElementPathToolPolygon(view.Document,
													view.ActiveFoil,
													ResourceHelper.GetString("TerrainElementPathToolPolygon"),
													null,
													Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}

		private static void OnTerrainElementPathToolSpline(IView view, Guid sender)
		{
			// The spline tool is built with the "TerrainElementPathToolPolygon" caption, the same
			// key the polygon handler uses.
			Tool tool =
				new TerrainElementPathToolSpline(view.Document,
													view.ActiveFoil,
													ResourceHelper.GetString("TerrainElementPathToolPolygon"),
													null,
													Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}
		//
		// Terrace Tools
		//
		private static void OnTerrainElementTerraceToolPolygon(IView view, Guid sender)
		{
			Tool tool =
				new TerrainElementTerraceToolPolygon(view.Document,
														view.ActiveFoil,
														ResourceHelper.GetString("TerrainElementTerraceToolPolygon"),
														null,
														Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}
		//
		// Water Tools
		//
		private static void OnTerrainElementWaterToolPolygon(IView view, Guid sender)
		{
			Tool tool =
				new TerrainElementWaterToolPolygon(view.Document,
													view.ActiveFoil,
													ResourceHelper.GetString("TerrainElementWaterToolPolygon"),
													null,
													Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}

		private static void OnTerrainElementRiverToolPolygon(IView view, Guid sender)
		{
			// The river tools are Tool types separate from the pond tool, yet they sit under the
			// same water element node.
			Tool tool =
				new TerrainElementRiverToolPolygon(view.Document,
													view.ActiveFoil,
													ResourceHelper.GetString("TerrainElementRiverToolPolygon"),
													null,
													Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}

		private static void OnTerrainElementRiverToolSpline(IView view, Guid sender)
		{
			// The caption comes from the generic "strToolSpline" key, matching the river spline
			// node's own caption.
			Tool tool =
				new TerrainElementRiverToolSpline(view.Document,
													view.ActiveFoil,
													ResourceHelper.GetString("strToolSpline"),
													null,
													Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}

		//
		// Tools from the hill group
		//
		private static void OnTerrainFormHillToolRect(IView view, Guid sender)
		{
			// Each forming handler builds the Tool type named after its node, for example
			// TerrainFormHillToolRect for the hill rectangle node.
			Tool tool = new TerrainFormHillToolRect(view.Document,
														view.ActiveFoil,
														ResourceHelper.GetString("TerrainFormHillToolRect"),
														null,
														Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}
		//
		// Tools from the hole group
		//
		private static void OnTerrainFormHollowToolRect(IView view, Guid sender)
		{
			// The hollow, plateau, bank, drain and slope handlers repeat this with their own Tool
			// type and caption key.
			Tool tool = new TerrainFormHollowToolRect(view.Document,
														view.ActiveFoil,
														ResourceHelper.GetString("TerrainFormHollowToolRect"),
														null,
														Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}
		//
		// Tools from the plateau group
		//
		private static void OnTerrainFormPlateauToolRect(IView view, Guid sender)
		{
			Tool tool = new TerrainFormPlateauToolRect(view.Document,
														view.ActiveFoil,
														ResourceHelper.GetString("TerrainFormPlateauToolRect"),
														null,
														Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}
		//
		// Tools from the bank group
		//
		private static void OnTerrainFormBankToolLine(IView view, Guid sender)
		{
			Tool tool = new TerrainFormBankToolLine(view.Document,
													view.ActiveFoil,
													ResourceHelper.GetString("TerrainFormBankToolLine"),
													null,
													Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}
		//
		// Tools from the drain group
		//
		private static void OnTerrainFormDrainToolLine(IView view, Guid sender)
		{
			Tool tool = new TerrainFormDrainToolLine(view.Document,
														view.ActiveFoil,
														ResourceHelper.GetString("TerrainFormDrainToolLine"),
														null,
														Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}
		//
		// Tools from the slope group
		//
		private static void OnTerrainFormSlopeToolRect(IView view, Guid sender)
		{
			Tool tool = new TerrainFormSlopeToolRect(view.Document,
														view.ActiveFoil,
														ResourceHelper.GetString("TerrainFormSlopeToolRect"),
														null,
														Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}
		//
		// Terrain Tools
		//
		//
		// The geo point tools
		//
		private static void OnTerrainFormHeightPointToolPoint(IView view, Guid sender)
		{
			// Captioned with "TerrainContoursHow1", the same key as its ribbon node.
			Tool tool = new TerrainFormHeightPointToolPoint(view.Document,
																view.ActiveFoil,
																ResourceHelper.GetString("TerrainContoursHow1"),
																null,
																Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}
		//
		// The hight line tools
		//
		private static void OnTerrainFormHeightLineToolPolygon(IView view, Guid sender)
		{
			// The height-line tool uses the "TerrainContoursHow2" caption of its own ribbon node.
			Tool tool = new TerrainFormHeightLineToolPolygon(view.Document,
																view.ActiveFoil,
																ResourceHelper.GetString("TerrainContoursHow2"),
																null,
																Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}

		//
		// The area tools
		//
		private static void OnTerrainElementsHow4Polygon(IView view, Guid sender)
		{
			// Captioned with "TerrainElementsHow4", a key that no ribbon node in Initialize uses.
			Tool tool = new EstateToolPolygon
						(
						view.Document,
						view.ActiveFoil,
						ResourceHelper.GetString("TerrainElementsHow4"),
						null,
						Tool.ExclusiveMode.HIGHLIGHT
						);
			view.Document.ToolStack.Push(tool, true);
			new ToolChoosePlane(view.Document, view.ActiveFoil, Strings.strChoosElement);
		}

		private void OnTerrainElementsHow4Spline(IView view, Guid sender)
		{
			// The caption key "strEstateToolSpline" differs from the "strToolSpline" key of the
			// estate spline node.
			Tool tool = new EstateToolSpline(view.Document,
												 view.ActiveFoil,
												 ResourceHelper.GetString("strEstateToolSpline"),
												 null,
												 Tool.ExclusiveMode.HIGHLIGHT);
			view.Document.ToolStack.Push(tool, true);
		}
		//
		// The rectangle tool
		//
		private void OnTerrainElementsHow5Rectangle(IView view, Guid sender)
		{
			Tool tool;

			// Same pattern as the other drawing handlers, with declaration and assignment split.
			// It uses the shared "TerrainFormToolRect" caption key, like the hill, hollow and
			// plateau nodes.
			tool = new EstateToolRectangle(view.Document,
												 view.ActiveFoil,
												 ResourceHelper.GetString("TerrainFormToolRect"),
												 null,
												 Tool.ExclusiveMode.HIGHLIGHT);

			view.Document.ToolStack.Push(tool, true);
		}
		//
		// The excavation tool
		//
		private static void OnExcavation(IView view, Guid sender)
		{
			// Each click creates a fresh ExcavationProperties and calls ShowDialog on it. View and
			// sender are not used, so the result does not depend on the active document.
			var stat = new ExcavationProperties();

			stat.ShowDialog();
		}

		private static void OnTerrainFenceHorizontalPolygon(IView view, Guid sender)
		{
			Tool fenceTool;

			// Horizontal fence: FenceToolPolygon with PathPlaneType.HORIZONTAL, pushed on its own.
			fenceTool = new FenceToolPolygon(
								view.Document,
								view.ActiveFoil,
								false,
								true,
								PathPlaneType.HORIZONTAL);
			view.Document.ToolStack.Push(fenceTool, true);
		}

		private static void OnTerrainFencePlanePolygon(IView view, Guid sender)
		{
			Tool fenceTool;
			// Same tool and plane type as the horizontal handler, but pushed with false.
			// ToolChoosePlane3D is then pushed with true, so it sits above the fence tool on the
			// stack.
			fenceTool = new FenceToolPolygon(
								view.Document,
								view.ActiveFoil,
								false,
								true,
								PathPlaneType.HORIZONTAL);
			view.Document.ToolStack.Push(fenceTool, false);

			Tool toolChoosePlane = new ToolChoosePlane3D(view.Document, view.ActiveFoil, string.Empty, true);
			view.Document.ToolStack.Push(toolChoosePlane, true);
		}

		private void OnTerrainFenceTerrainPolygon(IView view, Guid sender)
		{
			// Built like the other fence handlers, with PathPlaneType.PLANE, the same plane value
			// given to the second registered fence properties object.
			Tool fenceTool = new FenceToolPolygon(
											view.Document,
											view.ActiveFoil,
											false,
											true,
											PathPlaneType.PLANE);
			view.Document.ToolStack.Push(fenceTool, true);
		}

		private void OnTerrainFenceTerrainPlanePolygon(IView view, Guid sender)
		{
			// Uses PathPlaneType.TERRAIN. The node bound to this handler is captioned with
			// strFollowTerrainPlanar.
			Tool fenceTool = new FenceToolPolygon(
											view.Document,
											view.ActiveFoil,
											false,
											true,
											PathPlaneType.TERRAIN);
			view.Document.ToolStack.Push(fenceTool, true);
		}
		//
		// OuterWall
		//
		private static void OnTerrainOuterWallPolygon(IView view, Guid sender)
		{
			// The polygon wall tool takes two false flags and no caption string, unlike the Tool
			// constructors in the element handlers.
			Tool outerWallTool = new OuterWallTool(view.Document,
													view.ActiveFoil,
													false,
													false);
			view.Document.ToolStack.Push(outerWallTool, true);
		}

		private static void OnTerrainOuterWallSpline(IView view, Guid sender)
		{
			// The spline wall tool needs only the document and the active foil.
			Tool outerWallTool = new OuterWallToolSpline(view.Document,
														   view.ActiveFoil);
			view.Document.ToolStack.Push(outerWallTool, true);
		}

		private static void OnNorthArrow(IView view, Guid sender)
		{
			// Outside the top view the click does nothing. Only a ViewManTopView, or a type
			// derived from it, passes this test.
			if (view.ViewMap.ViewMan is ViewManTopView)
			{
				// Looks up existing north arrows in the document, with false passed through as it
				// stands.
				List<BNorthArrow> northArrows =
					view.Document.FindBaseObjectsByType<BNorthArrow>(false);

				// When none is found, one is created, inserted and added to the list, so index 0
				// below is valid in both cases. When several are found, only the first gets its
				// dialog.
				if (northArrows.Count == 0)
				{
					// Erstelle einen neue Nordpfeil am Anfang der Zeichnung.

					var northArrow = new BNorthArrow(view.Document);

					// Inserted under the document's FoilShell rather than the view's active foil,
					// so the new arrow does not depend on which foil is active.
					view.Document.Insert(northArrow, view.Document.FoilShell);
					northArrows.Add(northArrow);
				}
				northArrows[0].ShowDialog();
			}
		}
		//
		// Methode for dialog objects.
		//
		private static void OnAddingBaseObjectDialogPages(Object sender, AddDialogPagesEventArgs e)
		{
			if (sender is BaseTerrainProperties)
			{
				var terrainProperties = sender as BaseTerrainProperties;
				var terrainPropertiesPage = new BaseTerrainPropertiesPage();
				terrainPropertiesPage.SetDataReference(terrainProperties);
				// Most pages share the generic terrain bitmaps, imgTerrain16 for the tree and
				// imgTerrain32 for the list.
				terrainPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainPropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainPropertiesPage);
				}
			}
			else if (sender is TerrainFormHillProperties)
			{
				var terrainFormHillProperties = sender as TerrainFormHillProperties;
				var terrainFormHillPropertiesPage = new TerrainFormHillPropertiesPage();
				terrainFormHillPropertiesPage.SetDataReference(terrainFormHillProperties);
				terrainFormHillPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainFormHillPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainFormHillPropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainFormHillPropertiesPage);
				}
			}
			else if (sender is TerrainFormHollowProperties)
			{
				var terrainFormHollowProperties = sender as TerrainFormHollowProperties;
				
				var terrainFormHollowPropertiesPage = new TerrainFormHollowPropertiesPage();
				terrainFormHollowPropertiesPage.SetDataReference(terrainFormHollowProperties);
				terrainFormHollowPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainFormHollowPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainFormHollowPropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainFormHollowPropertiesPage);
				}
			}
			else if (sender is TerrainFormPlateauProperties)
			{
				var terrainFormPlateauProperties = sender as TerrainFormPlateauProperties;

				var terrainFormPlateauPropertiesPage = new TerrainFormPlateauPropertiesPage();
				terrainFormPlateauPropertiesPage.SetDataReference(terrainFormPlateauProperties);
				terrainFormPlateauPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainFormPlateauPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainFormPlateauPropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainFormPlateauPropertiesPage);
				}
			}
			else if (sender is TerrainFormBankProperties)
			{
				var terrainFormBankProperties = sender as TerrainFormBankProperties;

				var terrainFormBankPropertiesPage = new TerrainFormBankPropertiesPage();
				terrainFormBankPropertiesPage.SetDataReference(terrainFormBankProperties);
				terrainFormBankPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainFormBankPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainFormBankPropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainFormBankPropertiesPage);
				}
			}
			else if (sender is TerrainFormDrainProperties)
			{
				//
				//Drain- Dialog
				//
				var terrainFormDrainProperties = sender as TerrainFormDrainProperties;

				var terrainFormDrainPropertiesPage = new TerrainFormDrainPropertiesPage();
				terrainFormDrainPropertiesPage.SetDataReference(terrainFormDrainProperties);
				terrainFormDrainPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainFormDrainPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainFormDrainPropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainFormDrainPropertiesPage);
				}
			}
			else if (sender is TerrainFormSlopeProperties)
			{
				//
				//Slope- Dialog
				//
				var terrainFormSlopeProperties = sender as TerrainFormSlopeProperties;

				var terrainFormSlopePropertiesPage = new TerrainFormSlopePropertiesPage();
				terrainFormSlopePropertiesPage.SetDataReference(terrainFormSlopeProperties);
				terrainFormSlopePropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainFormSlopePropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainFormSlopePropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainFormSlopePropertiesPage);
				}
			}
			else if (sender is TerrainFormHeightPointProperties)
			{
				//
				//Dialoge fuer HeightPoints
				//
				var terrainFormHeightPointProperties = sender as TerrainFormHeightPointProperties;

				var terrainFormHeightPointPropertiesPage = new TerrainFormHeightPointPropertiesPage();
				terrainFormHeightPointPropertiesPage.SetDataReference(terrainFormHeightPointProperties);
				terrainFormHeightPointPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainFormHeightPointPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainFormHeightPointPropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainFormHeightPointPropertiesPage);
				}
			}
			else if (sender is TerrainElementBedProperties)
			{
				//
				//Dialoge fuer ElementsBed
				//
				var terrainElementBedProperties = sender as TerrainElementBedProperties;

				var terrainElementBedPropertiesPage = new TerrainElementBedPropertiesPage();
				terrainElementBedPropertiesPage.SetDataReference(terrainElementBedProperties);
				terrainElementBedPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainElementBedPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainElementBedPropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainElementBedPropertiesPage);
				}
			}
			else if (sender is TerrainElementPathProperties)
			{
				//
				//Dialoge fuer ElementsPath
				//
				var terrainElementPathProperties = sender as TerrainElementPathProperties;

				var terrainElementPathPropertiesPage = new TerrainElementPathPropertiesPage();
				terrainElementPathPropertiesPage.SetDataReference(terrainElementPathProperties);
				terrainElementPathPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainElementPathPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainElementPathPropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainElementPathPropertiesPage);
				}
			}
			else if (sender is TerrainElementTerraceProperties)
			{
				//
				//Dialoge for Elements Terrace.
				//
				var terrainElementTerraceProperties = sender as TerrainElementTerraceProperties;

				var terrainElementTerracePropertiesPage = new TerrainElementTerracePropertiesPage();
				terrainElementTerracePropertiesPage.SetDataReference(terrainElementTerraceProperties);
				terrainElementTerracePropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainElementTerracePropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainElementTerracePropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainElementTerracePropertiesPage);
				}
			}
			else if (sender is TerrainElementWaterProperties)
			{
				//
				//Dialoge for Elements Water.
				//
				var terrainElementWaterProperties = sender as TerrainElementWaterProperties;

				// One property type serves both element kinds. Lake gets the pond page, and every
				// other Style gets the river page bound to the same object.
				if (terrainElementWaterProperties.Style == TerrainElementWater.Style.WATER
					|| terrainElementWaterProperties.Style == TerrainElementWater.Style.Lake || terrainElementWaterProperties.Style == TerrainElementWater.Style.Horizontal)
				{
					// Reached for Style WATER, Lake or Horizontal, so a Lake-style object gets
					// this water page. Any other Style falls to the river page below, bound to the
					// same properties object.
					var terrainElementWaterPropertiesPage = new TerrainElementWaterPropertiesPage();
					terrainElementWaterPropertiesPage.SetDataReference(terrainElementWaterProperties);
					terrainElementWaterPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
					terrainElementWaterPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

					if (e.ParentPageNode != null)
					{
						e.ParentPageNode.PageNodes.Add(terrainElementWaterPropertiesPage);
					}
					else
					{
						e.PageContainer.PageNodes.Add(terrainElementWaterPropertiesPage);
					}
				}
				else
				{
					var terrainElementRiverPropertiesPage = new TerrainElementRiverPropertiesPage();
					terrainElementRiverPropertiesPage.SetDataReference(terrainElementWaterProperties);
					terrainElementRiverPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
					terrainElementRiverPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

					if (e.ParentPageNode != null)
					{
						e.ParentPageNode.PageNodes.Add(terrainElementRiverPropertiesPage);
					}
					else
					{
						e.PageContainer.PageNodes.Add(terrainElementRiverPropertiesPage);
					}
				}
			}
			else if (sender is TerrainFormHeightLineProperties)
			{
				//
				//Dialoge for ContourLines
				//
				var terrainContourLinesProperties = sender as TerrainFormHeightLineProperties;

				// Height-line properties get their own page with the generic terrain images.
				var terrainContourLinesPropertiesPage = new TerrainFormHeightLinePropertiesPage();
				terrainContourLinesPropertiesPage.SetDataReference(terrainContourLinesProperties);
				terrainContourLinesPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainContourLinesPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainContourLinesPropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainContourLinesPropertiesPage);
				}
			}
			else if (sender is EstateProperties)
			{
				//
				//Dialoge for Estate.
				//
				var terrainEstateProperties = sender as EstateProperties;

				var terrainEstatePropertiesPage = new EstatePropertiesPage();
				terrainEstatePropertiesPage.SetDataReference(terrainEstateProperties);
				terrainEstatePropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgTerrain16");
				terrainEstatePropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgTerrain32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(terrainEstatePropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(terrainEstatePropertiesPage);
				}
			}
			else if (sender is TerrainBorderProperties)
			{
				//
				//Dialoges for borders
				//
				var borderProperties = sender as TerrainBorderProperties;

				// Border pages use the 32-pixel border bitmap for both the tree and the list
				// image.
				var borderPropertiesPage = new TerrainBorderPropertiesPage();
				borderPropertiesPage.SetDataReference(borderProperties);
				borderPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgBorder32");
				borderPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgBorder32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(borderPropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(borderPropertiesPage);
				}
			}
			else if (sender is BaseFenceProperties
				&& ((BaseFenceProperties)sender).BaseObjectType == typeof(BaseFence))
			{
				//
				// Dialog of fence
				//
				var baseFenceProperties = sender as BaseFenceProperties;

				// OnlyCurrentSegment is recomputed each time the page is added. It is true only if
				// the parent is an IHighlightSubNodeProvider that reports IsHighlighted and a
				// current segment exists. A null parent, or one of another type, yields false
				// through ?. and ??.
				baseFenceProperties.OnlyCurrentSegment =
					((baseFenceProperties.Parent as IHighlightSubNodeProvider)?.IsHighlighted ?? false)
					&& baseFenceProperties.CurrentSegment != null;
				// The fence page gets a list image but no tree image, unlike every other page
				// here.
				BaseFencePropertiesPage baseFencePropertiesPage = new BaseFencePropertiesPage();
				baseFencePropertiesPage.SetDataReference(baseFenceProperties);
				baseFencePropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgFence32");

				if (e.ParentPageNode != null)
				{
					e.ParentPageNode.PageNodes.Add(baseFencePropertiesPage);
				}
				else
				{
					e.PageContainer.PageNodes.Add(baseFencePropertiesPage);
				}
			}
			else if (sender is OuterWallProperties)
			{
				var outerWallProperties = sender as OuterWallProperties;

				if (outerWallProperties != null)
				{
					var outerWallPropertiesPage = new OuterWallPropertiesPage();
					outerWallPropertiesPage.SetDataReference(outerWallProperties);
					outerWallPropertiesPage.TreeImage = (Image)ResourceHelper.LoadBitmap("imgOuterWall16");
					outerWallPropertiesPage.ListImage = (Image)ResourceHelper.LoadBitmap("imgOuterWall32");

					if (e.ParentPageNode != null)
					{
						e.ParentPageNode.PageNodes.Add(outerWallPropertiesPage);
					}
					else
					{
						e.PageContainer.PageNodes.Add(outerWallPropertiesPage);
					}
				}
			}
			else if (sender is NorthArrowProperties)
			{
				var northArrowProperties = sender as NorthArrowProperties;

				if (northArrowProperties != null)
				{
					// Uses the fully qualified page type and Torvolio.CyCore's ResourceHelper. The
					// images are set before SetDataReference here, the reverse of the other
					// branches.
					var northArrowPropertiesPage = new Torvolio.PlugIns.Terrain.NorthArrow.NorthArrowPropertiesPage();
					northArrowPropertiesPage.ListImage =
						(Image)Torvolio.CyCore.ResourceHelper.LoadBitmap("imgNorthArrow32");
					northArrowPropertiesPage.TreeImage =
						(Image)Torvolio.CyCore.ResourceHelper.LoadBitmap("imgNorthArrow16");
					northArrowPropertiesPage.SetDataReference(northArrowProperties);

					if (e.ParentPageNode != null)
					{
						e.ParentPageNode.PageNodes.Add(northArrowPropertiesPage);
					}
					else
					{
						e.PageContainer.PageNodes.Add(northArrowPropertiesPage);
					}
				}
			}
		}
	}
}
