/*
 * Supplies roof, dormer, roof-window and solar-panel tools to the host application. The
 * constructor fills the shared static image list, storing each icon's index in a static field, and
 * subscribes handlers to host events for roof conversion, new and loaded documents, pasting and
 * dormer moves. Initialize then uses those indices to build the tool tree, the property objects, a
 * cladding visibility toggle and a timber-list menu entry, and hands them to the plug-in host.
 * Later, click handlers push placement tools onto the active document's ToolStack, and
 * Properties_AddingDialogPages builds the properties-dialog pages that match the type of the
 * properties object that raised it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Roof.Cladding;
using Torvolio.PlugIns.RoofConstruction.Dormers;
using Torvolio.PlugIns.RoofConstruction.Openings;
using Torvolio.PlugIns.RoofConstruction.RoofPanels;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.RoofConstruction
{
	/// <summary>
	/// Most handlers are static, so they work without a reference to the instance and share the
	/// static image list. Only the document-event handlers and the timber-list menu handler are
	/// instance methods, bound to the object that subscribed them.
	/// </summary>
	public class RoofConstruction : IPlugIn
	{
		/// <summary>
		/// Each index field holds the value returned by ImageList.Images.Add, which is the position
		/// of the added image. The constructor clears the list first, so the first add gives 0.
		/// That makes i_RoofShape 0, i_insertRoofShape 1 and i_howRoofRect 2, and so on down the
		/// constructor. Because the fields are static, every instance reads the same indices.
		/// </summary>
		private static int i_RoofShape;
		private static int i_insertRoofShape;
		private static int i_howRoofRect;
		private static int i_howRoofPoly;
		private static int i_howRoofAuto;
		private static int i_DormerShed;
		private static int i_Dormer;
		private static int i_DormerTriangle;
		private static int i_DormerHip;
		private static int i_DormerTrapezoidal;
		private static int i_DormerArc;
		private static int i_DormerEyebrow;
		private static int i_DormerHow1P;
		private static int i_DormerHow2Points;
		private static int i_RoofWindow;
		private static int i_SolarPanel;
		private static int i_DefaultHowFree;
		private static int i_DefaultHowRelative;
		private static int i_DefaultHowMatrix;
		private static int i_CladdingOnOff;

		/// <summary>
		/// Localized name, description and author are read from resources once, when each instance
		/// is created, and are returned unchanged by the matching properties.
		/// </summary>
		private readonly string m_strName = ResourceHelper.GetString("PlugInName");
		private readonly string m_strDescription = ResourceHelper.GetString("PlugInDescription");
		private readonly string m_strAuthor = ResourceHelper.GetString("PlugInAuthor");
		/// <summary>
		/// Version of the assembly that contains this class, formatted by Version.ToString with all
		/// of its defined components, for example four dot-separated numbers.
		/// </summary>
		private readonly string m_strVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();

		public RoofConstruction()
		{
			// Magenta pixels are treated as transparent for every image added with
			// ilst.TransparentColor. The matrix and cladding icons pass Color.Transparent instead,
			// so magenta is not keyed out of those two bitmaps.
			RoofConstruction.ilst.TransparentColor = Color.Magenta;
			// Clearing first makes the indices start at 0. Because ilst is static and shared,
			// constructing another instance rebuilds the same list in the same order rather than
			// appending to it.
			RoofConstruction.ilst.Images.Clear();
			// Both fields load the same bitmap but get separate indices. One is used as the
			// category icon in Initialize, the other by the insert-roof tools.
			RoofConstruction.i_RoofShape = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.insertRoofShape.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_insertRoofShape = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.insertRoofShape.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_howRoofRect = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.howRoofRect.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_howRoofPoly = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.howRoofPoly.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_howRoofAuto = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.howRoofAuto.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_DormerShed = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerShed.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_Dormer = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerGable.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_DormerTriangle = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerTriangle.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_DormerHip = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerHip.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_DormerTrapezoidal = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerTrapezoidal.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_DormerArc = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerArc.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_DormerEyebrow = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerEyebrow.bmp"), RoofConstruction.ilst.TransparentColor);
			// Some icons come from embedded manifest resources through the Bitmap(Type, string)
			// constructor; others come from ResourceHelper.LoadBitmap by key. Either way the
			// returned index is stored in the matching field.
			RoofConstruction.i_DormerHow1P = RoofConstruction.ilst.Images.Add(ResourceHelper.LoadBitmap("imgDormerHow1"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_DormerHow2Points = RoofConstruction.ilst.Images.Add(new Bitmap(typeof(RoofConstruction), "Images.DormerHow2Points.bmp"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_RoofWindow = RoofConstruction.ilst.Images.Add(ResourceHelper.LoadBitmap("btnRoofWindow"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_SolarPanel = RoofConstruction.ilst.Images.Add(ResourceHelper.LoadBitmap("btnSolarPanel"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_DefaultHowFree = RoofConstruction.ilst.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowFree"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_DefaultHowMatrix = RoofConstruction.ilst.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowMatrix"), Color.Transparent);
			RoofConstruction.i_DefaultHowRelative = RoofConstruction.ilst.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowRelative"), RoofConstruction.ilst.TransparentColor);
			RoofConstruction.i_CladdingOnOff = RoofConstruction.ilst.Images.Add(ResourceHelper.LoadBitmap("imgCladdingOnOff"), Color.Transparent);
			// Static handlers go to static events. When a roof is converted, the handler forwards
			// the object to BaseRoofShape.
			BaseRoof.OnConvertRoof += RoofConstruction.Add_DocumentLoaded_ToConvert;
			// Both new and loaded documents get the properties-dialog reroute handler, so each
			// document that passes through either event is covered.
			Application.DocManager.DocumentCreated += this.OnDocumentCreated;
			Application.DocManager.DocumentLoaded += this.OnDocumentLoaded;
			// A pasted dormer is turned into a placement tool by PasteDormer.
			Document.PasteCopiedObject += RoofConstruction.PasteDormer;
			// A moving dormer asks GetTargetEvent for a transfer tool through this event's out
			// argument.
			BaseDormerShape.DormerMove += RoofConstruction.GetTargetEvent;
		}

		/// <summary>
		/// Builds the whole UI registration in one pass. It looks up or creates the category,
		/// registers the two object types and their subtype names, then builds a tool tree of
		/// category, groups, object tools and how-tools. It also registers property objects and
		/// cursor handlers, adds the toolbar and ribbon entries and the menu entry, and maps
		/// specialized placement tools to two file categories. Nothing here checks whether it has
		/// run before.
		/// </summary>
		public void Initialize(IPlugInHost plugInHost)
		{
			string name = ResourceHelper.GetString("strCategoryRoofConstruction");
			// Reuses a category that already has this localized name, so roof objects share it
			// instead of getting a second category with the same name.
			BaseObjectCategory baseObjectCategory = Application.Categories.FindCategoryByName(name, false);
			if (baseObjectCategory == null)
			{
				baseObjectCategory = new BaseObjectCategory(null, name, true, true, true);
			}
			Type type = typeof(BaseRoofShape);
			plugInHost.RegisterBaseObjectType(baseObjectCategory, type, ResourceHelper.GetString("strRoof"), true);
			plugInHost.RegisterBaseObjectType(baseObjectCategory, typeof(BaseDormerShape), ResourceHelper.GetString("strDormerDetails"), true);
			// Three subtype names for BaseRoofShape. ViewingToolOnOff later builds a
			// VisibilitySubType for BaseRoofShape with three flags, the same count as these names.
			baseObjectCategory.BaseObjectSubTypes.Add(type, new string[]
			{
				ResourceHelper.GetString("strRoofCladding"),
				ResourceHelper.GetString("strRoofStructure"),
				ResourceHelper.GetString("strRoofDetails")
			});
			// Root of the tool tree. It uses the shared image list and the roof icon, and the
			// ribbon registration near the end of this method adds it.
			CategoryToolsData toolsData = new CategoryToolsData(ResourceHelper.GetGuid("RoofConstruction"))
			{
				CategoryPlugIn = this,
				CategoryAndToolsImageList = RoofConstruction.ilst,
				CategoryImageIndex = RoofConstruction.i_RoofShape,
				CategoryName = ResourceHelper.GetString("CategoryName")
			};
			toolsData.CategoryToolTipText = toolsData.CategoryName;
			// The roof-insert entry is a Sub tool, that is a group. It holds one BaseObject tool
			// attached to BaseRoofShape, which in turn holds three how-tools for rectangle,
			// polygon and automatic placement.
			toolsData.CategoryTools = new ToolsDataList();
			ToolsData toolsData2 = new ToolsData(ResourceHelper.GetGuid("mt_RoofInsert"));
			toolsData2.ToolName = ResourceHelper.GetString("strRoofInsert");
			toolsData2.ToolType = ToolsData.TypeOfTool.Sub;
			toolsData2.ToolImageIndex = RoofConstruction.i_insertRoofShape;
			toolsData2.ToolTipText = toolsData2.ToolName;
			toolsData2.SubOrHowTools = new ToolsDataList();
			toolsData.CategoryTools.Add(toolsData2);
			ToolsData toolsData3 = new ToolsData(ResourceHelper.GetGuid("st_insertRoof"));
			toolsData3.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData3.ToolName = ResourceHelper.GetString("insertRoofShape");
			toolsData3.ToolTipText = toolsData3.ToolName;
			toolsData3.ToolImageIndex = RoofConstruction.i_insertRoofShape;
			// Attaches the insert tool to BaseRoofShape with the number 0. Dormer tools below pass
			// a different number each, from 0 to 6.
			toolsData3.AttachToBaseObjectType(typeof(BaseRoofShape), 0);
			toolsData2.SubOrHowTools.Add(toolsData3);
			ToolsData toolsData6 = new ToolsData(ResourceHelper.GetGuid("ht_howRoofRect"));
			toolsData6.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData6.ToolName = ResourceHelper.GetString("howRoofRect");
			toolsData6.ToolTipText = toolsData6.ToolName;
			toolsData6.ToolImageIndex = RoofConstruction.i_howRoofRect;
			// A how-tool's click handler receives the active view and a tool id. OnHowRoofRect
			// ignores the id and only checks the view.
			toolsData6.ToolClickHandler = new ToolClickEventHandler(RoofConstruction.OnHowRoofRect);
			// toolsData3 was created without a how-tool list. This first check creates it, and the
			// same checks before the next two adds find it already set.
			if (toolsData3.SubOrHowTools == null)
			{
				toolsData3.SubOrHowTools = new ToolsDataList();
			}
			toolsData3.SubOrHowTools.Add(toolsData6);
			ToolsData toolsData7 = new ToolsData(ResourceHelper.GetGuid("ht_howRoofPoly"));
			toolsData7.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData7.ToolName = ResourceHelper.GetString("howRoofPoly");
			toolsData7.ToolTipText = toolsData7.ToolName;
			toolsData7.ToolImageIndex = RoofConstruction.i_howRoofPoly;
			toolsData7.ToolClickHandler = new ToolClickEventHandler(RoofConstruction.OnHowRoofPoly);
			if (toolsData3.SubOrHowTools == null)
			{
				toolsData3.SubOrHowTools = new ToolsDataList();
			}
			toolsData3.SubOrHowTools.Add(toolsData7);
			ToolsData toolsData8 = new ToolsData(ResourceHelper.GetGuid("ht_howRoofAuto"));
			toolsData8.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData8.ToolName = ResourceHelper.GetString("howRoofAuto");
			toolsData8.ToolTipText = toolsData8.ToolName;
			toolsData8.ToolImageIndex = RoofConstruction.i_howRoofAuto;
			toolsData8.ToolClickHandler = new ToolClickEventHandler(RoofConstruction.OnHowRoofAuto);
			if (toolsData3.SubOrHowTools == null)
			{
				toolsData3.SubOrHowTools = new ToolsDataList();
			}
			toolsData3.SubOrHowTools.Add(toolsData8);
			// The dormer group uses the gable icon as its own image, the same index as the gable
			// dormer tool.
			ToolsData toolsData9 = new ToolsData(ResourceHelper.GetGuid("Dormers"));
			toolsData9.ToolName = ResourceHelper.GetString("Dormers");
			toolsData9.ToolType = ToolsData.TypeOfTool.Sub;
			toolsData9.ToolImageIndex = RoofConstruction.i_Dormer;
			toolsData9.ToolTipText = toolsData9.ToolName;
			toolsData9.SubOrHowTools = new ToolsDataList();
			toolsData.CategoryTools.Add(toolsData9);
			ToolsData toolsData10 = new ToolsData(ResourceHelper.GetGuid("DormerGable"));
			toolsData10.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData10.ToolName = ResourceHelper.GetString("DormerGable");
			toolsData10.ToolTipText = toolsData10.ToolName;
			toolsData10.ToolImageIndex = RoofConstruction.i_Dormer;
			// Each of the seven dormer shapes is a BaseObject tool attached to BaseDormerShape
			// with its own number. All of them are added to the dormer group's list.
			toolsData10.AttachToBaseObjectType(typeof(BaseDormerShape), 1);
			toolsData9.SubOrHowTools.Add(toolsData10);
			ToolsData toolsData11 = new ToolsData(ResourceHelper.GetGuid("DormerShed"));
			toolsData11.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData11.ToolName = ResourceHelper.GetString("DormerShed");
			toolsData11.ToolTipText = toolsData11.ToolName;
			toolsData11.ToolImageIndex = RoofConstruction.i_DormerShed;
			toolsData11.AttachToBaseObjectType(typeof(BaseDormerShape), 0);
			toolsData9.SubOrHowTools.Add(toolsData11);
			ToolsData toolsData12 = new ToolsData(ResourceHelper.GetGuid("DormerHip"));
			toolsData12.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData12.ToolName = ResourceHelper.GetString("DormerHip");
			toolsData12.ToolTipText = toolsData12.ToolName;
			toolsData12.ToolImageIndex = RoofConstruction.i_DormerHip;
			toolsData12.AttachToBaseObjectType(typeof(BaseDormerShape), 3);
			toolsData9.SubOrHowTools.Add(toolsData12);
			ToolsData toolsData13 = new ToolsData(ResourceHelper.GetGuid("DormerTriangle"));
			toolsData13.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData13.ToolName = ResourceHelper.GetString("DormerTriangle");
			toolsData13.ToolTipText = toolsData13.ToolName;
			toolsData13.ToolImageIndex = RoofConstruction.i_DormerTriangle;
			toolsData13.AttachToBaseObjectType(typeof(BaseDormerShape), 2);
			toolsData9.SubOrHowTools.Add(toolsData13);
			ToolsData toolsData14 = new ToolsData(ResourceHelper.GetGuid("DormerTrapezoidal"));
			toolsData14.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData14.ToolName = ResourceHelper.GetString("DormerTrapez");
			toolsData14.ToolTipText = toolsData14.ToolName;
			toolsData14.ToolImageIndex = RoofConstruction.i_DormerTrapezoidal;
			toolsData14.AttachToBaseObjectType(typeof(BaseDormerShape), 4);
			toolsData9.SubOrHowTools.Add(toolsData14);
			ToolsData toolsData15 = new ToolsData(ResourceHelper.GetGuid("DormerArc"));
			toolsData15.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData15.ToolName = ResourceHelper.GetString("DormerArc");
			toolsData15.ToolTipText = toolsData15.ToolName;
			toolsData15.ToolImageIndex = RoofConstruction.i_DormerArc;
			toolsData15.AttachToBaseObjectType(typeof(BaseDormerShape), 5);
			toolsData9.SubOrHowTools.Add(toolsData15);
			ToolsData toolsData16 = new ToolsData(ResourceHelper.GetGuid("DormerEyebrow"));
			toolsData16.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData16.ToolName = ResourceHelper.GetString("DormerEyebrow");
			toolsData16.ToolTipText = toolsData16.ToolName;
			toolsData16.ToolImageIndex = RoofConstruction.i_DormerEyebrow;
			toolsData16.AttachToBaseObjectType(typeof(BaseDormerShape), 6);
			toolsData9.SubOrHowTools.Add(toolsData16);
			// This one-point how-tool and the two-point one below are each created once and then
			// added to every dormer shape tool, so all seven shapes share the same two objects.
			// The handlers learn the shape from the id they receive, through findDormerType.
			ToolsData toolsData17 = new ToolsData(ResourceHelper.GetGuid("DormerHow1"));
			toolsData17.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData17.ToolName = ResourceHelper.GetString("DormerHow1");
			toolsData17.ToolTipText = toolsData17.ToolName;
			toolsData17.ToolImageIndex = RoofConstruction.i_DormerHow1P;
			toolsData17.ToolClickHandler = new ToolClickEventHandler(RoofConstruction.OnDormerHow1P);
			// Unlike the other tools, this id is a fixed Guid literal rather than a resource
			// lookup.
			ToolsData toolsData18 = new ToolsData(new Guid("{7D426692-636A-4B48-8075-47F35D6B23AD}"));
			toolsData18.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData18.ToolName = ResourceHelper.GetString("DormerHow2P");
			toolsData18.ToolTipText = toolsData18.ToolName;
			toolsData18.ToolImageIndex = RoofConstruction.i_DormerHow2Points;
			toolsData18.ToolClickHandler = new ToolClickEventHandler(RoofConstruction.OnDormerHow2P);
			// Walks the seven dormer shape tools added above. It creates a how-tool list for each
			// that lacks one and appends the two shared how-tools.
			foreach (ToolsData toolsData20 in toolsData9.SubOrHowTools)
			{
				if (toolsData20.SubOrHowTools == null)
				{
					toolsData20.SubOrHowTools = new ToolsDataList();
				}
				toolsData20.SubOrHowTools.Add(toolsData17);
				toolsData20.SubOrHowTools.Add(toolsData18);
			}
			// Roof-window object tool with a single how-tool for free placement, attached to
			// BaseRoofWindow.
			ToolsData toolsData21 = new ToolsData(ResourceHelper.GetGuid("RoofWindowTool"));
			toolsData21.ToolName = ResourceHelper.GetString("strRoofWindowToolName");
			toolsData21.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData21.ToolImageIndex = RoofConstruction.i_RoofWindow;
			toolsData21.ToolTipText = toolsData21.ToolName;
			toolsData21.AttachToBaseObjectType(typeof(BaseRoofWindow), 0);
			toolsData21.SubOrHowTools = new ToolsDataList();
			toolsData.CategoryTools.Add(toolsData21);
			ToolsData toolsData22 = new ToolsData(ResourceHelper.GetGuid("RoofWindowHowFree"));
			toolsData22.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData22.ToolName = ResourceHelper.GetString("strHowPlaceFree");
			toolsData22.ToolTipText = toolsData22.ToolName;
			toolsData22.ToolImageIndex = RoofConstruction.i_DefaultHowFree;
			// OnRoofWindowHowFree acts only when the id it receives equals the RoofWindowTool id.
			toolsData22.ToolClickHandler = new ToolClickEventHandler(RoofConstruction.OnRoofWindowHowFree);
			toolsData21.SubOrHowTools.Add(toolsData22);
			// Properties objects for roof windows. Their dialog pages are supplied by the
			// BaseRoofWindowProperties and RoofWindowRepresentationProperties branches of
			// Properties_AddingDialogPages.
			plugInHost.RegisterBasePropertiesObject(new BaseRoofWindowProperties());
			plugInHost.RegisterBasePropertiesObject(new BaseOpeningProperties(typeof(BaseRoofWindow), 0));
			plugInHost.RegisterBasePropertiesObject(new RoofWindowRepresentationProperties());
			// Both cursor handlers subscribe to the same static event. Each sets a cursor only
			// when the sender is its own type, so they do not overwrite each other for unrelated
			// objects.
			BaseObject.CursorRequest += RoofConstruction.Window_OnCursorRequest;
			// Solar-panel object tool with two how-tools, matrix placement and then free
			// placement. Both handlers require the SolarPanelTool id.
			ToolsData toolsData23 = new ToolsData(ResourceHelper.GetGuid("SolarPanelTool"));
			toolsData23.ToolName = ResourceHelper.GetString("strSolarPanelToolName");
			toolsData23.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData23.ToolImageIndex = RoofConstruction.i_SolarPanel;
			toolsData23.ToolTipText = toolsData23.ToolName;
			toolsData23.AttachToBaseObjectType(typeof(BaseSolarPanel), 0);
			toolsData23.SubOrHowTools = new ToolsDataList(2);
			toolsData.CategoryTools.Add(toolsData23);
			ToolsData toolsData24 = new ToolsData(ResourceHelper.GetGuid("SolarPanelHowMatrix"));
			toolsData24.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData24.ToolName = ResourceHelper.GetString("strHowPlaceMatrix");
			toolsData24.ToolTipText = toolsData24.ToolName;
			toolsData24.ToolImageIndex = RoofConstruction.i_DefaultHowMatrix;
			toolsData24.ToolClickHandler = new ToolClickEventHandler(RoofConstruction.OnSolarPanelHowMatrix);
			toolsData23.SubOrHowTools.Add(toolsData24);
			ToolsData toolsData25 = new ToolsData(ResourceHelper.GetGuid("SolarPanelHowFree"));
			toolsData25.ToolType = ToolsData.TypeOfTool.BaseObject;
			toolsData25.ToolName = ResourceHelper.GetString("strHowPlaceFree");
			toolsData25.ToolTipText = toolsData25.ToolName;
			toolsData25.ToolImageIndex = RoofConstruction.i_DefaultHowFree;
			toolsData25.ToolClickHandler = new ToolClickEventHandler(RoofConstruction.OnSolarPanelHowFree);
			toolsData23.SubOrHowTools.Add(toolsData25);
			plugInHost.RegisterBasePropertiesObject(new BaseSolarPanelProperties());
			plugInHost.RegisterBasePropertiesObject(new RoofPanelRepresentationProperties(typeof(BaseSolarPanel), 0));
			BaseObject.CursorRequest += RoofConstruction.SolarPanel_OnCursorRequest;
			// Builds a single toggle button for the View toolbar that switches roof cladding
			// visibility through ViewingToolOnOff.
			ToolbarToolsData toolbarToolsData = new ToolbarToolsData(ApplicationToolbars.View);
			toolbarToolsData.ParentPlugIn = this;
			toolbarToolsData.ToolbarToolsImageList = RoofConstruction.ilst;
			toolbarToolsData.ToolbarTools = new ToolsDataList(1);
			ToolsData toolsData26 = new ToolsData(ResourceHelper.GetGuid("CladdingOnOff"));
			toolsData26.ToolName = ResourceHelper.GetString("strCladdingOnOff");
			toolsData26.ToolType = ToolsData.TypeOfTool.ToggleButton;
			toolsData26.ToolImageIndex = RoofConstruction.i_CladdingOnOff;
			toolsData26.ToolTipText = toolsData26.ToolName;
			toolsData26.DisplayStyle = ToolsData.ToolStyle.TticImageOnly;
			toolsData26.ToolClickHandler = new ToolClickEventHandler(RoofConstruction.ViewingToolOnOff);
			toolbarToolsData.ToolbarTools.Add(toolsData26);
			plugInHost.ToolbarAddTools(toolbarToolsData);
			// The same toggle is placed again, by its tool id, on the View ribbon tab's Visibility
			// group and on the quick access toolbar. This reuses the one tool rather than creating
			// new ones.
			plugInHost.RibbonTabAddExistingTool(toolsData26.ToolID.ToString(), ApplicationRibbonTabs.View.ToString(), ViewRibbonGroups.Visibility.ToString());
			plugInHost.QuickAccessToolBarAddExistingTools(toolsData26.ToolID);
			// Registers the finished category tree on the Building ribbon tab's Roof group. This
			// runs after every tool has been attached, so the tree is complete when the host
			// receives it.
			plugInHost.CategoryAddTools(toolsData, ApplicationRibbonTabs.Building, BuildingRibbonGroups.Roof.ToString());
			// One roof-shape properties object and one dormer properties object per dormer type,
			// seven in all. After them come wall and layout properties for the front, left and
			// right dormer walls, keyed by BaseDormer.WallSubType.
			RoofShapeProperties baseproperties = new RoofShapeProperties();
			plugInHost.RegisterBasePropertiesObject(baseproperties);
			plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.Shed));
			plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.Arc));
			plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.Eyebrow));
			plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.Gable));
			plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.Hip));
			plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.Trapezoidal));
			plugInHost.RegisterBasePropertiesObject(new DormerShapeProperties(eDormerTypes.Triangle));
			plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.Front), false));
			plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.Left), false));
			plugInHost.RegisterBasePropertiesObject(new BaseWallProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.Right), false));
			plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.Front), false));
			plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.Left), false));
			plugInHost.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseDormerShape), BaseDormer.WallSubType(WallLocation.Right), false));
			// Every BaseProperties dialog that is building its pages raises this static event, and
			// Properties_AddingDialogPages adds pages according to the sender's type.
			BaseProperties.AddingDialogPages += RoofConstruction.Properties_AddingDialogPages;
			// Output-menu entry that opens the timber list through OnTimberListClick.
			PlugInMenuEntry plugInMenuEntry = new PlugInMenuEntry(this, ResourceHelper.GetString("menuTimberList"), MenuCategories.Output, SubMenuCategories.ResultsColored, new MenuEntryEventHandler(this.OnTimberListClick), -1, null)
			{
				Activate = MenuEntryActivation.StaticAndDynamic
			};
			plugInHost.MenuAddEntry(plugInMenuEntry);
			// Each IO category is looked up by key. Only when it exists is a specialized placement
			// tool type mapped to it, roof windows for the first and solar panels for the second.
			IFileTypeCategory itc = IOManager.IOCategories[AECCategoryType.SDS2Data];
			if (itc != null)
			{
				ToolPlaceObject.SpecializedToolTypes[itc] = typeof(RoofWindowTool);
			}
			IFileTypeCategory itc2 = IOManager.IOCategories[AECCategoryType.SolarQuarivik];
			if (itc2 != null)
			{
				ToolPlaceObject.SpecializedToolTypes[itc2] = typeof(SolarPanelTool);
			}
		}

		public void Dispose()
		{
		}

		/// <summary>
		/// The four metadata properties return the values fixed when the instance was constructed.
		/// </summary>
		public string Description
		{
			get
			{
				return this.m_strDescription;
			}
		}

		public string Author
		{
			get
			{
				return this.m_strAuthor;
			}
		}

		public string Name
		{
			get
			{
				return this.m_strName;
			}
		}

		public string Version
		{
			get
			{
				return this.m_strVersion;
			}
		}

		/// <summary>
		/// Adapter from BaseRoof.OnConvertRoof to the static method on BaseRoofShape. The object is
		/// passed through unchanged.
		/// </summary>
		private static void Add_DocumentLoaded_ToConvert(object a)
		{
			BaseRoofShape.Add_DocumentLoaded_ToConvert(a);
		}

		/// <summary>
		/// Removing before adding leaves exactly one subscription of this handler per document,
		/// even if the event fires twice for the same document. Removing a handler that is not
		/// subscribed does nothing.
		/// </summary>
		private void OnDocumentLoaded(DocumentEventArgs a)
		{
			a.Document.ReroutePropertiesDialog -= this.Document_ReroutePropertiesDialog;
			a.Document.ReroutePropertiesDialog += this.Document_ReroutePropertiesDialog;
		}

		private void OnDocumentCreated(DocumentEventArgs a)
		{
			a.Document.ReroutePropertiesDialog -= this.Document_ReroutePropertiesDialog;
			a.Document.ReroutePropertiesDialog += this.Document_ReroutePropertiesDialog;
		}

		/// <summary>
		/// The sender is ignored; only the event arguments are passed on to BaseRoofShape.
		/// </summary>
		private void Document_ReroutePropertiesDialog(object sender, ReroutePropertiesDialogEventArgs e)
		{
			BaseRoofShape.ReroutePropertiesDialog(e);
		}

		/// <summary>
		/// Each placement handler does nothing unless there is a view, it is a graphic view and it
		/// has a document. The new tool is bound to that document and its active foil and then
		/// pushed onto the document's tool stack.
		/// </summary>
		private static void OnHowRoofRect(IView view, Guid a_guidToolId)
		{
			if (view != null && view.IsGraphicView && view.Document != null)
			{
				RoofToolRect roofToolRect = new RoofToolRect(view.Document, view.ActiveFoil, ResourceHelper.GetString("strRoofUndoText"), null, Tool.ExclusiveMode.Nonexclusive);
				view.Document.ToolStack.Push(roofToolRect, true);
			}
		}

		private static void OnHowRoofPoly(IView view, Guid a_guidToolId)
		{
			if (view != null && view.IsGraphicView && view.Document != null)
			{
				RoofToolPoly roofToolPoly = new RoofToolPoly(view.Document, view.ActiveFoil, ResourceHelper.GetString("strRoofUndoText"), null, Tool.ExclusiveMode.Nonexclusive);
				view.Document.ToolStack.Push(roofToolPoly, true);
			}
		}

		private static void OnHowRoofAuto(IView view, Guid a_guidToolId)
		{
			if (view != null && view.IsGraphicView && view.Document != null)
			{
				// The automatic roof tool takes only the document, foil and undo text, with none
				// of the extra arguments the other two roof tools receive.
				RoofToolOnePoint roofToolOnePoint = new RoofToolOnePoint(view.Document, view.ActiveFoil, ResourceHelper.GetString("strRoofUndoText"));
				view.Document.ToolStack.Push(roofToolOnePoint, true);
			}
		}

		/// <summary>
		/// Gable is the fallback shape. findDormerType replaces it when the id matches one of the
		/// seven dormer-shape tool ids.
		/// </summary>
		private static void OnDormerHow1P(IView view, Guid a_guidToolId)
		{
			if (view != null && view.IsGraphicView && view.Document != null)
			{
				eDormerTypes edormerTypes = eDormerTypes.Gable;
				edormerTypes = RoofConstruction.findDormerType(a_guidToolId, edormerTypes);
				ToolDormerShapeOnePoint toolDormerShapeOnePoint = new ToolDormerShapeOnePoint(view.Document, view.ActiveFoil, ResourceHelper.GetString("DormerHow1"), null, Tool.ExclusiveMode.Nonexclusive, edormerTypes);
				view.Document.ToolStack.Push(toolDormerShapeOnePoint, true);
			}
		}

		/// <summary>
		/// Same as the one-point handler, but the tool collects two points.
		/// </summary>
		private static void OnDormerHow2P(IView view, Guid a_guidToolId)
		{
			if (view != null && view.IsGraphicView && view.Document != null)
			{
				eDormerTypes edormerTypes = eDormerTypes.Gable;
				edormerTypes = RoofConstruction.findDormerType(a_guidToolId, edormerTypes);
				ToolDormerShapeTwoPoints toolDormerShapeTwoPoints = new ToolDormerShapeTwoPoints(view.Document, view.ActiveFoil, ResourceHelper.GetString("DormerHow2Points"), null, Tool.ExclusiveMode.Nonexclusive, edormerTypes);
				view.Document.ToolStack.Push(toolDormerShapeTwoPoints, true);
			}
		}

		/// <summary>
		/// Same pattern, using the relative placement tool and the reference-placement text.
		/// </summary>
		private static void OnDormerHowRelative(IView view, Guid a_guidToolId)
		{
			if (view != null && view.IsGraphicView && view.Document != null)
			{
				eDormerTypes edormerTypes = eDormerTypes.Gable;
				edormerTypes = RoofConstruction.findDormerType(a_guidToolId, edormerTypes);
				ToolDormerShapeRelative toolDormerShapeRelative = new ToolDormerShapeRelative(view.Document, view.ActiveFoil, ResourceHelper.GetString("strHowPlaceReference"), null, Tool.ExclusiveMode.Nonexclusive, edormerTypes);
				view.Document.ToolStack.Push(toolDormerShapeRelative, true);
			}
		}

		/// <summary>
		/// Compares the tool id with each dormer-shape tool id in turn, looking each one up through
		/// ResourceHelper.GetGuid on every call; the first match wins. When nothing matches, edt is
		/// returned unchanged. For example, the DormerHip id gives Hip, while the shared one-point
		/// how-tool id leaves the Gable passed in by the caller.
		/// </summary>
		private static eDormerTypes findDormerType(Guid a_guidToolId, eDormerTypes edt)
		{
			if (a_guidToolId == ResourceHelper.GetGuid("DormerShed"))
			{
				edt = eDormerTypes.Shed;
			}
			else if (a_guidToolId == ResourceHelper.GetGuid("DormerGable"))
			{
				edt = eDormerTypes.Gable;
			}
			else if (a_guidToolId == ResourceHelper.GetGuid("DormerTriangle"))
			{
				edt = eDormerTypes.Triangle;
			}
			else if (a_guidToolId == ResourceHelper.GetGuid("DormerHip"))
			{
				edt = eDormerTypes.Hip;
			}
			else if (a_guidToolId == ResourceHelper.GetGuid("DormerTrapezoidal"))
			{
				edt = eDormerTypes.Trapezoidal;
			}
			else if (a_guidToolId == ResourceHelper.GetGuid("DormerArc"))
			{
				edt = eDormerTypes.Arc;
			}
			else if (a_guidToolId == ResourceHelper.GetGuid("DormerEyebrow"))
			{
				edt = eDormerTypes.Eyebrow;
			}
			return edt;
		}

		/// <summary>
		/// Builds the dormer properties tree. A main page goes under the parent node, or the
		/// container if there is none, and eight detail pages are nested under it. Triangle,
		/// Trapezoidal, Arc and Eyebrow dormers then get a front section page and a wings page at
		/// the top level. Shed, Gable and Hip get one section page per roof section. RafterPage and
		/// EavesDetails receive false here, whereas the roof-style branch passes true to both.
		/// </summary>
		private static void OnGableWallPageAdd(DormerBaseProperties a, AddDialogPagesEventArgs e)
		{
			DormerMainPage dormerMainPage = new DormerMainPage();
			dormerMainPage.SetDataReference(a);
			// If neither a parent node nor a container is set, the main page is not attached, but
			// its child pages are still added to it below.
			if (e.ParentPageNode != null)
			{
				e.ParentPageNode.PageNodes.Add(dormerMainPage);
			}
			else if (e.PageContainer != null)
			{
				e.PageContainer.PageNodes.Add(dormerMainPage);
			}
			RoofMaterialsPropertiesPage roofMaterialsPropertiesPage = new RoofMaterialsPropertiesPage(true);
			roofMaterialsPropertiesPage.SetDataReference(a);
			dormerMainPage.PageNodes.Add(roofMaterialsPropertiesPage);
			RoofCladdingPropertiesPage roofCladdingPropertiesPage = new RoofCladdingPropertiesPage(true);
			roofCladdingPropertiesPage.SetDataReference(a);
			dormerMainPage.PageNodes.Add(roofCladdingPropertiesPage);
			WoodConstructionPage woodConstructionPage = new WoodConstructionPage(true);
			woodConstructionPage.SetDataReference(a);
			dormerMainPage.PageNodes.Add(woodConstructionPage);
			WoodDimensionsPage woodDimensionsPage = new WoodDimensionsPage(true);
			woodDimensionsPage.SetDataReference(a);
			dormerMainPage.PageNodes.Add(woodDimensionsPage);
			RafterPage rafterPage = new RafterPage(false);
			rafterPage.SetDataReference(a);
			dormerMainPage.PageNodes.Add(rafterPage);
			EavesDetails eavesDetails = new EavesDetails(false);
			eavesDetails.SetDataReference(a);
			dormerMainPage.PageNodes.Add(eavesDetails);
			VergeDetailsPropertiesPage vergeDetailsPropertiesPage = new VergeDetailsPropertiesPage(true);
			vergeDetailsPropertiesPage.SetDataReference(a);
			dormerMainPage.PageNodes.Add(vergeDetailsPropertiesPage);
			DormerWallPage dormerWallPage = new DormerWallPage();
			dormerWallPage.SetDataReference(a);
			dormerMainPage.PageNodes.Add(dormerWallPage);
			// Any exception while adding type-specific pages is logged under "Dormer_Add" and not
			// rethrown. Pages added before the failure stay in the dialog.
			try
			{
				// First pass: the four shapes handled here get only section 0, and DormerShowPage1
				// receives null for the left and right list because it is never used at index 0.
				// Shed, Gable and Hip match no case here.
				switch (a.Typ)
				{
				case eDormerTypes.Triangle:
				{
					dormerMainPage.Text = ResourceHelper.GetString("DormerTriangle");
					RoofSectionType[] a_rstAcceptUR = new RoofSectionType[]
					{
						RoofSectionType.Triangle
					};
					RoofConstruction.DormerShowPage1(a, e, a_rstAcceptUR, null, 0);
					DormerTrianglePage dormerTrianglePage = new DormerTrianglePage();
					dormerTrianglePage.SetDataReference(a);
					dormerTrianglePage.Text = ResourceHelper.GetString("DormerWings");
					e.PageDialog.PageContainer.PageNodes.Add(dormerTrianglePage);
					break;
				}
				case eDormerTypes.Trapezoidal:
				{
					dormerMainPage.Text = ResourceHelper.GetString("DormerTrapez");
					// new RoofSectionType[1] is a one-element array holding the enum's default
					// value, the value 0. The front page therefore accepts only that section type.
					RoofSectionType[] a_rstAcceptUR = new RoofSectionType[1];
					RoofConstruction.DormerShowPage1(a, e, a_rstAcceptUR, null, 0);
					DormerTrapezPage dormerTrapezPage = new DormerTrapezPage();
					dormerTrapezPage.SetDataReference(a);
					dormerTrapezPage.Text = ResourceHelper.GetString("DormerWings");
					e.PageDialog.PageContainer.PageNodes.Add(dormerTrapezPage);
					break;
				}
				case eDormerTypes.Arc:
				{
					dormerMainPage.Text = ResourceHelper.GetString("DormerArc");
					RoofSectionType[] a_rstAcceptUR = new RoofSectionType[]
					{
						RoofSectionType.Triangle
					};
					RoofConstruction.DormerShowPage1(a, e, a_rstAcceptUR, null, 0);
					DormerArcPage dormerArcPage = new DormerArcPage();
					dormerArcPage.SetDataReference(a);
					dormerArcPage.Text = ResourceHelper.GetString("DormerWings");
					e.PageDialog.PageContainer.PageNodes.Add(dormerArcPage);
					break;
				}
				case eDormerTypes.Eyebrow:
				{
					dormerMainPage.Text = ResourceHelper.GetString("DormerEyebrow");
					RoofSectionType[] a_rstAcceptUR = new RoofSectionType[1];
					RoofConstruction.DormerShowPage1(a, e, a_rstAcceptUR, null, 0);
					DormerEyebrowPage dormerEyebrowPage = new DormerEyebrowPage();
					dormerEyebrowPage.SetDataReference(a);
					dormerEyebrowPage.Text = ResourceHelper.GetString("DormerWings");
					e.PageDialog.PageContainer.PageNodes.Add(dormerEyebrowPage);
					break;
				}
				}
				// Second pass over every roof section, for Shed, Gable and Hip only; the other
				// four shapes match no case. DormerShowPage1 adds pages only for indices 0 to 2.
				// For example, a Gable with three sections gets a front page that accepts Triangle
				// or Quad, and left and right pages that accept Quad or Quad2.
				int count = a.RoofSections.Count;
				for (int sectionIndex = 0; sectionIndex < count; sectionIndex++)
				{
					switch (a.Typ)
					{
					case eDormerTypes.Shed:
					{
						// Shed: the front accepts only the enum's default value, and the sides
						// accept Triangle.
						RoofSectionType[] a_rstAcceptN = new RoofSectionType[1];
						RoofSectionType[] a_rstAcceptUR = new RoofSectionType[]
						{
							RoofSectionType.Triangle
						};
						RoofConstruction.DormerShowPage1(a, e, a_rstAcceptN, a_rstAcceptUR, sectionIndex);
						break;
					}
					case eDormerTypes.Gable:
					{
						RoofSectionType[] a_rstAcceptN = new RoofSectionType[]
						{
							RoofSectionType.Triangle,
							RoofSectionType.Quad
						};
						RoofSectionType[] a_rstAcceptUR = new RoofSectionType[]
						{
							RoofSectionType.Quad,
							RoofSectionType.Quad2
						};
						RoofConstruction.DormerShowPage1(a, e, a_rstAcceptN, a_rstAcceptUR, sectionIndex);
						break;
					}
					// Hip: the front accepts four section types and the sides accept Quad or
					// Quad2.
					case eDormerTypes.Hip:
					{
						RoofSectionType[] a_rstAcceptN = new RoofSectionType[]
						{
							RoofSectionType.Triangle,
							RoofSectionType.Quad,
							RoofSectionType.Trapez,
							RoofSectionType.Quad2
						};
						RoofSectionType[] a_rstAcceptUR = new RoofSectionType[]
						{
							RoofSectionType.Quad,
							RoofSectionType.Quad2
						};
						RoofConstruction.DormerShowPage1(a, e, a_rstAcceptN, a_rstAcceptUR, sectionIndex);
						break;
					}
					}
				}
			}
			catch (Exception a_exc)
			{
				Logging.Log(null, "Dormer_Add", a_exc, LoggingType.Error);
			}
		}

		/// <summary>
		/// Adds one roof-section page. Index 0 is labelled as the front and uses rstAcceptN;
		/// indices 1 and 2 are labelled left and right and use rstAcceptUR. Any other index returns
		/// without adding a page. The section is read by index before the switch, so nProp must be
		/// a valid index into dsp.RoofSections.
		/// </summary>
		private static void DormerShowPage1(DormerBaseProperties dsp, AddDialogPagesEventArgs e, RoofSectionType[] rstAcceptN, RoofSectionType[] rstAcceptUR, int nProp)
		{
			string str = "";
			RoofSection roofSection = dsp.RoofSections[nProp];
			RoofSectionPage roofSectionPage = null;
			switch (nProp)
			{
			case 0:
				roofSectionPage = new RoofSectionPage(nProp, rstAcceptN);
				str = ResourceHelper.GetString("DormerFront");
				break;
			case 1:
				roofSectionPage = new RoofSectionPage(nProp, rstAcceptUR);
				str = ResourceHelper.GetString("DormerLeft");
				break;
			case 2:
				roofSectionPage = new RoofSectionPage(nProp, rstAcceptUR);
				str = ResourceHelper.GetString("DormerRight");
				break;
			}
			if (roofSectionPage == null)
			{
				return;
			}
			roofSectionPage.SetDataReference(dsp);
			roofSectionPage.Text = str;
			// The section keeps a reference to its page, so the section can reach the page that
			// edits it. The page is placed at the top level of the dialog's container, not under
			// the dormer main page.
			dsp.RoofSections[nProp].DialogPage = roofSectionPage;
			e.PageDialog.PageContainer.PageNodes.Add(roofSectionPage);
		}

		/// <summary>
		/// Chooses pages by the sender's type. The is-checks run in order and the first match wins,
		/// so a sender matching several of these types only gets the first branch's pages. Any
		/// exception is logged and swallowed.
		/// </summary>
		private static void Properties_AddingDialogPages(object sender, AddDialogPagesEventArgs a)
		{
			// Without event arguments or a page dialog there is nowhere to add pages, so nothing
			// is done.
			if (a == null || a.PageDialog == null)
			{
				return;
			}
			try
			{
				// Roof style: a common page holds seven detail pages. A construction page at the
				// top level holds one section page per roof section, but only when the properties
				// have a parent.
				if (sender is RoofStyleProperties)
				{
					RoofStyleProperties roofStyleProperties = sender as RoofStyleProperties;
					CommonPage commonPage = new CommonPage();
					commonPage.SetDataReference(roofStyleProperties);
					if (a.ParentPageNode != null)
					{
						a.ParentPageNode.PageNodes.Add(commonPage);
					}
					else if (a.PageContainer != null)
					{
						a.PageContainer.PageNodes.Add(commonPage);
					}
					RoofMaterialsPropertiesPage roofMaterialsPropertiesPage = new RoofMaterialsPropertiesPage(true);
					roofMaterialsPropertiesPage.SetDataReference(roofStyleProperties);
					commonPage.PageNodes.Add(roofMaterialsPropertiesPage);
					RoofCladdingPropertiesPage roofCladdingPropertiesPage = new RoofCladdingPropertiesPage(true);
					roofCladdingPropertiesPage.SetDataReference(roofStyleProperties);
					commonPage.PageNodes.Add(roofCladdingPropertiesPage);
					WoodConstructionPage woodConstructionPage = new WoodConstructionPage(true);
					woodConstructionPage.SetDataReference(roofStyleProperties);
					commonPage.PageNodes.Add(woodConstructionPage);
					WoodDimensionsPage woodDimensionsPage = new WoodDimensionsPage(true);
					woodDimensionsPage.SetDataReference(roofStyleProperties);
					commonPage.PageNodes.Add(woodDimensionsPage);
					RafterPage rafterPage = new RafterPage(true);
					rafterPage.SetDataReference(roofStyleProperties);
					commonPage.PageNodes.Add(rafterPage);
					EavesDetails eavesDetails = new EavesDetails(true);
					eavesDetails.SetDataReference(roofStyleProperties);
					commonPage.PageNodes.Add(eavesDetails);
					VergeDetailsPropertiesPage vergeDetailsPropertiesPage = new VergeDetailsPropertiesPage(true);
					vergeDetailsPropertiesPage.SetDataReference(roofStyleProperties);
					commonPage.PageNodes.Add(vergeDetailsPropertiesPage);
					RoofConstructionPage roofConstructionPage = new RoofConstructionPage(true);
					roofConstructionPage.SetDataReference(roofStyleProperties);
					a.PageDialog.PageContainer.PageNodes.Add(roofConstructionPage);
					if (roofStyleProperties.Parent != null)
					{
						RoofSectionList roofSections = roofStyleProperties.RoofSections;
						for (int i = 0; i < roofSections.Count; i++)
						{
							RoofSection roofSection = roofSections[i];
							RoofSectionPage roofSectionPage = new RoofSectionPage(i, true);
							roofSectionPage.SetDataReference(roofStyleProperties);
							roofSections[i].DialogPage = roofSectionPage;
							roofConstructionPage.PageNodes.Add(roofSectionPage);
							// Jamb and sill pages are skipped when the first crease's pitch is
							// close to a right angle. |cos| ≤ 0.0017 holds only there; cos 89.9°
							// is about 0.00175, so the cut-off lies within about a tenth of a
							// degree of vertical. Only crease 0 of each section is checked.
							if (Util.Abs(Util.Cos(roofSection.RoofCreases[0].Pitch)) > 0.0017)
							{
								JampSillPropertiesPage jampSillPropertiesPage = new JampSillPropertiesPage(roofStyleProperties, i, true);
								jampSillPropertiesPage.SetDataReference(roofStyleProperties);
								roofSectionPage.PageNodes.Add(jampSillPropertiesPage);
								JampSillInfPurlinPropertiesPage jampSillInfPurlinPropertiesPage = new JampSillInfPurlinPropertiesPage(roofSection.JampPurlProps, roofStyleProperties, i, true);
								jampSillInfPurlinPropertiesPage.SetDataReference(roofStyleProperties);
								roofSectionPage.PageNodes.Add(jampSillInfPurlinPropertiesPage);
							}
						}
					}
				}
				else if (sender is DormerBaseProperties)
				{
					// The dialog title is a prefix followed by a type-specific string whose key is
					// "Dormer" plus the enum name. For example, Typ Hip reads the key "DormerHip".
					DormerBaseProperties dormerBaseProperties = sender as DormerBaseProperties;
					string str = ResourceHelper.GetString("DormerDefaultDlg");
					string str2 = ResourceHelper.GetString(string.Format("Dormer{0}", dormerBaseProperties.Typ));
					a.PageDialog.Text = str + str2;
					RoofConstruction.OnGableWallPageAdd(dormerBaseProperties, a);
				}
				else if (sender is BaseRoofWindowProperties)
				{
					// Roof window: one page with list and tree icons. When there is no parent node
					// it goes straight into the page container.
					RoofWindowPropertiesPage roofWindowPropertiesPage = new RoofWindowPropertiesPage();
					roofWindowPropertiesPage.SetDataReference(sender as BaseProperties);
					roofWindowPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseRoofWindow32");
					roofWindowPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseRoofWindow16");
					if (a.ParentPageNode != null)
					{
						a.ParentPageNode.PageNodes.Add(roofWindowPropertiesPage);
					}
					else
					{
						a.PageContainer.PageNodes.Add(roofWindowPropertiesPage);
					}
				}
				else if (sender is RoofWindowRepresentationProperties)
				{
					// Roof-window top-view representation page, attached the same way as the
					// roof-window page.
					RoofWindowRepTopViewPage roofWindowRepTopViewPage = new RoofWindowRepTopViewPage();
					roofWindowRepTopViewPage.SetDataReference(sender as BaseProperties);
					roofWindowRepTopViewPage.ListImage = ResourceHelper.LoadBitmap("imgRoofWindowRepTopView32");
					roofWindowRepTopViewPage.TreeImage = ResourceHelper.LoadBitmap("imgRoofWindowRepTopView16");
					if (a.ParentPageNode != null)
					{
						a.ParentPageNode.PageNodes.Add(roofWindowRepTopViewPage);
					}
					else
					{
						a.PageContainer.PageNodes.Add(roofWindowRepTopViewPage);
					}
				}
				else if (sender is BaseSolarPanelProperties)
				{
					// Solar panel: one page, unless the early return below applies.
					BaseSolarPanelProperties baseSolarPanelProperties = sender as BaseSolarPanelProperties;
					// When the properties belong to a solar plant and the SolarTorredex plug-in
					// type can be resolved, that plug-in supplies its own page, so none is added
					// here.
					if (baseSolarPanelProperties.BaseObjectType.Equals(typeof(BaseSolarPlant)) && Type.GetType("Torvolio.PlugIns.SolarTorredex.Plants.SolarPanelPropertiesPage, SolarTorredex") != null)
					{
						return;
					}
					SolarPanelPropertiesPage solarPanelPropertiesPage = new SolarPanelPropertiesPage();
					solarPanelPropertiesPage.SetDataReference(sender as BaseProperties);
					solarPanelPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgBaseSolarPanel32");
					solarPanelPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgBaseSolarPanel16");
					// For a solar plant, the page is titled with a singular panel string from the
					// separate, fully qualified ResourceHelper.
					if (baseSolarPanelProperties.BaseObjectType.Equals(typeof(BaseSolarPlant)))
					{
						solarPanelPropertiesPage.Text = Torvolio.CaltaRa.ResourceHelper.GetString("strSolarPanelSingular");
					}
					if (a.ParentPageNode != null)
					{
						a.ParentPageNode.PageNodes.Add(solarPanelPropertiesPage);
					}
					else
					{
						a.PageContainer.PageNodes.Add(solarPanelPropertiesPage);
					}
				}
				else if (sender is RoofPanelRepresentationProperties)
				{
					// The top-view page for roof-panel representation reuses the roof window's
					// top-view icons.
					SolarPanelRepTopViewPage solarPanelRepTopViewPage = new SolarPanelRepTopViewPage();
					solarPanelRepTopViewPage.SetDataReference(sender as BaseProperties);
					solarPanelRepTopViewPage.ListImage = ResourceHelper.LoadBitmap("imgRoofWindowRepTopView32");
					solarPanelRepTopViewPage.TreeImage = ResourceHelper.LoadBitmap("imgRoofWindowRepTopView16");
					if (a.ParentPageNode != null)
					{
						a.ParentPageNode.PageNodes.Add(solarPanelRepTopViewPage);
					}
					else
					{
						a.PageContainer.PageNodes.Add(solarPanelRepTopViewPage);
					}
				}
			}
			catch (Exception a_exc)
			{
				Logging.Log(null, "RoofConstruction_AddingDialogPages", a_exc, LoggingType.Error);
			}
		}

		/// <summary>
		/// XML roof import. View managers are disabled during the import, and an undo entry is
		/// opened only after OpenAndCreate succeeds. Walls, then a roof shape or merge group, are
		/// added to that entry before being inserted with DontUndo, so the one entry records them
		/// all. The finally block closes the entry and re-enables view managers only if they were
		/// opened or disabled here, including when an exception was logged.
		/// </summary>
		private void OnXML_Import_Click_SDS(IView a_iView, string a_strViewManName)
		{
			bool viewMansDisabled = false;
			bool undoEntryOpened = false;
			Document document = a_iView.Document;
			BFoil activeFoil = a_iView.ActiveFoil;
			try
			{
				// The returned flag records whether anything was disabled, so the finally block
				// re-enables view managers only in that case.
				viewMansDisabled = document.DisableAllViewMans(ViewManEnableToggleFlags.Layout);
				XMLRoofImport xmlroofImport = new XMLRoofImport(a_iView.Document, a_iView.ActiveFoil);
				if (xmlroofImport.OpenAndCreate())
				{
					string strText = ResourceHelper.GetString("strXML_Import_SDS");
					undoEntryOpened = document.DocUndoManager.OpenEntry(UndoManager.UndoType.AddObject, strText);
					List<BaseWall> wallList = xmlroofImport.WallList;
					if (wallList != null && wallList.Count > 0)
					{
						// Null entries in the wall list are skipped. Each wall is registered with
						// the undo manager before it is inserted.
						foreach (BaseWall baseWall in wallList)
						{
							if (baseWall != null)
							{
								document.DocUndoManager.AddElement(baseWall);
								document.Insert(baseWall, activeFoil, Document.UndoMode.DontUndo);
							}
						}
					}
					// RoofObject is cast to each supported type with as, so only the branch
					// matching its actual type runs. Each branch rebuilds surfaces, raises the
					// insert event, builds solid geometry, registers the object for undo and
					// inserts it, in that order.
					BaseRoofShape baseRoofShape = xmlroofImport.RoofObject as BaseRoofShape;
					if (baseRoofShape != null)
					{
						baseRoofShape.RebuildSurfaces(true);
						AECEvents.FireOnInsertBaseObject(baseRoofShape, new AECEventArgs(null, eAECEventArgsDescription.NoDescription));
						baseRoofShape.ConstructSolidGeometryEx(true, true);
						document.DocUndoManager.AddElement(baseRoofShape);
						a_iView.Document.Insert(baseRoofShape, a_iView.ActiveFoil, Document.UndoMode.DontUndo);
					}
					BaseRoofMergeGroup baseRoofMergeGroup = xmlroofImport.RoofObject as BaseRoofMergeGroup;
					if (baseRoofMergeGroup != null)
					{
						baseRoofMergeGroup.RebuildSurfaces(true, true);
						AECEvents.FireOnInsertBaseObject(baseRoofMergeGroup, new AECEventArgs(null, eAECEventArgsDescription.NoDescription));
						baseRoofMergeGroup.ConstructSolidGeometryEx(true);
						document.DocUndoManager.AddElement(baseRoofMergeGroup);
						a_iView.Document.Insert(baseRoofMergeGroup, a_iView.ActiveFoil, Document.UndoMode.DontUndo);
					}
				}
			}
			catch (Exception a_exc)
			{
				Logging.Log(this, "OnXML_Import_Click_SDS", a_exc, LoggingType.Error);
			}
			finally
			{
				if (undoEntryOpened)
				{
					document.DocUndoManager.CloseEntry();
				}
				if (viewMansDisabled)
				{
					document.EnableAllViewMans(true);
				}
			}
		}

		/// <summary>
		/// Timber list: collects every roof of both shape types, plus purlins, tie pieces, rafters
		/// and angle valleys whose Parent is null, meaning beams not owned by another object. If
		/// anything was found, it fills a TimberListData, shows its dialog and writes the report on
		/// OK. Errors are logged.
		/// </summary>
		private void OnTimberListClick(IView a_iView, string a_strViewManName)
		{
			try
			{
				BEnvironment environment = AECManager.GetEnvironment(a_iView.Document);
				BaseObjectCollList objects = environment.GetObjects(ObjectSearchScope.AllCategories, null, typeof(BaseRoofShape));
				BaseObjectCollList objects2 = environment.GetObjects(ObjectSearchScope.AllCategories, null, typeof(BaseRoofShapeEx));
				// Both roof types are merged into one list so they go into RoofCollection
				// together.
				objects.AddRange(objects2);
				List<BeamPurlin> freePurlins = (from a in environment.GetObjects(ObjectSearchScope.AllCategories, null, typeof(BeamPurlin)).OfType<BeamPurlin>()
				where a.Parent == null
				select a).ToList<BeamPurlin>();
				List<BeamTiePiece> freeTiePieces = (from a in environment.GetObjects(ObjectSearchScope.AllCategories, null, typeof(BeamTiePiece)).OfType<BeamTiePiece>()
				where a.Parent == null
				select a).ToList<BeamTiePiece>();
				List<BeamRafter> freeRafters = (from a in environment.GetObjects(ObjectSearchScope.AllCategories, null, typeof(BeamRafter)).OfType<BeamRafter>()
				where a.Parent == null
				select a).ToList<BeamRafter>();
				List<BeamAngleValley> freeAngleValleys = (from a in environment.GetObjects(ObjectSearchScope.AllCategories, null, typeof(BeamAngleValley)).OfType<BeamAngleValley>()
				where a.Parent == null
				select a).ToList<BeamAngleValley>();
				// When every list is empty, no dialog is shown.
				if (objects.Count > 0 || freePurlins.Count > 0 || freeTiePieces.Count > 0 || freeRafters.Count > 0 || freeAngleValleys.Count > 0)
				{
					// Uses the TimberListData stored in the document's data objects when there is
					// one, otherwise a new instance.
					TimberListData timberListData = a_iView.Document.DataObjects.GetTypedObject(typeof(TimberListData)) as TimberListData;
					if (timberListData == null)
					{
						timberListData = new TimberListData();
					}
					if (objects.Count > 0)
					{
						timberListData.RoofCollection.AddRange(objects);
					}
					if (freePurlins.Count > 0)
					{
						timberListData.BeamPurlins.AddRange(freePurlins);
					}
					if (freeTiePieces.Count > 0)
					{
						timberListData.BeamTiePieces.AddRange(freeTiePieces);
					}
					if (freeRafters.Count > 0)
					{
						timberListData.BeamRafters.AddRange(freeRafters);
					}
					if (freeAngleValleys.Count > 0)
					{
						timberListData.BeamAngleValleys.AddRange(freeAngleValleys);
					}
					// The writer is created with the data before the dialog is shown. Write runs
					// only when the dialog returns OK; Cancel produces no report.
					AECTimberReportWriter timberListReportWriter = new AECTimberReportWriter(timberListData, true);
					if (timberListData.ShowDialog() == DialogResult.OK)
					{
						timberListReportWriter.Write();
					}
				}
			}
			catch (Exception a_exc)
			{
				Logging.Log(this, "OnTimberListClick", a_exc, LoggingType.Error);
			}
		}

		/// <summary>
		/// Toggles roof cladding in the view. With no excluded-subtype entry for BaseRoofShape, it
		/// adds one with flags [true,false,true] and excludes internal cladding. Otherwise it flips
		/// flags 0 and 2 on a copy: [true,false,true] becomes [false,false,false], which is
		/// dropped, and internal cladding is shown again. In both states it flips eight related
		/// types, keeps roof surfaces and wind zones excluded, then applies the result.
		/// </summary>
		private static void ViewingToolOnOff(IView view, Guid a_guidToolId)
		{
			// Looks for the entry whose BaseObjectType is exactly BaseRoofShape.
			VisibilitySubType visibilitySubType = view.ViewMap.ViewMan.ViewVisibilities.ExcludedSubTypes.Find((VisibilitySubType a) => a.BaseObjectType == typeof(BaseRoofShape));
			if (visibilitySubType == null)
			{
				visibilitySubType = new VisibilitySubType(typeof(BaseRoofShape), 3);
				visibilitySubType.Flags[0] = true;
				visibilitySubType.Flags[1] = false;
				visibilitySubType.Flags[2] = true;
				view.ViewMap.ViewMan.ViewVisibilities.ExcludedSubTypes.Add(visibilitySubType);
				if (!view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(typeof(BaseInternalCladding)))
				{
					view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(typeof(BaseInternalCladding));
				}
			}
			else
			{
				// Flags are changed on a copy built from the existing entry, and the original is
				// removed. Flag 1 is carried over unchanged.
				VisibilitySubType visibilitySubType2 = new VisibilitySubType(visibilitySubType);
				visibilitySubType2.Flags[0] = !visibilitySubType2.Flags[0];
				visibilitySubType2.Flags[2] = !visibilitySubType2.Flags[2];
				view.ViewMap.ViewMan.ViewVisibilities.ExcludedSubTypes.Remove(visibilitySubType);
				// The copy is put back only if at least one flag is still set, so an all-false
				// entry does not remain in the list. For example, [false,true,false] becomes
				// [true,true,true] and is kept.
				if (visibilitySubType2.Flags.Any((bool a) => a))
				{
					view.ViewMap.ViewMan.ViewVisibilities.ExcludedSubTypes.Add(visibilitySubType2);
				}
				if (view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(typeof(BaseInternalCladding)))
				{
					view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Remove(typeof(BaseInternalCladding));
				}
			}
			RoofConstruction.SwitchExcludedBaseObjectType(view, typeof(BaseRoofShapeEx));
			RoofConstruction.SwitchExcludedBaseObjectType(view, typeof(TrapezoidaleElement));
			RoofConstruction.SwitchExcludedBaseObjectType(view, typeof(CorrugatedSheetElement));
			RoofConstruction.SwitchExcludedBaseObjectType(view, typeof(StandingSeamElement));
			RoofConstruction.SwitchExcludedBaseObjectType(view, typeof(BaseRoofDragg));
			RoofConstruction.SwitchExcludedBaseObjectType(view, typeof(RoofOpening));
			RoofConstruction.SwitchExcludedBaseObjectType(view, typeof(BaseDormerShape));
			RoofConstruction.SwitchExcludedBaseObjectType(view, typeof(SheetCladdingAreaElement));
			// Roof surfaces and wind-zone elements are added to the excluded types when missing
			// and are never removed here, so they stay excluded in both states.
			if (!view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(typeof(BaseRoofSurface)))
			{
				view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(typeof(BaseRoofSurface));
			}
			if (!view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(typeof(RoofWindZoneElement)))
			{
				view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(typeof(RoofWindZoneElement));
			}
			// The visibility changes take effect only when AdjustVisibility is called.
			view.ViewMap.ViewMan.AdjustVisibility();
		}

		/// <summary>
		/// Flips one type's exclusion: removes it if it is present, adds it otherwise. A type with
		/// no registered category is left untouched.
		/// </summary>
		private static void SwitchExcludedBaseObjectType(IView view, Type t)
		{
			if (Application.Categories.FindCategoryByType(t) != null)
			{
				if (!view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(t))
				{
					view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(t);
					return;
				}
				view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Remove(t);
			}
		}

		/// <summary>
		/// Runs only for the RoofWindowTool id and a graphic view with a document. The tool is
		/// initialized with null before it is pushed.
		/// </summary>
		private static void OnRoofWindowHowFree(IView view, Guid a_guidToolId)
		{
			if (view != null && view.IsGraphicView && view.Document != null && a_guidToolId == ResourceHelper.GetGuid("RoofWindowTool"))
			{
				RoofWindowTool roofWindowTool = new RoofWindowTool(view.Document, view.ActiveFoil);
				roofWindowTool.Initialize(null);
				view.Document.ToolStack.Push(roofWindowTool, true);
			}
		}

		/// <summary>
		/// Same checks as free placement, using the relative roof-window tool.
		/// </summary>
		private static void OnRoofWindowHowRelative(IView view, Guid a_guidToolId)
		{
			if (view != null && view.IsGraphicView && view.Document != null && a_guidToolId == ResourceHelper.GetGuid("RoofWindowTool"))
			{
				RoofWindowToolRelative roofWindowToolRelative = new RoofWindowToolRelative(view.Document, view.ActiveFoil);
				roofWindowToolRelative.Initialize(null);
				view.Document.ToolStack.Push(roofWindowToolRelative, true);
			}
		}

		/// <summary>
		/// Free solar-panel placement; requires the SolarPanelTool id.
		/// </summary>
		private static void OnSolarPanelHowFree(IView view, Guid a_guidToolId)
		{
			if (view != null && view.IsGraphicView && view.Document != null && a_guidToolId == ResourceHelper.GetGuid("SolarPanelTool"))
			{
				SolarPanelTool solarPanelTool = new SolarPanelTool(view.Document, view.ActiveFoil);
				solarPanelTool.Initialize(null);
				view.Document.ToolStack.Push(solarPanelTool, true);
			}
		}

		/// <summary>
		/// Matrix placement of solar panels; requires the same SolarPanelTool id as free placement.
		/// </summary>
		private static void OnSolarPanelHowMatrix(IView view, Guid a_guidToolId)
		{
			if (view != null && view.IsGraphicView && view.Document != null && a_guidToolId == ResourceHelper.GetGuid("SolarPanelTool"))
			{
				PanelMatrixTool panelMatrixTool = new PanelMatrixTool(view.Document, view.ActiveFoil);
				panelMatrixTool.Initialize(null);
				view.Document.ToolStack.Push(panelMatrixTool, true);
			}
		}

		/// <summary>
		/// Supplies the roof-window cursor for the requesting tool, and only when the sender is a
		/// roof window.
		/// </summary>
		private static void Window_OnCursorRequest(object sender, CursorRequestEventArgs e)
		{
			if (sender is BaseRoofWindow)
			{
				e.Cursor = new RoofWindowCursor(e.Tool);
			}
		}

		/// <summary>
		/// Supplies the solar-panel cursor for the requesting tool, and only when the sender is a
		/// solar panel.
		/// </summary>
		private static void SolarPanel_OnCursorRequest(object sender, CursorRequestEventArgs e)
		{
			if (sender is BaseSolarPanel)
			{
				e.Cursor = new SolarPanelCursor(e.Tool);
			}
		}

		/// <summary>
		/// Turns a pasted dormer into a transfer tool. The first pasted object must be a dormer
		/// whose Tag holds the source dormer. New property objects are built from the source:
		/// dormer shape, then front, left and right wall properties, then front, left and right
		/// layout properties. They go to a Nestable transfer tool that is pushed onto the active
		/// view's document.
		/// </summary>
		private static void PasteDormer(Document sender, PasteObjectEventArgs e)
		{
			IView activeView = e.ActiveView;
			if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
			{
				return;
			}
			BaseDormerShape baseDormerShape = e.Sender[0] as BaseDormerShape;
			if (baseDormerShape != null)
			{
				BaseDormerShape baseDormerShape2 = baseDormerShape.Tag as BaseDormerShape;
				// Without a source dormer in Tag there is nothing to copy the properties from, so
				// the paste is left alone.
				if (baseDormerShape2 == null)
				{
					return;
				}
				BasePropertiesCollList basePropertiesCollList = new BasePropertiesCollList();
				basePropertiesCollList.Add(new DormerShapeProperties((DormerShapeProperties)baseDormerShape2.DormerProperties));
				basePropertiesCollList.Add(new BaseWallProperties(baseDormerShape2.FrontWallProps));
				basePropertiesCollList.Add(new BaseWallProperties(baseDormerShape2.LeftWallProps));
				basePropertiesCollList.Add(new BaseWallProperties(baseDormerShape2.RightWallProps));
				basePropertiesCollList.Add(new BaseLayoutProperties(baseDormerShape2.FrontWallLayoutProps));
				basePropertiesCollList.Add(new BaseLayoutProperties(baseDormerShape2.LeftWallLayoutProps));
				basePropertiesCollList.Add(new BaseLayoutProperties(baseDormerShape2.RightWallLayoutProps));
				ToolDormerShapeTransfer tool = new ToolDormerShapeTransfer(e.ActiveView.Document, e.ActiveView.ActiveFoil, Resources.Strings.strDormerUndoText, null, Tool.ExclusiveMode.Nestable, baseDormerShape2.DormerProperties.Typ, basePropertiesCollList, baseDormerShape2, false);
				e.ActiveView.Document.ToolStack.Push(tool, true);
			}
		}

		/// <summary>
		/// Always assigns a fresh argument object to the out parameter, and sets its Tool only when
		/// the sender is a dormer. Properties are built in the same order as in PasteDormer. The
		/// tool uses Application.ActiveView rather than a view from the event, and its last
		/// argument is true where PasteDormer passes false.
		/// </summary>
		private static void GetTargetEvent(object sender, out DormerObjectEventArgs e)
		{
			e = new DormerObjectEventArgs();
			BaseDormerShape baseDormerShape = sender as BaseDormerShape;
			if (baseDormerShape != null)
			{
				BasePropertiesCollList basePropertiesCollList = new BasePropertiesCollList();
				basePropertiesCollList.Add(new DormerShapeProperties((DormerShapeProperties)baseDormerShape.DormerProperties));
				basePropertiesCollList.Add(new BaseWallProperties(baseDormerShape.FrontWallProps));
				basePropertiesCollList.Add(new BaseWallProperties(baseDormerShape.LeftWallProps));
				basePropertiesCollList.Add(new BaseWallProperties(baseDormerShape.RightWallProps));
				basePropertiesCollList.Add(new BaseLayoutProperties(baseDormerShape.FrontWallLayoutProps));
				basePropertiesCollList.Add(new BaseLayoutProperties(baseDormerShape.LeftWallLayoutProps));
				basePropertiesCollList.Add(new BaseLayoutProperties(baseDormerShape.RightWallLayoutProps));
				e.Tool = new ToolDormerShapeTransfer(Application.ActiveView.Document, Application.ActiveView.ActiveFoil, Resources.Strings.strDormerUndoText, null, Tool.ExclusiveMode.Nestable, baseDormerShape.DormerProperties.Typ, basePropertiesCollList, baseDormerShape, true);
			}
		}

		/// <summary>
		/// Static image list shared by every instance and by the tool and category data. Its
		/// initializer runs before any instance constructor, so the list already exists when the
		/// constructor clears and fills it.
		/// </summary>
		private static readonly ImageList ilst = new ImageList();
	}
}
