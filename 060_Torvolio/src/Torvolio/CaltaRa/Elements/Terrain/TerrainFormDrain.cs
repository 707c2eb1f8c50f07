/*
 * Builds the geometry of a terrain drain from its TerrainFormDrainProperties. The drain is a
 * rectangular grid of height points that dips below the terrain top level along the properties'
 * line, with ramps at both ends and a sideways profile. ConstructSolidGeometry fills heightPoints,
 * and every other output is derived from that grid. Those outputs are the convex hull used for the
 * top-view 2D representation and for clipping, and a 3D preview mesh that is built only when
 * EditInDialog is set. The copy and deserialization constructors rebuild only the fixed profile,
 * so heightPoints stays null until ConstructSolidGeometry runs, for example through
 * OnReconstructSolidGeometry. Moving, reshaping and confirmed dialog changes all rebuild the grid.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.Terrain {

	// ------------------------------------------------------------------------------------------

	[Serializable]
	public class TerrainFormDrain : BaseTerrainShaper {

		/// <summary>
		/// Row-major grid of segCount × segCount points, with segCount = Segments × 3. Row j0 runs
		/// along the line and column j1 runs across it, and index = j0 × segCount + j1.
		/// </summary>
		private Vertex3List heightPoints;
		/// <summary>
		/// Fixed 7-point cross-section curve whose x values run from -0.25 to 1.25. Its value is 0
		/// at x = 0 and x = 1 and peaks at 1 at x = 0.5.
		/// </summary>
		private Vector2[] profile;

		// ------------------------------------------------------------------------------------------

		public TerrainFormDrain(Document doc, TerrainFormDrainProperties defaultProperties)
			: base(doc) {

			// The default properties are cloned so that every drain owns its own settings,
			// separate from the shared defaults.
			TerrainFormDrainProperties t = (TerrainFormDrainProperties)
				((CyDialogData)defaultProperties).Clone();
			objectProps.Add(t);
			t.Materials.CloneOrInstantiateVisuMaterials();

			CreateProfile();
			ConstructSolidGeometry();
		}

		#region AutoTorvolio dialog creation interface

		// ------------------------------------------------------------------------------------------

		// Constructor for AutoTorvolio front-end.
		internal TerrainFormDrain(TerrainFormDrainProperties props) : base((Document)null) {

			// Unlike the public constructor, this one keeps the given properties instance without
			// cloning it and has no document.
			objectProps.Add(props);
			props.Materials.InstantiateVisuMaterials(true);
			
			CreateProfile();
			ConstructSolidGeometry();
		}

		#endregion

		// ------------------------------------------------------------------------------------------

		public TerrainFormDrain(TerrainFormDrain source) : base(source) {

			CreateProfile();
		}

		// ------------------------------------------------------------------------------------------

		// Deserialization
		protected TerrainFormDrain(SerializationInfo info, StreamingContext context) :
			base(info, context) {

			CreateProfile();
		}

		// ------------------------------------------------------------------------------------------

		#region Inserting

		/// <summary>
		/// Inserts the 2D representation for a 2D ViewMan.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan) {

			if (viewMan is ViewManTopView) {
				Vector2List points = new Vector2List();
				foreach (Vertex3 v in heightPoints) {
					points.Add(new Vector2(v.Position.x, v.Position.y));
				}
				viewMan.InsertPoly2(this, Poly2.ConvexHull(points), Props.LineProps,
					Props.FillProps, V2DObjectBehaviorFlags.Default);
			} else {
				base.Insert2DRep(viewMan);
			}
		}

		/// <summary>
		/// Inserts the 3D representation for a 3D ViewMan.
		/// </summary>
		public override void Insert3DRep(ViewMan3D viewMan) {
		}

		#endregion

		// ------------------------------------------------------------------------------------------

		#region ICloneable Members

		public override object Clone() {

			// Clone gets a fresh objectGuid; CloneUndo below does not set one.
			return new TerrainFormDrain(this) { objectGuid = Guid.NewGuid() };
		}

		#endregion

		// ------------------------------------------------------------------------------------------

		public override object CloneUndo() {

			return new TerrainFormDrain(this);
		}

		#region ICyDialogDataProcessor Members

		// ------------------------------------------------------------------------------------------

		/// <summary>
		/// Handler for AppliedData.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs) {

			base.OnAppliedData(eventArgs);

			// When there are no dialog event details, the code takes the same full rebuild path as
			// OK.
			if (eventArgs == null || eventArgs.EventArgs == null) {
				ConstructSolidGeometry();
				visualizationObject = CreateVisualizationObject();
				return;
			}

			switch (eventArgs.EventArgs.Reason) {
				case DialogChangeReason.Preview: {
						// Preview only refreshes the visualization and does not rebuild
						// heightPoints. Reasons other than Preview and OK do nothing here.
						UpdateVisualizationObject();
						break;
					}
				case DialogChangeReason.OK: {
						ConstructSolidGeometry();
						visualizationObject = CreateVisualizationObject();
						break;
					}
			}
		}

		#endregion

		// ------------------------------------------------------------------------------------------

		/// <summary>
		/// Moves the object in the given vector direction.
		/// </summary>
		/// <param name="translation">The translation vector.</param>
		/// <param name="createUndoEntry">Should an undo-entry be created?</param>
		public override void Move(Vector3 translation, bool createUndoEntry) {

			// Only the x and y of the translation reach the line, because the line is 2D.
			Props.Line.Translate(new Vector2(translation.x, translation.y));

			ConstructSolidGeometry();

			// Call the base-classes' Move(...):
			base.Move(translation, createUndoEntry);
		}

		// ------------------------------------------------------------------------------------------

		public override string GetTypeName(TypeNameCase nameCase) {

			if (nameCase == TypeNameCase.Singular) {
				return ResourceHelper.GetString("strTerrainFormDrain");
			} else {
				return base.GetTypeName(nameCase);
			}
		}

		// ------------------------------------------------------------------------------------------

		public override IList PreparePageDialog(CyDialogPageArgs args) {

			if (args == null) {
				return null;
			}

			args.PageDialog.Text = ResourceHelper.GetString("strTerrainDlgTitle");
			IList pageControls = AddDialogPages(args);
			args.PageDialog.DataEventHandling = PageEventHandlingType.Data | PageEventHandlingType.Children;

			return pageControls;
		}

		// ------------------------------------------------------------------------------------------

		private void CreateProfile() {

			// Sampled at a parameter t through TerrainMath.LagrangeInterpolate in
			// ConstructSolidGeometry. Points 0 and 6 sit outside [0, 1] and shape the curve near
			// its ends.
			int npts = 7;
			profile = new Vector2[npts];
			profile[0] = new Vector2(-0.25, 0.0);
			profile[1] = new Vector2( 0.0, 0.0);
            profile[2] = new Vector2( 0.25, 0.5);
			profile[3] = new Vector2( 0.5, 1.0);
			profile[4] = new Vector2( 0.75, 0.5); 
			profile[5] = new Vector2( 1.0, 0.0); 
			profile[6] = new Vector2(1.25, 0.0);
		}

		// ------------------------------------------------------------------------------------------

		/// <summary>
		/// Returns the (optimized) 3D-visualization object for this object. Using
		/// GetVisualizationObject() instead of CreateVisualizationObject() means,
		/// that a view-context may use a pre-build visualization (faster).
		/// </summary>
		/// <returns>Visualization-object, that "should" represent this (AecElement)
		/// object in a 3D scene.</returns>
		public override ISceneNode GetVisualizationObject() {

			TerrainFormDrainProperties p = Props;
			// Returns null, so nothing is shown in 3D, unless the properties exist and
			// EditInDialog is set.
			if (p == null || !p.EditInDialog) {
				return null;
			}
			// The group and its two child meshes are created once: child 0 carries the grass
			// surface and child 1 the ground body. Later calls only clear and refill their
			// geometry.
			if (visualizationObject == null) {
				visualizationObject = SceneManager.CreateGroupNode();
				visualizationObject.AddChild(SceneManager.CreateGeometryNode());
				visualizationObject.AddChild(SceneManager.CreateGeometryNode());
				visualizationObject.GetChild(0).Material = SceneManager.LoadMaterial(@"*\AEC\Grass01.mat");
				visualizationObject.GetChild(1).Material = SceneManager.LoadMaterial(@"*\AEC\Ground01.mat");
			}
			IGeometryNode mesh = visualizationObject.GetChild(0) as IGeometryNode;
			IGeometryNode mesh2 = visualizationObject.GetChild(1) as IGeometryNode;
			mesh.ClearGeometry();
			mesh2.ClearGeometry();

			// ns must equal the segCount used when heightPoints was last built, or the grid
			// indexing below reads the wrong points.
			int ns = p.Segments * 3;
			double zz = 0.0;		// default to world-base-level
			if (Document != null) {
				zz = AECManager.GetEnvironment(Document).Terrain.TopLevel;
			}
			int i1, j;
			double zt;

			// The top surface is the Delaunay triangulation of all grid points.
			foreach (VertexTriangle3 vt in TerrainMath.DelauneyTriangulate(heightPoints)) {
				mesh.AddVertex(vt.p1);
				mesh.AddVertex(vt.p2);
				mesh.AddVertex(vt.p3);
				mesh.AddFace();
			}
			// The bottom plane lies 1.1 × Height below the top level, slightly under the drain's
			// deepest point at top level minus Height. For example, with Height 1 and a top level
			// of 0 the floor is at -1.1.
			zt = zz - p.Height * 1.1;
			// For each grid cell, a bottom quad is placed at zt with a downward normal (0, 0, -1)
			// and texture coordinates taken from world x and y.
			for (i1 = 0; i1 < ns - 1; i1++) {
				for (j = 0; j < ns - 1; j++) {
					Vector3 a = heightPoints[i1 * ns + j].Position;
					Vector3 b = heightPoints[(i1 + 1) * ns + j].Position;
					Vector3 c = heightPoints[(i1 + 1) * ns + j + 1].Position;
					Vector3 d = heightPoints[i1 * ns + j + 1].Position;
					mesh2.AddVertex(a.x, a.y, zt, 0, 0, -1, a.x, a.y);
					mesh2.AddVertex(d.x, d.y, zt, 0, 0, -1, d.x, d.y);
					mesh2.AddVertex(c.x, c.y, zt, 0, 0, -1, c.x, c.y);
					mesh2.AddVertex(b.x, b.y, zt, 0, 0, -1, b.x, b.y);
					mesh2.AddFace();
				}
			}

			// Side walls along the first column (j1 = 0) and the last column (index (i1 + 1) × ns
			// - 1) run from zt up to the top level zz. The two walls list their corners in reverse
			// order, so they wind opposite ways.
			for (i1 = 0; i1 < ns - 1; i1++) {
				Vector3 a = heightPoints[i1 * ns].Position;
				Vector3 b = heightPoints[(i1 + 1) * ns].Position;
				mesh2.AddVertex(a.x, a.y, zt, 0, 0, 0, a.x, zt);
                mesh2.AddVertex(b.x, b.y, zt, 0, 0, 0, b.x, zt);
				mesh2.AddVertex(b.x, b.y, zz, 0, 0, 0, b.x, zz);
				mesh2.AddVertex(a.x, a.y, zz, 0, 0, 0, a.x, zz);
				mesh2.AddFace();
				a = heightPoints[(i1 + 1) * ns - 1].Position;
				b = heightPoints[(i1 + 2) * ns - 1].Position;
				mesh2.AddVertex(a.x, a.y, zz, 0, 0, 0, a.x, zz);
				mesh2.AddVertex(b.x, b.y, zz, 0, 0, 0, b.x, zz);
				mesh2.AddVertex(b.x, b.y, zt, 0, 0, 0, b.x, zt);
				mesh2.AddVertex(a.x, a.y, zt, 0, 0, 0, a.x, zt);
				mesh2.AddFace();
			}
			// Walls along the first row and the last row (starting at index ns × (ns - 1)), again
			// with opposite corner orders. Their texture coordinates use y and z, whereas the
			// column walls use x and z.
			for (i1 = 0; i1 < ns - 1; i1++) {
				Vector3 a = heightPoints[i1].Position;
				Vector3 b = heightPoints[i1 + 1].Position;
				mesh2.AddVertex(a.x, a.y, zz, 0, 0, 0, a.y, zz);
				mesh2.AddVertex(b.x, b.y, zz, 0, 0, 0, b.y, zz);
				mesh2.AddVertex(b.x, b.y, zt, 0, 0, 0, b.y, zt);
				mesh2.AddVertex(a.x, a.y, zt, 0, 0, 0, a.y, zt);
				mesh2.AddFace();
				a = heightPoints[ns * (ns - 1) + i1].Position;
				b = heightPoints[ns * (ns - 1) + i1 + 1].Position;
				mesh2.AddVertex(a.x, a.y, zt, 0, 0, 0, a.y, zt);
				mesh2.AddVertex(b.x, b.y, zt, 0, 0, 0, b.y, zt);
				mesh2.AddVertex(b.x, b.y, zz, 0, 0, 0, b.y, zz);
				mesh2.AddVertex(a.x, a.y, zz, 0, 0, 0, a.y, zz);
				mesh2.AddFace();
			}

			return visualizationObject;
		}

		// ------------------------------------------------------------------------------------------

		#region BaseObject overrides

		public override void ConstructSolidGeometry() {

			// The old visualization is disposed so that the next GetVisualizationObject rebuilds
			// it from the new grid.
			ClearSolidGeometry();
			if (visualizationObject != null) {
				DisposeVisualizationObject(true);
			}
			if (new Solid() == null) {
				return;
			}
			TerrainFormDrainProperties p = Props;
			if (p == null) {
				return;
			}

			// Default for our termination plane assumes a zero level datum:
			double zz = 0.0;
			if (Document != null) {
				zz = AECManager.GetEnvironment(Document).Terrain.TopLevel;
			}
			// Drain depth is negative:
			double z1 = -p.Height;
			// Worked example with the defaults Segments 13, Height 1, slope π/3 and a 5-unit line:
			// segCount is 39 and the ramp length is tan(60°) ≈ 1.732. The entry ramp runs at x
			// from -1.732 to -0.133 in steps of 0.133, the flat part runs from 0 to 4.615, and the
			// exit ramp runs from 5 to 6.599.
			int segCount = p.Segments * 3;
			int i = 0;
			double length = p.Height * Math.Tan(p.Slope);
			double line_length = p.Line.Length;

			double[] xt = new Double[segCount];
			double[] zt = new Double[segCount];
			double xx = -length;
			double dx = length / p.Segments;
			// The entry ramp samples the first half of the profile, rising from 0 to the peak;
			// with a single segment the divisor is kept at one, so fx stays finite.
			for (int j = 0; j < p.Segments; j++) {
				double fx = (double)j / Math.Max(1, p.Segments - 1);
				xt[i] = xx + j * dx;
				zt[i] = TerrainMath.LagrangeInterpolate(profile, fx * 0.5);
				++i;
			}
			xx = 0;
			dx = line_length / p.Segments;
			for (int j = 0; j < p.Segments; j++) {
				xt[i] = xx + j * dx;
				// Along the line's own length, the drain keeps its full depth.
				zt[i] = 1.0;
				++i;
			}
			xx = line_length;
			dx = length / p.Segments;
			for (int j = 0; j < p.Segments; j++) {
				double fx = (double)j / Math.Max(1, p.Segments - 1);
				xt[i] = xx + j * dx;
				// The exit ramp samples the profile from 0.5 back down to 1.0, mirroring the entry
				// ramp.
				zt[i] = TerrainMath.LagrangeInterpolate(profile, fx * 0.5 + 0.5);
				++i;
			}
			double[] yt = new Double[segCount];
			double[] proft = new Double[segCount];
			// The cross direction spans segCount samples from -length in steps of 2 × length /
			// segCount. With the defaults it runs from -1.732 to about 1.643, and fy runs from 0
			// to 1 across the whole profile.
			double yy = -length;
			double dy = 2.0 * length / segCount;
			for (int j = 0; j < segCount; j++) {
				double fy = (double)j / (segCount - 1);
				yt[j] = yy + j * dy;
				proft[j] = TerrainMath.LagrangeInterpolate(profile, fy);
			}

			heightPoints = new Vertex3List(segCount * segCount);
			double ang = p.Line.Angle;
			Vector2 v = new Vector2();
			double h;
			for (int j0 = 0; j0 < segCount; j0++) {
				for (int j1 = 0; j1 < segCount; j1++) {
					v.x = xt[j0];
					v.y = yt[j1];

					// First, rotate to the correct direction:
					v.Rotate(ang);

					// Second, translate to actual position:
					v.Translate(p.Line.p1);

					// Depth is -Height × along-factor × cross-factor, added to the top level. In
					// the middle of the line at the peak of the cross profile this gives top level
					// minus Height, and where either factor is 0 it gives the top level.
					h = z1 * zt[j0] * proft[j1] + zz;

					heightPoints.Add(new Vertex3(v.x, v.y, h, v.x, v.y, 0.0, 0.0, 0.0));
					// The point is placed in three steps: rotated to the line's angle, shifted to
					// its start point p1, then passed through transformation.Matrix. The grid
					// index matches the insertion order.
					heightPoints[j0 * segCount + j1].Position.Transform(transformation.Matrix);
				}
			}
			Vector3 c, u, vv;
			// Each cell's face normal is the normalized cross product of its next-row edge and its
			// next-column edge. It is added to all four corners, so interior points sum the faces
			// around them.
			for (int j = 0; j < segCount - 1; j++) {
				for (int k = 0; k < segCount - 1; k++) {
					c = heightPoints[j * segCount + k].Position;
					u = heightPoints[(j + 1) * segCount + k].Position;
					vv = heightPoints[j * segCount + k + 1].Position;
					u -= c;
					vv -= c;
					Vector3 nm = Vector3.CrossProduct(u, vv);
					nm.Normalize();
					heightPoints[j * segCount + k].Normal.Translate(nm);
					heightPoints[(j + 1) * segCount + k].Normal.Translate(nm);
					heightPoints[(j + 1) * segCount + k + 1].Normal.Translate(nm);
					heightPoints[j * segCount + k + 1].Normal.Translate(nm);
				}
			}
			for (int j = 0; j < segCount; j++) {
				for (int k = 0; k < segCount; k++) {
					// Border points get a straight-up normal, because the drain meets the
					// surrounding terrain there. Every sum is then normalized.
					if (j == 0 || j == segCount - 1 || k == 0 || k == segCount - 1) {
						heightPoints[j * segCount + k].Normal.SetValues(0, 0, 1);
					}
					heightPoints[j * segCount + k].Normal.Normalize();
				}
			}
		}

		// ------------------------------------------------------------------------------------------

		/// <summary>
		/// Called, when all objects pf a document were loaded and references need to
		/// be reconstructed.
		/// </summary>
		public override void OnReconstructReferences() {

			base.OnReconstructReferences();
		}

		// ------------------------------------------------------------------------------------------

		public override void OnReconstructSolidGeometry() {

			base.OnReconstructSolidGeometry();
			ConstructSolidGeometry();
		}

		#endregion

		// ------------------------------------------------------------------------------------------

		public override Vertex3List HeightPoints {
			get {
				return heightPoints;
			}
		}

		public override Model.BTerrain.TerrainOp CombineMode {
			get {
				return Props.CombineMode;
			}
		}

		public override Poly2 GetClipPoly() {

			Vector2List points = new Vector2List();
			// Throws if heightPoints is still null, which is the case before
			// ConstructSolidGeometry has run.
			foreach (Vertex3 v in heightPoints) {
				points.Add(new Vector2(v.Position.x, v.Position.y));
			}
			return Poly2.ConvexHull(points);
		}


		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry) {

			base.Reshape(reshapeData, createUndoEntry);
			if (reshapeData != null && reshapeData.newGeo != null) {
				TerrainFormDrainProperties p = Props;
				Line3 l = reshapeData.newGeo as Line3;
				if (l != null && p != null) {
					// Only x and y of the reshaped Line3 are kept. After the grid is rebuilt, the
					// environment's terrain is rebuilt too, so that it picks up the changed shape.
					p.Line.p1 = new Vector2(l.p1.x, l.p1.y);
					p.Line.p2 = new Vector2(l.p2.x, l.p2.y);
					ConstructSolidGeometry();
                    Model.BEnvironment env = AECManager.GetEnvironment(objectDocument);
                    if (env != null) {
                        env.Terrain.TerrainObject.Rebuild(false);
                    }
				}
			}
		}

		// ------------------------------------------------------------------------------------------

		public override IGeo3D GeometricData {
			get {
				TerrainFormDrainProperties p = Props;
				if (p != null) {
					return new Line3(p.Line);
				} else {
					return base.GeometricData;
				}
			}
		}

		#region Members

		// ------------------------------------------------------------------------------------------

		public TerrainFormDrainProperties Props {
			// Null when objectProps holds no TerrainFormDrainProperties; Props-based callers such
			// as CombineMode do not check for that.
			get {
				return objectProps.GetTypedObject(typeof(TerrainFormDrainProperties)) as
					TerrainFormDrainProperties;
			}
		}

		#endregion

		// ------------------------------------------------------------------------------------------

		/// <summary>
		/// Our implementation of Serializable.GetObjectData(...). Serializes
		/// all baseclass-stuff.
		/// </summary>
		/// <param name="info">Serialization-target.</param>
		/// <param name="context">Our current (serialization) context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context) {

			// Adds nothing beyond the base data, because heightPoints and profile are rebuilt
			// after loading.
			base.GetObjectData(info, context);
		}

		// ------------------------------------------------------------------------------------------
	}
}
