using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.SolidConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyPlugIn;
using Torvolio.CySolid.Csg;
using Torvolio.PlugIns.SolidConstruction.Solids;
using Torvolio.PlugIns.SolidConstruction.Tools;

namespace Torvolio.PlugIns.SolidConstruction
{
	/// <summary>
	/// Plug-in entry point of the solid constructions: a tool category with the primitives (placed
	/// by one point, by a rectangle, a polygon, a rotation, a sweep, a free path or a plane), the
	/// boolean operations, separating/dissolving and splitting of solids; and the property pages of
	/// solid constructions and subtractions (a page for the solid, below it one for each CSG node).
	/// </summary>
	[Serializable()]
	public class SolidConstruction : IPlugIn
	{
		private static readonly ImageList toolImages = new ImageList();
		private static bool pagesHooked;

		/// <summary>
		/// The primitives placed by one point, each with its own tool.
		/// </summary>
		private static readonly PrimitiveType[] onePointPrimitives = { PrimitiveType.Box, PrimitiveType.Cone,
			PrimitiveType.Cylinder, PrimitiveType.Sphere, PrimitiveType.Torus, PrimitiveType.Wedge, PrimitiveType.Pyramid };

		private readonly string name = ResourceHelper.GetString("PlugInName");
		private readonly string description = ResourceHelper.GetString("PlugInDescription");
		private readonly string author = ResourceHelper.GetString("PlugInAuthor");
		private readonly string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

		#region IPlugIn Members

		public void Initialize(IPlugInHost plugInHost)
		{
			toolImages.Images.Clear();
			int imageIndex = toolImages.Images.Add(ResourceHelper.GetBitmap("imgSolidConstruction"), Color.Magenta);

			CategoryToolsData category = new CategoryToolsData(ResourceHelper.GetGuid("SolidConstruction"));
			category.CategoryPlugIn = this;
			category.CategoryAndToolsImageList = toolImages;
			category.CategoryImageIndex = imageIndex;
			category.CategoryName = ResourceHelper.GetString("CategoryName");
			category.CategoryToolTipText = category.CategoryName;
			category.CategoryTools = new ToolsDataList();

			foreach (PrimitiveType primitive in onePointPrimitives)
			{
				category.CategoryTools.Add(CreateToolsData(primitive.ToString(), GetString(primitive), imageIndex, OnPrimitiveTool));
			}
			category.CategoryTools.Add(CreateToolsData("Rectangle", ResourceHelper.GetString("strSolidRectangle"), imageIndex, OnRectangleTool));
			category.CategoryTools.Add(CreateToolsData("Subtraction", ResourceHelper.GetString("strSolidSubtraction"), imageIndex, OnRectangleTool));
			category.CategoryTools.Add(CreateToolsData("Polygon", GetString(PrimitiveType.Extrusion), imageIndex, OnPolygonTool));
			category.CategoryTools.Add(CreateToolsData("Rotation", GetString(PrimitiveType.Rotation), imageIndex, OnRotationTool));
			category.CategoryTools.Add(CreateToolsData("Sweep", GetString(PrimitiveType.Sweep), imageIndex, OnSweepTool));
			category.CategoryTools.Add(CreateToolsData("Free", ResourceHelper.GetString("strSolidFree"), imageIndex, OnFreeTool));
			category.CategoryTools.Add(CreateToolsData("Plane", GetString(PrimitiveType.Plane), imageIndex, OnPlaneTool));
			category.CategoryTools.Add(CreateToolsData("Catalog", ResourceHelper.GetString("strSolidConstruction"), imageIndex, OnCatalogTool));
			// Clear and Subtraction name the values of Merge and Difference: each operation gets one tool.
			foreach (BooleanOperation operation in Enum.GetValues(typeof(BooleanOperation)).Cast<BooleanOperation>().Distinct())
			{
				category.CategoryTools.Add(CreateToolsData("EditObjects" + operation, ResourceHelper.GetString("strEditObjects" + operation), imageIndex, OnBooleanTool));
			}
			category.CategoryTools.Add(CreateToolsData("EditObjectsSeparate", ResourceHelper.GetString("strEditObjectsSeparate"), imageIndex, OnSeparateTool));
			category.CategoryTools.Add(CreateToolsData("EditObjectsDissolve", ResourceHelper.GetString("strEditObjectsDissolve"), imageIndex, OnSeparateTool));
			category.CategoryTools.Add(CreateToolsData("EditObjectsSplit", ResourceHelper.GetString("strEditObjectsSplit"), imageIndex, OnSplitTool));

			plugInHost.CategoryAddTools(category, ApplicationRibbonTabs.Building, BuildingRibbonGroups.Construction.ToString());

			// The event is static: the pages are hooked once, however often the plug-in starts. The tools'
			// properties are registered once too, as the other plug-ins register theirs: registering reads
			// their defaults and gives them their material.
			if (!pagesHooked)
			{
				BaseProperties.AddingDialogPages += new AddDialogPagesEventHandler(OnAddingDialogPages);
				foreach (PrimitiveType primitive in new[] { PrimitiveType.Box, PrimitiveType.Cone, PrimitiveType.Cylinder, PrimitiveType.Sphere,
					PrimitiveType.Torus, PrimitiveType.Wedge, PrimitiveType.Pyramid, PrimitiveType.Extrusion, PrimitiveType.Polygon, PrimitiveType.Rotation, PrimitiveType.Sweep })
					plugInHost.RegisterBasePropertiesObject(new SolidConstructionProperties(primitive));
				plugInHost.RegisterBasePropertiesObject(new SolidSubtractionProperties(PrimitiveType.Box));
				plugInHost.RegisterBasePropertiesObject(new SolidSubtractionProperties(PrimitiveType.Plane));
				pagesHooked = true;
			}
		}

