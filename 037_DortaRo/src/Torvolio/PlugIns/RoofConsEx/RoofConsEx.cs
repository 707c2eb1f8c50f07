/*
 * Builds the plug-in's tool category and registers it with the host under the Roof group of the
 * Building ribbon tab. It also subscribes to two static events: one adds pages to bar element
 * dialogs, the other answers the roof tools' query. Each click handler first checks that the view
 * can take a tool. It then builds the tool with a localized undo text and pushes it on the
 * document's tool stack, sometimes with a selection tool above it. All tools and the category draw
 * their icon from the one static image list that the constructor fills. The three bar tools share
 * the bar base properties found or created by BarProperties.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using FenviVan.MelvaTix;
using Torvolio.CyPlugIn;
using DortaRo.Common.Tools.Roof;
using DortaRo.Elements.BarElements;
using DortaRo.Elements.BarTools;
using DortaRo.Elements.Pages;
using Torvolio.CyGUI.Base;
using DortaRo.Tools.BarElements;
using RoofBarTools;
using Torvolio.PlugIns.RoofConsEx.Tools;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.RoofConsEx
{
	/// <summary>
	/// The roof construction extension: it answers the roof tools' question whether it is loaded (they then
	/// create the extended roof, which builds the rafters and collar beams of its wood construction), and its
	/// category holds the bar elements, battens, hall purlins, roof merging, roof holes, verges and the round
	/// roof. Each entry starts its tool; a tool that works on a picked roof surface or on picked roofs gets the
	/// selection tool above it, whose pick it receives.
	/// </summary>
	public class RoofConsEx : IPlugIn
	{
		/// <summary>
		/// Index of the single icon in ilst; the category and every tool built by AddTool show this
		/// image.
		/// </summary>
		private static int i_RoofConsEx;

		/// <summary>
		/// The resource texts are read once, at construction, and the properties below only return
		/// them.
		/// </summary>
		private readonly string m_strName = ResourceHelper.GetString("PlugInName");
		private readonly string m_strDescription = ResourceHelper.GetString("PlugInDescription");
		private readonly string m_strAuthor = ResourceHelper.GetString("PlugInAuthor");
		/// <summary>
		/// The version is taken from the executing assembly, which is the one holding this plug-in.
		/// </summary>
		private readonly string m_strVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();

		public RoofConsEx()
		{
			// Magenta pixels of the bitmap are drawn transparent.
			RoofConsEx.ilst.TransparentColor = Color.Magenta;
			// The list is static, so clearing it first keeps it at one image and leaves the index
			// at 0 if another instance is constructed.
			RoofConsEx.ilst.Images.Clear();
			RoofConsEx.i_RoofConsEx = RoofConsEx.ilst.Images.Add(ResourceHelper.LoadBitmap("imgRoofConsEx"), RoofConsEx.ilst.TransparentColor);
		}

		public void Initialize(IPlugInHost plugInHost)
		{
			// The category is identified by the GUID stored under the resource key, not by its
			// display name.
			CategoryToolsData toolsData = new CategoryToolsData(ResourceHelper.GetGuid("RoofConsEx"))
			{
				CategoryPlugIn = this,
				CategoryAndToolsImageList = RoofConsEx.ilst,
				CategoryImageIndex = RoofConsEx.i_RoofConsEx,
				CategoryName = ResourceHelper.GetString("strCategoryRoofConsEx")
			};
			toolsData.CategoryToolTipText = toolsData.CategoryName;
			toolsData.CategoryTools = new ToolsDataList();
			// A null handler makes this a group entry, and AddTool returns it so that its
			// SubOrHowTools list can receive the how tools below.
			ToolsData bars = RoofConsEx.AddTool(toolsData.CategoryTools, "InsertBarElements", "strInsertBarElements", null);
			RoofConsEx.AddTool(bars.SubOrHowTools, "howBarEle2P", "howBarEle2P", RoofConsEx.OnHowBarEle2P);
			RoofConsEx.AddTool(bars.SubOrHowTools, "howBarElePlane2P", "howBarElePlane2P", RoofConsEx.OnHowBarElePlane2P);
			RoofConsEx.AddTool(bars.SubOrHowTools, "howRafterPlumb", "howRafterPlumb", RoofConsEx.OnHowRafterPlumb);
			ToolsData battens = RoofConsEx.AddTool(toolsData.CategoryTools, "InsertBattens", "strInsertBattens", null);
			RoofConsEx.AddTool(battens.SubOrHowTools, "BattensSingleSurfaces", "strBattensSingleSurfaces", RoofConsEx.OnBattensSingleSurface);
			RoofConsEx.AddTool(battens.SubOrHowTools, "BattensAllSurfaces", "strBattensAllSurfaces", RoofConsEx.OnBattensAllSurfaces);
			ToolsData hallPurlins = RoofConsEx.AddTool(toolsData.CategoryTools, "InsertHallPur", "strInsertHallPur", null);
			RoofConsEx.AddTool(hallPurlins.SubOrHowTools, "HallPurSingleSurfaces", "strHallPurSingleSurfaces", RoofConsEx.OnHallPurlinsSingleSurface);
			RoofConsEx.AddTool(hallPurlins.SubOrHowTools, "HallPurAllSurfaces", "strHallPurAllSurfaces", RoofConsEx.OnHallPurlinsAllSurfaces);
			ToolsData conflate = RoofConsEx.AddTool(toolsData.CategoryTools, "InsertConflateRoofs", "strInsertConflateRoofs", null);
			RoofConsEx.AddTool(conflate.SubOrHowTools, "howConflateRoofs", "strhowConflateRoofs", RoofConsEx.OnConflateRoofs);
			ToolsData conflateFoils = RoofConsEx.AddTool(toolsData.CategoryTools, "InsertConflateRoofsInDifferentFoils", "strInsertConflateRoofsInDifferentFoils", null);
			RoofConsEx.AddTool(conflateFoils.SubOrHowTools, "howConflateRoofsInDifferentFoils", "strHowConflateRoofsInDifferentFoils", RoofConsEx.OnConflateRoofsInDifferentFoils);
			ToolsData roofHole = RoofConsEx.AddTool(toolsData.CategoryTools, "InsertRoofHole", "strInsertRoofHole", null);
			RoofConsEx.AddTool(roofHole.SubOrHowTools, "howRoofHoleRect", "strHowRoofHoleRect", RoofConsEx.OnRoofHoleRect);
			RoofConsEx.AddTool(roofHole.SubOrHowTools, "howRoofHolePoly", "strHowRoofHolePoly", RoofConsEx.OnRoofHolePoly);
			ToolsData verges = RoofConsEx.AddTool(toolsData.CategoryTools, "InsertRoofVerges", "strInsertRoofVerges", null);
			RoofConsEx.AddTool(verges.SubOrHowTools, "howRoofVerges", "strhowRoofVerges", RoofConsEx.OnRoofVerges);
			// The group and its single how tool use the same text key, so both show the same name.
			ToolsData roundRoof = RoofConsEx.AddTool(toolsData.CategoryTools, "InsertRoofCircFloor", "strHowRoofCircFloor", null);
			RoofConsEx.AddTool(roundRoof.SubOrHowTools, "howRoofCircFloor", "strHowRoofCircFloor", RoofConsEx.OnRoofCircFloor);
			// Registers the whole tree in one call, after every group has been filled.
			plugInHost.CategoryAddTools(toolsData, ApplicationRibbonTabs.Building, BuildingRibbonGroups.Roof.ToString());
			// Every bar properties dialog then gets its pages from Properties_AddingDialogPages.
			BaseProperties.AddingDialogPages += RoofConsEx.Properties_AddingDialogPages;
			// Subscribed with an instance method, so the handler can hand this plug-in object back
			// as the answer.
			AECEvents.OnInsertObject += this.OnInsertObject;
		}

		public void Dispose()
		{
		}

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
		/// A tool of the category under its key, named by its text; with no click handler it is a group whose
		/// how tools are added to its list.
		/// </summary>
		private static ToolsData AddTool(ToolsDataList list, string key, string text, ToolClickEventHandler handler)
		{
			ToolsData toolsData = new ToolsData(ResourceHelper.GetGuid(key));
			// Entries without a handler become Sub groups; entries with one become BaseObject
			// tools that start on click.
			toolsData.ToolType = (handler == null) ? ToolsData.TypeOfTool.Sub : ToolsData.TypeOfTool.BaseObject;
			toolsData.ToolName = ResourceHelper.GetString(text);
			toolsData.ToolTipText = toolsData.ToolName;
			toolsData.ToolImageIndex = RoofConsEx.i_RoofConsEx;
			// A tool gets a click handler and no child list; a group gets an empty child list and
			// no handler.
			if (handler != null)
			{
				toolsData.ToolClickHandler = handler;
			}
			else
			{
				toolsData.SubOrHowTools = new ToolsDataList();
			}
			list.Add(toolsData);
			return toolsData;
		}

		private static bool CanStart(IView view)
		{
			// Push dereferences view.Document, so a null view, a non-graphic view or a view
			// without a document makes the click do nothing.
			return view != null && view.IsGraphicView && view.Document != null;
		}

		/// <summary>
		/// Starts the tool and above it the selection tool whose pick the tool receives.
		/// </summary>
		private static void Push(IView view, Tool tool, Tool selection)
		{
			// The working tool goes on the stack first.
			view.Document.ToolStack.Push(tool, true);
			if (selection != null)
			{
				// The selection tool is pushed second, so it sits above the working tool and takes
				// the user's pick first.
				view.Document.ToolStack.Push(selection, false);
			}
		}

		private static ToolSelectRoofSurfaces SelectSurface(IView view, Tool tool, string undoText, int count)
		{
			// count is SINGLE_SURFACE for one picked surface or COMPLETE_ROOF for every surface of
			// the picked roof.
			return new ToolSelectRoofSurfaces(view.Document, view.ActiveFoil, tool, undoText, null, count);
		}

		private static BarBaseProperties BarProperties()
		{
			// Looks up the bar properties registered for BarBaseElement at index 0; new properties
			// are created only when none are found.
			BarBaseProperties barBaseProperties = Application.BaseProps.FindBaseProperties(typeof(BarBaseElement), 0) as BarBaseProperties;
			if (barBaseProperties == null)
			{
				barBaseProperties = new BarBaseProperties(typeof(BarBaseElement), 0, true);
			}
			return barBaseProperties;
		}

		private static void OnHowBarEle2P(IView view, Guid a_guidToolId)
		{
			if (RoofConsEx.CanStart(view))
			{
				// The two-point bar needs no pick beforehand, so no selection tool is pushed.
				RoofConsEx.Push(view, new ToolInsertBar2P(view.Document, view.ActiveFoil, ResourceHelper.GetString("undoBarEle2P"), null, Tool.ExclusiveMode.Nonexclusive, RoofConsEx.BarProperties()), null);
			}
		}

		private static void OnHowBarElePlane2P(IView view, Guid a_guidToolId)
		{
			if (RoofConsEx.CanStart(view))
			{
				string text = ResourceHelper.GetString("howBarElePlane2P");
				ToolInsertBarOnPlane tool = new ToolInsertBarOnPlane(view.Document, view.ActiveFoil, text, null, Tool.ExclusiveMode.Nonexclusive, RoofConsEx.BarProperties());
				// the roof surfaces whose plane its first click takes, made before the tool starts
				tool.CreateRoofSufaceBuffer(true);
				RoofConsEx.Push(view, tool, RoofConsEx.SelectSurface(view, tool, text, ToolSelectRoofSurfaces.SINGLE_SURFACE));
			}
		}

		private static void OnHowRafterPlumb(IView view, Guid a_guidToolId)
		{
			if (RoofConsEx.CanStart(view))
			{
				string text = ResourceHelper.GetString("howRafterPlumb");
				// RoofRafterTool receives one picked roof surface through the selection tool
				// pushed above it.
				Tool tool = new RoofRafterTool(view.Document, view.ActiveFoil, text, null, Tool.ExclusiveMode.Nonexclusive, RoofConsEx.BarProperties());
				RoofConsEx.Push(view, tool, RoofConsEx.SelectSurface(view, tool, text, ToolSelectRoofSurfaces.SINGLE_SURFACE));
			}
		}

		private static void OnBattensSingleSurface(IView view, Guid a_guidToolId)
		{
			RoofConsEx.StartBattens(view, ToolSelectRoofSurfaces.SINGLE_SURFACE);
		}

		private static void OnBattensAllSurfaces(IView view, Guid a_guidToolId)
		{
			RoofConsEx.StartBattens(view, ToolSelectRoofSurfaces.COMPLETE_ROOF);
		}

		/// <summary>
		/// The battens of the picked surface (1), or of all surfaces of the picked roof (COMPLETE_ROOF).
		/// </summary>
		private static void StartBattens(IView view, int count)
		{
			if (RoofConsEx.CanStart(view))
			{
				string text = ResourceHelper.GetString("strInsertBattens");
				// The same battens tool serves both entries; only the selection count passed to
				// SelectSurface differs.
				Tool tool = new ToolInsertRoofBattens(view.Document, view.ActiveFoil, text, null, Tool.ExclusiveMode.Nonexclusive);
				RoofConsEx.Push(view, tool, RoofConsEx.SelectSurface(view, tool, text, count));
			}
		}

		private static void OnHallPurlinsSingleSurface(IView view, Guid a_guidToolId)
		{
			RoofConsEx.StartHallPurlins(view, ToolSelectRoofSurfaces.SINGLE_SURFACE);
		}

		private static void OnHallPurlinsAllSurfaces(IView view, Guid a_guidToolId)
		{
			RoofConsEx.StartHallPurlins(view, ToolSelectRoofSurfaces.COMPLETE_ROOF);
		}

		/// <summary>
		/// The hall purlins of the picked surface (1), or of all surfaces of the picked roof (COMPLETE_ROOF).
		/// </summary>
		private static void StartHallPurlins(IView view, int count)
		{
			if (RoofConsEx.CanStart(view))
			{
				string text = ResourceHelper.GetString("strInsertHallPur");
				// As with the battens, the single-surface and all-surfaces entries differ only in
				// the count passed to the selection tool.
				Tool tool = new ToolInsertHallPurlins(view.Document, view.ActiveFoil, text, null, Tool.ExclusiveMode.Nonexclusive);
				RoofConsEx.Push(view, tool, RoofConsEx.SelectSurface(view, tool, text, count));
			}
		}

		private static void OnConflateRoofs(IView view, Guid a_guidToolId)
		{
			if (RoofConsEx.CanStart(view))
			{
				string text = ResourceHelper.GetString("strInsertConflateRoofs");
				Tool tool = new ToolRoofConflate(view.Document, view.ActiveFoil, text, null, Tool.ExclusiveMode.Nonexclusive);
				// The roof selection takes 2 roofs from the active foil and passes them to the
				// merge tool.
				RoofConsEx.Push(view, tool, new ToolSelectRoofs(view.Document, view.ActiveFoil, tool, text, null, 2));
			}
		}

		private static void OnConflateRoofsInDifferentFoils(IView view, Guid a_guidToolId)
		{
			if (RoofConsEx.CanStart(view))
			{
				string text = ResourceHelper.GetString("strInsertConflateRoofsInDifferentFoils");
				Tool tool = new ToolRoofConflateInDifferentFoils(view.Document, view.ActiveFoil, text, null, Tool.ExclusiveMode.Nonexclusive);
				// This variant uses a roof selection that can take the 2 roofs from different
				// foils.
				RoofConsEx.Push(view, tool, new ToolSelectRoofsInDifferentFoils(view.Document, view.ActiveFoil, tool, text, null, 2));
			}
		}

		private static void OnRoofHoleRect(IView view, Guid a_guidToolId)
		{
			if (RoofConsEx.CanStart(view))
			{
				// Both roof hole tools use this same undo text.
				string text = ResourceHelper.GetString("strUndoRoofHoles");
				Tool tool = new ToolRoofHoleRect(view.Document, view.ActiveFoil, text);
				RoofConsEx.Push(view, tool, RoofConsEx.SelectSurface(view, tool, text, ToolSelectRoofSurfaces.SINGLE_SURFACE));
			}
		}

		private static void OnRoofHolePoly(IView view, Guid a_guidToolId)
		{
			if (RoofConsEx.CanStart(view))
			{
				string text = ResourceHelper.GetString("strUndoRoofHoles");
				Tool tool = new ToolRoofHolePoly(view.Document, view.ActiveFoil, text);
				RoofConsEx.Push(view, tool, RoofConsEx.SelectSurface(view, tool, text, ToolSelectRoofSurfaces.SINGLE_SURFACE));
			}
		}

		private static void OnRoofVerges(IView view, Guid a_guidToolId)
		{
			if (RoofConsEx.CanStart(view))
			{
				// The verge tool starts directly, without a selection tool above it.
				RoofConsEx.Push(view, new ToolRoofVerge(view.Document, view.ActiveFoil, ResourceHelper.GetString("strInsertRoofVerges")), null);
			}
		}

		private static void OnRoofCircFloor(IView view, Guid a_guidToolId)
		{
			if (RoofConsEx.CanStart(view))
			{
				// The round roof tool is created with the open polygon type.
				RoofConsEx.Push(view, new ToolRoofCircFloor(view.Document, view.ActiveFoil, ResourceHelper.GetString("strRoofShapeUndoText"), null, Tool.ExclusiveMode.Nonexclusive, ToolPolygon.PolyType.open), null);
			}
		}

		/// <summary>
		/// The roof tools ask by this sender whether the roof construction extension is loaded: the answer makes
		/// them create the extended roof (BaseRoofShapeEx).
		/// </summary>
		private void OnInsertObject(object sender, AECEventArgs args)
		{
			// Only this exact string sender is answered; for any other sender, returnedData is
			// left untouched.
			if ((sender as string) == "CreateAndInsertRoof.CheckRoofConsExPlugin")
			{
				// A non-null returnedData is the answer that this extension is loaded.
				args.returnedData = this;
			}
		}

		/// <summary>
		/// The pages of a bar element's dialog: its position while a bar tool places it, and the bar itself.
		/// </summary>
		private static void Properties_AddingDialogPages(object sender, AddDialogPagesEventArgs a)
		{
			BarBaseProperties barBaseProperties = sender as BarBaseProperties;
			// The handler acts only on bar properties with event data; all other dialogs are left
			// unchanged.
			if (barBaseProperties == null || a == null)
			{
				return;
			}
			// Pages are nested under the parent page node when there is one, otherwise they are
			// added at the top level of the container.
			CyPageNodeCollection pageNodes = (a.ParentPageNode != null) ? a.ParentPageNode.PageNodes : a.PageContainer.PageNodes;
			BarBaseElement barBaseElement = ((CyDialogData)barBaseProperties).Parent as BarBaseElement;
			// The position page is added only while a BarToolBase tool is placing the bar element,
			// and it comes before the base page.
			if (barBaseElement != null && barBaseElement.universalTool3D is BarToolBase)
			{
				BarElePositionPage barElePositionPage = new BarElePositionPage();
				barElePositionPage.SetDataReference(barBaseProperties);
				barElePositionPage.Text = ResourceHelper.GetString("strDialogBarPosition");
				pageNodes.Add(barElePositionPage);
			}
			// The bar element page is added in every case that passes the first check, including
			// properties without a bar element parent.
			BarEleBasePage barEleBasePage = new BarEleBasePage();
			barEleBasePage.SetDataReference(barBaseProperties);
			barEleBasePage.Text = ResourceHelper.GetString("strDialogBarElement");
			pageNodes.Add(barEleBasePage);
		}

		/// <summary>
		/// Shared by every instance; the constructor clears and refills it, and Initialize hands it
		/// to the category data.
		/// </summary>
		private static readonly ImageList ilst = new ImageList();
	}
}
