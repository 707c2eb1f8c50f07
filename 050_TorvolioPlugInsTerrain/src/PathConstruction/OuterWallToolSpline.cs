/*
 * Lets the user click a polyline and, once input finishes, turns the clicks into a smooth outer
 * wall inserted into the document. The constructor finds or creates one OuterWallProperties
 * instance, which the cursor width, the Properties list and CreateOuterWall all share. Finish,
 * TransferPoint and OnKeyDown each call the base tool first and run CreateOuterWall only when the
 * base reports a finished result. CreateOuterWall samples a curve through the clicks into Path,
 * builds the wall and clears the 3D cursor; the same properties are reused for the next wall, with
 * Path cleared each time.
 */
#region Using

using System.Collections.Generic;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Terrain;

using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Geometry;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Tools;

using Torvolio.Plugins.Terrain;

using System.Windows.Forms;
using ResourceHelper = Torvolio.Plugins.Terrain.ResourceHelper;

#endregion

namespace Torvolio.PlugIns.Terrain.PathConstruction
{
	public class OuterWallToolSpline : ToolPolygon
	{
		#region Fields

		/// <summary>
		/// Shared settings object: every CreateOuterWall call rebuilds its Path, and its Width sets
		/// the cursor.
		/// </summary>
		private OuterWallProperties outerWallProperties;

		#endregion

		#region Constructors

		public OuterWallToolSpline(Document doc, BFoil foil)
			: base(doc, foil, ResourceHelper.GetString("strInsertOuterWall"), null, Tool.ExclusiveMode.WindowsMouseEvents, ToolPolygon.PolyType.Polyline)
		{
			// Uses the properties registered for OuterWall under index 0. A fresh instance, filled
			// from its stored defaults, is created only when none exist.
			outerWallProperties = (OuterWallProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(OuterWall), 0);
			if (outerWallProperties == null)
			{
				outerWallProperties = new OuterWallProperties();
				outerWallProperties.ReadDefaults(new CyDialogDefaultsEventArgs(outerWallProperties, false));
			}
			cursor = new CursorPathSpline(this, outerWallProperties.Width);
		}

		#endregion

		#region Methods

		private void CreateOuterWall()
		{
			if (outerWallProperties == null)
				return;

			// Cleared before the point check, so fewer than two clicks leave an empty path and no
			// wall.
			outerWallProperties.Path.Clear();

			if (Poly.Points.Count < 2)
				return;

			Poly3 poly3 = new Poly3();
			Poly3 splinePoints = new Poly3();

			// Each end gets an extra point mirrored through the end click. For example, clicks
			// (0,0,0) and (10,0,0) add (-10,0,0) in front and (20,0,0) behind, so the first and
			// last spans also have four points to interpolate from.
			poly3.Points.Add(Poly.Points[0] + (Poly.Points[0] - Poly.Points[1]));
			poly3.Points.AddRange(Poly.Points);
			poly3.Points.Add(Poly.Points[Poly.Points.Count - 1] + (Poly.Points[Poly.Points.Count - 1] - Poly.Points[Poly.Points.Count - 2]));

			// Eight samples per span at t = 0, 0.125 … 0.875; t = 1 is left out because the next
			// span starts there, and the last click is added after the loop. Three clicks give two
			// spans, 17 samples.
			int samplesPerSpan = 8;
			double t;
			double tStep = 1.0 / (double)samplesPerSpan;

			// poly3 holds clicks + 2 points, so this runs once per pair of neighbouring clicks,
			// using points i-1 to i+2. With the two clicks above it runs only for i = 1, giving 8
			// samples plus the last click.
			for (int i = 1; i < poly3.PointCount - 2; i++)
			{
				Vector3 point = poly3.Points[i - 1];
				Vector3 point2 = poly3.Points[i];
				Vector3 point3 = poly3.Points[i + 1];
				Vector3 point4 = poly3.Points[i + 2];

				t = 0.0;

				for (int j = 0; j < samplesPerSpan; j++)
				{
					Vector3 soil = TerrainMath.CatmullRoomInterpolate(point, point2, point3, point4, t);

					splinePoints.Points.Add(soil);

					t += tStep;
				}
			}

			// poly3[PointCount-2] is the last real click and closes the final span at t = 1.
			splinePoints.Points.Add(poly3.Points[poly3.PointCount - 2]);

			SceneNode terrainSceneNode = (SceneNode)AECManager.GetEnvironment(document).Terrain.TerrainObject.GetVisualizationObject();

			// Repeated clicks or samples are dropped here; if fewer than two points remain, no
			// wall is built.
			splinePoints.RemoveDuplicates();

			if (splinePoints.PointCount < 2)
				return;

			for (int i = 0; i < splinePoints.Points.Count - 1; i++)
			{
				if (terrainSceneNode != null)
				{
					// The first point is passed here once and every later point as the end of its
					// line, so each point reaches GetTopInterSectionPoint exactly once. Without a
					// terrain node this step is skipped.
					if (i == 0)
						ViewMap3D.GetTopInterSectionPoint(splinePoints.Points[i], null, null, null, terrainSceneNode);
					ViewMap3D.GetTopInterSectionPoint(splinePoints.Points[i + 1], null, null, null, terrainSceneNode);
				}
				outerWallProperties.Path.Add(new Line3(splinePoints.Points[i], splinePoints.Points[i + 1]));
			}

			// The properties instance itself goes into the new wall's list, marked as spline-made.
			// The wall's solid geometry is built before it is inserted into the foil shell under
			// the tool's undo text.
			outerWallProperties.Spline = true;
			BasePropertiesCollList wallPropertiesList = new BasePropertiesCollList();
			wallPropertiesList.Add(outerWallProperties);
			OuterWall outerWall = new OuterWall(document, wallPropertiesList);
			outerWall.ConstructSolidGeometry();

			document.Insert(outerWall, document.FoilShell, undoText);

			cursor.ClearCursor3D();
		}

		public override Result Finish(bool aborted)
		{
			// The base result is returned only on abort; otherwise the wall is created and
			// Finished is returned whatever the base reported.
			Result result = base.Finish(aborted);

			if (!aborted)
			{
				CreateOuterWall();

				return Result.Finished;
			}

			return result;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);

			// Kinds are compared, so any finished-type result from the base, not only
			// Result.Finished itself, triggers the wall.
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
				CreateOuterWall();

			return result;
		}

		public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			Result result = base.OnKeyDown(sender, e, viewMap);

			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
			{
				CreateOuterWall();

				// Returns Hold instead of the base's finished result.
				return Result.Hold;
			}

			return result;
		}

		public override void OnPropertiesChanged(int caseID, Torvolio.PrilaZo.Windows.Forms.DialogEventArgs e)
		{
			// Only a confirmed dialog updates the cursor, and only when the cursor is a
			// CursorPathSpline.
			if (e.DialogResult == DialogResult.OK)
			{
				CursorPathSpline cursorPathLine = cursor as CursorPathSpline;
				if (cursorPathLine != null)
				{
					cursorPathLine.PathWidth = outerWallProperties.Width;
				}
			}
		}

		#endregion

		#region Properties

		public override BasePropertiesCollList Properties
		{
			get
			{
				// A new list on every read, holding the shared properties object, so edits made
				// through it apply to later walls.
				BasePropertiesCollList basePropertiesList = new BasePropertiesCollList();
				basePropertiesList.Add(outerWallProperties);
				return basePropertiesList;
			}
		}

		#endregion
	}
}