		public void Dispose()
		{
		}

		public string Name
		{
			get { return name; }
		}

		public string Author
		{
			get { return author; }
		}

		public string Version
		{
			get { return version; }
		}

		public string Description
		{
			get { return description; }
		}

		#endregion

		#region Helpers of the tools

		/// <summary>
		/// The name of a primitive (the undo text of the tools that construct it).
		/// </summary>
		public static string GetString(PrimitiveType primitiveType)
		{
			return ResourceHelper.GetString("strPrimitive" + primitiveType);
		}

		/// <summary>
		/// The angle of Matrix4.RotationX that, followed by <see cref="RotationAngleZ"/>, turns the
		/// z axis onto the normal (Poly3.CreateShapeRectangular's plane axes).
		/// </summary>
		public static double RotationAngleX(Vector3 normal)
		{
			return Math.Atan2(Math.Sqrt(normal.x * normal.x + normal.y * normal.y), normal.z);
		}

		/// <summary>
		/// The angle of Matrix4.RotationZ applied after <see cref="RotationAngleX"/> (0 for a
		/// vertical normal).
		/// </summary>
		public static double RotationAngleZ(Vector3 normal)
		{
			return Math.Atan2(normal.x, normal.y);
		}

		#endregion

		#region Tool handlers

		private static ToolsData CreateToolsData(string key, string toolName, int imageIndex, ToolClickEventHandler handler)
		{
			ToolsData toolsData = new ToolsData(ResourceHelper.GetGuid(key));
			toolsData.ToolType = ToolsData.TypeOfTool.Menu;
			// The handlers tell the tools apart by the guid they are handed: the window hands them the tool's own.
			toolsData.UseIdAsParentId = true;
			toolsData.ToolName = toolName;
			toolsData.ToolTipText = toolName;
			toolsData.ToolImageIndex = imageIndex;
			toolsData.ToolClickHandler = handler;
			return toolsData;
		}

		/// <summary>
		/// The key of the clicked tool (its guid is read from the resources under that key).
		/// </summary>
		private static bool IsTool(Guid toolGuid, string key)
		{
			return toolGuid == ResourceHelper.GetGuid(key);
		}

		private static bool CanStart(IView view)
		{
			return view != null && view.IsGraphicView && view.Document != null;
		}

		private static void Push(IView view, Tool tool)
		{
			view.Document.ToolStack.Push(tool, true);
		}

		private static void OnPrimitiveTool(IView view, Guid toolGuid)
		{
			if (!CanStart(view))
				return;
			foreach (PrimitiveType primitive in onePointPrimitives)
			{
				if (IsTool(toolGuid, primitive.ToString()))
				{
					Push(view, new SolidToolOnePoint(view.Document, view.ActiveFoil, primitive, false));
					return;
				}
			}
		}

		/// <summary>
		/// The rectangle lies in a plane the user chooses first (a nested tool whose plane the
		/// rectangle tool receives).
		/// </summary>
		private static void OnRectangleTool(IView view, Guid toolGuid)
		{
			if (!CanStart(view))
				return;
			SolidToolRectangle tool = new SolidToolRectangle(view.Document, view.ActiveFoil, PrimitiveType.Box, IsTool(toolGuid, "Subtraction"));
			Push(view, tool);
			view.Document.ToolStack.Push(new ToolChoosePlane(view.Document, view.ActiveFoil, ResourceHelper.GetString("strSolidRectangle")), false);
		}

		private static void OnPolygonTool(IView view, Guid toolGuid)
		{
			if (CanStart(view))
				Push(view, new SolidToolPolygon(view.Document, view.ActiveFoil));
		}

		private static void OnRotationTool(IView view, Guid toolGuid)
		{
			if (CanStart(view))
				Push(view, new SolidToolRotation(view.Document, view.ActiveFoil));
		}

		/// <summary>
		/// The path is drawn after a plane is chosen (a nested tool whose plane the sweep tool
		/// receives as the reference plane of its path points).
		/// </summary>
		private static void OnSweepTool(IView view, Guid toolGuid)
		{
			if (!CanStart(view))
				return;
			Push(view, new SolidToolSweep(view.Document, view.ActiveFoil, false));
			view.Document.ToolStack.Push(new ToolChoosePlane(view.Document, view.ActiveFoil, GetString(PrimitiveType.Sweep)), false);
		}

