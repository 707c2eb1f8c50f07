using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.Hatchures;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	/// <summary>
	/// The instance class of the terrain form hollow.
	/// </summary>
	[Serializable]
	public class TerrainFormHollow : BaseTerrainShaper
	{
		// Terrain points
		private Vertex3List points;

		// Control points are used to formate the terrain
		private Vector2[] cpoints;

		/// <summary>
		/// Inits with default values
		/// </summary>
		/// <param name="doc">The document.</param>
		/// <param name="defaultProperties">The default properties which are cloned for the new object.</param>
		public TerrainFormHollow(CyCore.Document doc, TerrainFormHollowProperties defaultProperties) : base(doc)
		{
			// Init the object properties
			TerrainFormHollowProperties newProps = (TerrainFormHollowProperties)defaultProperties.Clone();
			// A clone of the defaults is stored so that later edits do not change the shared
			// default properties.
			objectProps.Add(newProps);

			// Instantiate visualization materials 
			// so that they are prepared for the interactive object definition in thdefine phase.
			newProps.Materials.CloneOrInstantiateVisuMaterials();

			// Set up the control points
			this.InitControlPoints();

			ConstructSolidGeometry();
		}

		/// <summary>
		/// This constructor has no document, so the hollow is built at a terrain level of 0.
		/// </summary>
		internal TerrainFormHollow(TerrainFormHollowProperties newProps) : base((Document)null)
		{
			// Init the object properties
			this.objectProps.Add(newProps);

			// Instantiate visualization materials 
			// so that they are prepared for the interactive object definition in the define phase.
			newProps.Materials.InstantiateVisuMaterials(true);

			// Set up the control points
			this.InitControlPoints();

			ConstructSolidGeometry();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		public TerrainFormHollow(TerrainFormHollow source) : base(source)
		{
			// Set up the control points
			this.InitControlPoints();
		}

		#region Serialization

		protected TerrainFormHollow(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Init the control points
			this.InitControlPoints();
		}
		#endregion

		/// <summary>
		/// Additional inserts the 2d scheme rep to view manager.
		/// </summary>
		/// <param name="viewMan">The view man.</param>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// Is it a 2D scheme view?
			if (viewMan is ViewManTopView)
			{
				Poly2 shape = new Poly2();
				shape.Closed = true;
				shape.Points.Add(new Vector2(this.Props.Rect.leftTop));
				shape.Points.Add(new Vector2(this.Props.Rect.rightTop));
				shape.Points.Add(new Vector2(this.Props.Rect.RightBottom));
				shape.Points.Add(new Vector2(this.Props.Rect.leftBottom));
				// Every behaviour flag is kept except RestoreIntegrity.
				viewMan.InsertPoly2(this, shape, this.Props.LineProps, this.Props.FillProps, V2DObjectBehaviorFlags.Default);
			}
			else
			{
				base.Insert2DRep(viewMan);
			}
		}

		/// <summary>
		/// Additional inserts the 3d rep to view manager.
		/// </summary>
		/// <param name="viewMan">The view man.</param>
		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		/// <summary>
		/// Creates a copy of the object with a new identity.
		/// </summary>
		/// <returns>The cloned object.</returns>
		public override object Clone()
		{
			// A normal clone gets a new identity, while CloneUndo keeps the existing one so undo
			// can restore the same object.
			return new TerrainFormHollow(this) { objectGuid = Guid.NewGuid() };
		}

		/// <summary>
		/// Creates a copy of the object for the undo handling.
		/// </summary>
		/// <returns>The cloned object.</returns>
		public override object CloneUndo()
		{
			return new TerrainFormHollow(this);
		}

		/// <summary>
		/// Responds to data applied to the object.
		/// </summary>
		/// <param name="eventArgs">The event arguments.</param>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			// Without change information, the full rebuild is done just as on commit.
			if (eventArgs == null || eventArgs.EventArgs == null)
			{
				ConstructSolidGeometry();
				visualizationObject = CreateVisualizationObject();
				return;
			}
			switch (eventArgs.EventArgs.Reason)
			{
				case DialogChangeReason.Commit:
					ConstructSolidGeometry();
					visualizationObject = CreateVisualizationObject();
					break;
				case DialogChangeReason.ValueChanged:
					UpdateVisualizationObject();
					break;
			}
		}

		/// <summary>
		/// Gets the name of the object.
		/// </summary>
		/// <param name="nameCase">The desired case of the objectt name.</param>
		/// <returns>The name.</returns>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			if (nameCase == TypeNameCase.Singular)
			{
				return ResourceHelper.GetString("strTerrainFormHollow");
			}
			else
			{
				return base.GetTypeName(nameCase);
			}
		}

		public override System.Collections.IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args == null) return null;

			// Init page dialog.
			args.PageDialog.Text = ResourceHelper.GetString("strTerrainDlgTitle");
			IList list = this.AddDialogPages(args);

			// In this page dialog page the default enter / cancel action must be disabled.
			args.PageDialog.DataEventHandling = PageEventHandlingType.On;

			return list;
		}

		/// <summary>
		/// Init the control poitns for the formation of the terrain..
		/// </summary>
		private void InitControlPoints()
		{
			// These seven points trace a bump over t from 0 to 1: zero at both ends, peaking at 1
			// when t is 0.5. The extra points at -0.25 and 1.25 hold the ends flat.
			int ncontrol = 7;
			this.cpoints = new Vector2[ncontrol];
			this.cpoints[0] = new Vector2(-0.25, 0);
			this.cpoints[1] = new Vector2(0, 0);

			// Smooth
			this.cpoints[2] = new Vector2(0.25, 0.5);
			this.cpoints[3] = new Vector2(0.5, 1);
			this.cpoints[4] = new Vector2(0.75, 0.5);
			this.cpoints[5] = new Vector2(1, 0);
			this.cpoints[6] = new Vector2(1.25, 0);
		}
		#region ISceneNode

		/// <summary>
		/// Visualization helper object.
		/// </summary>
		/// <returns>The visualization object.</returns>
		public override ISceneNode GetVisualizationObject()
		{
			TerrainFormHollowProperties props = this.Props;

			// A 3D node is returned only while the hollow is edited in the dialog; otherwise the
			// caller gets null.
			if (props == null || !props.EditInDialog) return null;

			if (this.visualizationObject == null)
			{
				this.visualizationObject = SceneManager.CreateGroupNode();

				this.visualizationObject.AddChild(SceneManager.CreateGeometryNode());
				this.visualizationObject.AddChild(SceneManager.CreateGeometryNode());

				this.visualizationObject.GetChild(0).Material = SceneManager.LoadMaterial("*\\AEC\\Grass01.mat");
				this.visualizationObject.GetChild(1).Material = SceneManager.LoadMaterial("*\\AEC\\Ground01.mat");
			}

			// Adjust values
			IGeometryNode geoNodeD = this.visualizationObject.GetChild(0) as IGeometryNode;
			IGeometryNode geoNodeU = this.visualizationObject.GetChild(1) as IGeometryNode;
			if (geoNodeD != null)
			{
				geoNodeD.ClearGeometry();
			}
			if (geoNodeU != null)
			{
				geoNodeU.ClearGeometry();
			}

			// Some setup
			int segments = props.Segments;
			// This base level must match the one used in ConstructSolidGeometry, or the side walls
			// will not meet the surface.
			double height = 0;
			if (this.Document != null)
			{
				height = AECManager.GetEnvironment(this.Document).Terrain.TopLevel;
			}

			// Upper part

			// Draw the terrain lines.
			foreach (VertexTriangle3 vtri in TerrainMath.DelauneyTriangulate(this.points))
			{
				if (geoNodeD != null)
				{
					geoNodeD.AddVertex(vtri.p1);
					geoNodeD.AddVertex(vtri.p2);
					geoNodeD.AddVertex(vtri.p3);
					geoNodeD.AddFace();
				}
			}

			// Lower part
			double nhigh = height;
			// The floor lies 10 percent below the deepest point: a height of 2 puts it 2.2 under
			// the terrain level.
			double nlower = height - props.Height * 1.1;

			// Draw the terrain lines.
			for (int i = 0; i < segments - 1; i++)
			{
				for (int j = 0; j < segments - 1; j++)
				{
					// Grid indices are i * segments + j, with i stepping along x and j along y,
					// which is how ConstructSolidGeometry fills the list.
					Vector3 p1 = this.points[i * segments + j].Position;;
					Vector3 p2 = this.points[(i + 1) * segments + j].Position;
					Vector3 p3 = this.points[(i + 1) * segments + j + 1].Position;
					Vector3 p4 = this.points[i * segments + j + 1].Position;
					if (geoNodeU != null)
					{
						// The floor faces downward, with normal (0,0,-1), and x and y reused as
						// texture coordinates.
						geoNodeU.AddVertex(p1.x, p1.y, nlower, 0, 0, -1, p1.x, p1.y);
						geoNodeU.AddVertex(p4.x, p4.y, nlower, 0, 0, -1, p4.x, p4.y);
						geoNodeU.AddVertex(p3.x, p3.y, nlower, 0, 0, -1, p3.x, p3.y);
						geoNodeU.AddVertex(p2.x, p2.y, nlower, 0, 0, -1, p2.x, p2.y);
						geoNodeU.AddFace();
					}
				}
			}

			// Draw the outer sides of the terrain.
			for (int i = 0; i < segments - 1; i++)
			{
				Vector3 p1 = this.points[i * segments].Position;
				Vector3 p2 = this.points[(i + 1) * segments].Position;
				Vector3 p3 = this.points[(i + 1) * segments - 1].Position;
				if (geoNodeU != null)
				{
					// Side walls are given a zero normal.
					geoNodeU.AddVertex(p1.x, p1.y, nlower, 0, 0, 0, p1.x, nlower);
					geoNodeU.AddVertex(p2.x, p1.y, nlower, 0, 0, 0, p2.x, nlower);
					geoNodeU.AddVertex(p2.x, p1.y, nhigh, 0, 0, 0, p2.x, nhigh);
					geoNodeU.AddVertex(p1.x, p1.y, nhigh, 0, 0, 0, p1.x, nhigh);
					geoNodeU.AddFace();

					geoNodeU.AddVertex(p1.x, p3.y, nhigh, 0, 0, 0, p1.x, nhigh);
					geoNodeU.AddVertex(p2.x, p3.y, nhigh, 0, 0, 0, p2.x, nhigh);
					geoNodeU.AddVertex(p2.x, p3.y, nlower, 0, 0, 0, p2.x, nlower);
					geoNodeU.AddVertex(p1.x, p3.y, nlower, 0, 0, 0, p1.x, nlower);
					geoNodeU.AddFace();
				}
			}
			for (int i = 0; i < segments - 1; i++)
			{
				Vector3 p1 = this.points[i].Position;
				Vector3 p2 = this.points[i + 1].Position;
				Vector3 p3 = this.points[segments * segments - 1].Position;
				if (geoNodeU != null)
				{
					geoNodeU.AddVertex(p1.x, p1.y, nhigh, 0, 0, 0, p1.y, nhigh);
					geoNodeU.AddVertex(p1.x, p2.y, nhigh, 0, 0, 0, p2.y, nhigh);
					geoNodeU.AddVertex(p1.x, p2.y, nlower, 0, 0, 0, p2.y, nlower);
					geoNodeU.AddVertex(p1.x, p1.y, nlower, 0, 0, 0, p1.y, nlower);
					geoNodeU.AddFace();

					geoNodeU.AddVertex(p3.x, p1.y, nlower, 0, 0, 0, p1.y, nlower);
					geoNodeU.AddVertex(p3.x, p2.y, nlower, 0, 0, 0, p2.y, nlower);
					geoNodeU.AddVertex(p3.x, p2.y, nhigh, 0, 0, 0, p2.y, nhigh);
					geoNodeU.AddVertex(p3.x, p1.y, nhigh, 0, 0, 0, p1.y, nhigh);
					geoNodeU.AddFace();
				}
			}

			return this.visualizationObject;
		}
		#endregion

		/// <summary>
		/// Construct a field of points.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			// Clear Solid Geometry
			base.ClearSolidGeometry();

			// Clear Visualization
			if (this.visualizationObject != null)
			{
				this.DisposeVisualizationObject(true);
			}

			TerrainFormHollowProperties props = this.Props;
			if (props == null) return;

			// Height level
			double height = 0;
			if (this.Document != null)
			{
				height = AECManager.GetEnvironment(this.Document).Terrain.TopLevel;
			}

			// Depth is the inverse of height
			double depth = -props.Height;

			int segments = props.Segments;
			double[] val = new double[segments];

			// Smooth
			for (int i = 0; i < segments; i++)
			{
				// t runs from 0 to 1 inclusive; with 13 segments the step is 1/12. One segment
				// divides by zero.
				double t = (double)i / (double)(segments - 1);
				double v = TerrainMath.LagrangeInterpolate(this.cpoints, t);

				val[i] = v;
			}

			this.points = new Vertex3List(segments * segments);
			// The spacing divides by segments - 1, matching the segments - 1 steps taken, so the
			// grid spans the whole rectangle.
			double segwidth = props.Rect.Width / (segments - 1);
			double segheight = props.Rect.Height / (segments - 1);
			for (int i = 0; i < segments; i++)
			{
				for (int j = 0; j < segments; j++)
				{
					double x = i * segwidth + props.Rect.leftBottom.x;
					double y = j * segheight + props.Rect.leftBottom.y;
					// Multiplying the two profiles makes the depth separable. The full depth is
					// reached only where both are 1, and it is zero on any edge where either is 0.
					double z = depth * val[i] * val[j] + height;
					this.points.Add(new Vertex3(x, y,z, x,y, 0, 0, 0));
				}
			}

			// Calculate normals
			for (int i = 0; i < segments - 1; i++)
			{
				for (int j = 0; j < segments - 1; j++)
				{
					Vector3 p1 = this.points[i * segments + j].Position;;
					Vector3 p2 = this.points[(i + 1) * segments + j].Position;
					Vector3 p3 = this.points[i * segments + j + 1].Position;
					Vector3 d1 = p2 - p1;
					Vector3 d2 = p3 - p1;
					// The cross product of the +x and +y steps points upward, so surface normals
					// face +z.
					Vector3 n = CyMath.Vector3.CrossProduct(d1, d2);
					n.Normalize();
					// Each cell adds its normal to its four corners. The sums are normalized
					// below, which averages neighbouring cells.
					this.points[i * segments + j].Normal.Translate(n);
					this.points[(i + 1) * segments + j].Normal.Translate(n);
					this.points[(i + 1) * segments + j + 1].Normal.Translate(n);
					this.points[i * segments + j + 1].Normal.Translate(n);
				}
			}

			// Paint the outer sides
			for (int i = 0; i < segments; i++)
			{
				for (int j = 0; j < segments; j++)
				{
					// Border normals are forced straight up so the edges blend into the flat
					// terrain around them.
					if (i == 0 || i == segments-1 || j == 0 || j == segments-1)
					{
						this.points[i * segments + j].Normal.SetValues(0, 0, 1);
					}
					this.points[i * segments + j].Normal.Normalize();
				}
			}
		}

		/// <summary>
		/// Move the object.
		/// </summary>
		/// <param name="translation">The traslation vector</param>
		/// <param name="createUndoEntry">If true, an undo entry will be created event.</param>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			// property changes happen before the move event? 
			// PropChanged events are always triggered when the objects were modified.
			this.Props.Rect.Translate(translation.x, translation.y);
			ConstructSolidGeometry();

			// required to fire the OnMoved event on the base
			base.Move(translation, createUndoEntry);
		}

		/// <summary>
		/// Respond to Object's reconstruct event.
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			// Base class
			base.OnReconstructSolidGeometry();

			this.ConstructSolidGeometry();
		}

		public override Vertex3List HeightPoints
		{
			get
			{
				return this.points;
			}
		}

		public override TerrainOp CombineMode
		{
			get { return this.Props.CombineMode; }
		}

		public override Poly2 GetClipPoly()
		{
			Poly2 clipPoly = new Poly2();
			clipPoly.Points.Add(new Vector2(this.Props.Rect.leftTop));
			// The order runs opposite to the 2D outline.
			clipPoly.Points.Add(new Vector2(this.Props.Rect.leftBottom));
			clipPoly.Points.Add(new Vector2(this.Props.Rect.RightBottom));
			clipPoly.Points.Add(new Vector2(this.Props.Rect.rightTop));
			return clipPoly;
		}
		#region Handling of propertites

		public TerrainFormHollowProperties Props
		{
			get { return this.objectProps.GetTypedObject(typeof(TerrainFormHollowProperties)) as TerrainFormHollowProperties; }
		}
		#endregion
		#region Handling of GeoObject

		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			// Base class
			base.Reshape(reshapeData, createUndoEntry);

			// Recalculate points
			if (reshapeData != null && reshapeData.newGeo != null)
			{
				TerrainFormHollowProperties p = this.Props;
				Rect3 newRect3 = reshapeData.newGeo as Rect3;
				if (newRect3 != null && p != null)
				{
					// Only three corners are copied; Rect2 can hold four, so the fourth is assumed
					// to follow from these.
					p.Rect.leftTop.x = newRect3.leftTop.x;
					p.Rect.leftTop.y = newRect3.leftTop.y;
					p.Rect.leftBottom.x = newRect3.leftBottom.x;
					p.Rect.leftBottom.y = newRect3.leftBottom.y;
					p.Rect.rightTop.x = newRect3.rightTop.x;
					p.Rect.rightTop.y = newRect3.rightTop.y;

					this.ConstructSolidGeometry();

					// If this might change the terrain, re-construct the terrain.
					Torvolio.CaltaRa.Model.BEnvironment e = AECManager.GetEnvironment(objectDocument);
					if (e != null)
					{
						// The whole terrain is rebuilt because the hollow is merged into it.
						e.Terrain.TerrainObject.Rebuild(false);
					}
				}
			}
		}

		/// <summary>
		/// Get a copy of the uncliped geometry. This may be used for raytracing.
		/// </summary>
		/// <returns>The uncliped geometry.</returns>
		public override IGeo3D GeometricData
		{
			get
			{
                TerrainFormHollowProperties p = this.Props;
				if (p != null)
				{
					return new Rect3(p.Rect);
				}
				return base.GeometricData;
			}
		}
		#endregion
	}
}