		private static void OnFreeTool(IView view, Guid toolGuid)
		{
			if (CanStart(view))
				Push(view, new SolidToolFree(view.Document, view.ActiveFoil, false, false));
		}

		private static void OnPlaneTool(IView view, Guid toolGuid)
		{
			if (CanStart(view))
				Push(view, new SolidToolPlane(view.Document, view.ActiveFoil, false));
		}

		private static void OnCatalogTool(IView view, Guid toolGuid)
		{
			if (CanStart(view))
			{
				SolidConstructionTool tool = new SolidConstructionTool(view.Document, view.ActiveFoil);
				tool.Initialize(null);
				Push(view, tool);
			}
		}

		private static void OnBooleanTool(IView view, Guid toolGuid)
		{
			if (!CanStart(view))
				return;
			foreach (BooleanOperation operation in Enum.GetValues(typeof(BooleanOperation)))
			{
				if (IsTool(toolGuid, "EditObjects" + operation))
				{
					Push(view, new BooleanTool(view.Document, view.ActiveFoil, operation,
						view.Document.SelectedObjects.Count == 1 ? view.Document.SelectedObjects[0] as BaseSolidConstruction : null));
					return;
				}
			}
		}

		private static void OnSeparateTool(IView view, Guid toolGuid)
		{
			if (CanStart(view))
				Push(view, new SeparateTool(view.Document, view.ActiveFoil, IsTool(toolGuid, "EditObjectsDissolve")));
		}

		/// <summary>
		/// Splits the selected solid; without one, the solid is chosen first (a nested tool whose
		/// object the split tool receives). In a 2D view the split plane is drawn as a line (it holds
		/// the line and the view direction), in a 3D view a face's plane is chosen.
		/// </summary>
		private static void OnSplitTool(IView view, Guid toolGuid)
		{
			if (!CanStart(view))
				return;
			BaseSolidConstruction subject = view.Document.SelectedObjects.Count == 1 ? view.Document.SelectedObjects[0] as BaseSolidConstruction : null;
			Tool tool = view.ViewMap is ViewMap2D
				? (Tool)new SolidToolSplit2D(view.Document, view.ActiveFoil, subject)
				: new SolidToolSplit3D(view.Document, view.ActiveFoil, subject);
			Push(view, tool);
			if (subject == null)
				view.Document.ToolStack.Push(new ToolChooseObject(view.Document, view.ActiveFoil, ResourceHelper.GetString("strEditObjectsSplit")), false);
		}

		#endregion

		#region Property pages

		/// <summary>
		/// Solid constructions and subtractions get their page and, below it, a page for each node
		/// of their CSG tree (the nodes of an operation below the operation's page).
		/// </summary>
		private static void OnAddingDialogPages(object sender, AddDialogPagesEventArgs e)
		{
			SolidProperties solidProps = sender as SolidProperties;
			if (solidProps == null)
				return;

			CyDialogPage page = solidProps is SolidSubtractionProperties
				? (CyDialogPage)new SolidSubtractionPropertiesPage()
				: new SolidConstructionPropertiesPage();
			page.SetDataReference(solidProps);
			if (e.ParentPageNode != null)
				e.ParentPageNode.PageNodes.Add(page);
			else
				e.PageContainer.PageNodes.Add(page);

			if (solidProps.SolidTree != null && solidProps.SolidTree.Root != null)
				AddNodePage(page, solidProps, solidProps.SolidTree.Root);
		}

		private static void AddNodePage(CyDialogPage parentPage, SolidProperties solidProps, CsgTreeNode node)
		{
			CsgNodeDialogPage page = CreateNodePage(node);
			if (page == null)
				return;
			page.SetDataReference(solidProps);
			parentPage.PageNodes.Add(page);
			page.TreeNode = node;
			if (node is CsgNodeOperation)
			{
				foreach (CsgTreeNode child in node.Leaves)
					AddNodePage(page, solidProps, child);
			}
		}

		private static CsgNodeDialogPage CreateNodePage(CsgTreeNode node)
		{
			if (node is CsgNodeOperation) return new BooleanOperationPropertiesPage();
			if (node is CsgNodeBox) return new SolidBoxPropertiesPage();
			if (node is CsgNodeCone) return new SolidConePropertiesPage();
			if (node is CsgNodeCylinder) return new SolidCylinderPropertiesPage();
			if (node is CsgNodeSphere) return new SolidSpherePropertiesPage();
			if (node is CsgNodeTorus) return new SolidTorusPropertiesPage();
			if (node is CsgNodeWedge) return new SolidWedgePropertiesPage();
			if (node is CsgNodePyramid) return new SolidPyramidPropertiesPage();
			if (node is CsgNodeExtrusion) return new ExtrusionPropertiesPage();
			if (node is CsgNodeRotation) return new RotationPropertiesPage();
			if (node is CsgNodeSweep) return new SweepPropertiesPage();
			if (node is CsgNodePlane) return new SolidPlanePropertiesPage();
			return null;
		}

		#endregion
	}
}
