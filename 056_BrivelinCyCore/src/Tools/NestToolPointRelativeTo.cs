namespace Torvolio.CyCore.Tools
{
	using System;
	using System.Windows.Forms;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyCore.Cursors;
	using Cursor = Torvolio.CyCore.Cursors.Cursor;
	using Torvolio.CyGUI;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Collections;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.PrilaZo.Windows.Forms;

	/// <summary>
	/// Point construction relative to a reference: the picked point is taken to the nearest of the
	/// surface's edges and the outside lines (e.g. outlines of neighbours on the surface) as the
	/// reference point, then the offset from it is typed in, in the reference plane's coordinates
	/// (on a surface: x horizontal, y up the surface); the point it leads to goes to the tool this
	/// one was started from. Without a surface the plane is the plan (x, y) and the picked point
	/// itself is the reference unless outside lines are given.
	/// </summary>
	public class NestToolPointRelativeTo : Tool
	{
		private readonly Tool parentTool;
		private readonly Line3List surfaceEdges = new Line3List();
		private readonly Line3List outsideLines = new Line3List();
		private readonly Matrix34 referencePlaneMatrix;
		private readonly Matrix34 referencePlaneMatrixInvers;
		private readonly bool onSurface;
		private bool allowToggle = true;

		/// <summary>
		/// Raised after each mouse move with the view map as sender and the mouse event arguments,
		/// so the tool that started this one can follow the cursor.
		/// </summary>
		public event EventHandler RelativeToolMouseMove;

		/// <summary>
		/// Asked in a 3D view after each mouse move with the object under the cursor: the
		/// triangles of the surface the point is to lie on (null: none); the cursor point is put
		/// where the view ray meets them.
		/// </summary>
		public delegate Triangle3List OnSurfaceUnderCursorEventHandler(object sender, EventArgsRelativeTo e);

		public event OnSurfaceUnderCursorEventHandler OnSurfaceUnderCursor;

		/// <summary>
		/// Raised when the properties given to this tool were changed in its dialog (OK).
		/// </summary>
		public event EventHandler OnBasePropertiesChanged;

		private readonly BasePropertiesCollList properties;

		public NestToolPointRelativeTo(Tool tool, Document doc, BFoil foil, string undoText, Cursor cursor)
			: this(tool, doc, foil, undoText, cursor, (Poly3Ex)null)
		{
		}

		/// <summary>
		/// The properties of the object the starting tool places are shown and edited as this
		/// tool's properties.
		/// </summary>
		public NestToolPointRelativeTo(Tool tool, Document doc, BFoil foil, string undoText, Cursor cursor, BaseProperties properties)
			: this(tool, doc, foil, undoText, cursor, (Poly3Ex)null)
		{
			if (properties != null)
			{
				this.properties = new BasePropertiesCollList();
				this.properties.Add(properties);
			}
		}

		public NestToolPointRelativeTo(Tool tool, Document doc, BFoil foil, string undoText, Cursor cursor, Poly3Ex surface)
			: base(doc, foil, undoText, cursor, ExclusiveMode.Nestable)
		{
			this.restrictToWorkingPlane = false;
			this.parentTool = tool;
			if (surface != null && surface.ContourCount > 0 && surface.Contours[0].PointCount >= 3)
			{
				Poly3 outline = surface.Contours[0];
				this.referencePlaneMatrixInvers = new PlanePN(outline.Points[0], surface.GetPolygonPlane().Normal).CreateInverseMatrix();
				this.referencePlaneMatrix = Matrix34.Invert(this.referencePlaneMatrixInvers);
				this.onSurface = true;
				foreach (Poly3 contour in surface.Contours)
				{
					for (int i = 0; i < contour.PointCount; i++)
					{
						this.surfaceEdges.Add(new Line3(contour.Points[i], contour.Points[(i + 1) % contour.PointCount]));
					}
				}
			}
			else
			{
				this.referencePlaneMatrix = new Matrix34();
				this.referencePlaneMatrixInvers = new Matrix34();
			}
		}

		public override BasePropertiesCollList Properties
		{
			get { return this.properties ?? base.Properties; }
		}

		public override void OnPropertiesChanged(int caseID, DialogEventArgs e)
		{
			base.OnPropertiesChanged(caseID, e);
			if (e.DialogResult == DialogResult.OK)
			{
				this.OnBasePropertiesChanged?.Invoke(this, EventArgs.Empty);
			}
		}

		public Tool ParentTool
		{
			get { return this.parentTool; }
		}

		/// <summary>
		/// From the reference plane's coordinates to world coordinates.
		/// </summary>
		public Matrix34 ReferencePlaneMatrix
		{
			get { return this.referencePlaneMatrix; }
		}

		/// <summary>
		/// From world coordinates to the reference plane's coordinates.
		/// </summary>
		public Matrix34 ReferencePlaneMatrixInvers
		{
			get { return this.referencePlaneMatrixInvers; }
		}

		/// <summary>
		/// Further lines (world coordinates) the reference point can be taken to.
		/// </summary>
		public Line3List OutsideLines
		{
			get { return this.outsideLines; }
		}

		/// <summary>
		/// False: Ctrl+W does not switch the input mode while this tool runs.
		/// </summary>
		public bool AllowToggle
		{
			get { return this.allowToggle; }
			set { this.allowToggle = value; }
		}

		public override void ToggleInputMode()
		{
			if (this.allowToggle)
			{
				base.ToggleInputMode();
			}
		}

		public override Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			Result result = base.OnMouseMove(sender, e, viewMap);
			if (this.OnSurfaceUnderCursor != null && viewMap is ViewMap3D)
			{
				ObjectDetectionArgs args = new ObjectDetectionArgs();
				args.UpdateHitRadius(viewMap);
				IBaseObject hit = viewMap.ObjectUnderCursor(this.CurrentPixPoint, args);
				Triangle3List surface = hit != null ? this.OnSurfaceUnderCursor(this, new EventArgsRelativeTo(hit, this.currentPoint)) : null;
				Vector3 onSurface = surface != null ? HitSurface(viewMap.GetViewRay(this.CurrentPixPoint), surface) : null;
				if (onSurface != null && onSurface != this.currentPoint)
				{
					this.currentPoint = onSurface;
					UpdateAllViews(ViewUpdateReason.ReplaceCursor);
				}
			}
			this.RelativeToolMouseMove?.Invoke(viewMap, e);
			return result;
		}

		/// <summary>
		/// The nearest point in front of the ray's origin where the ray meets one of the triangles,
		/// or null.
		/// </summary>
		private static Vector3 HitSurface(Ray ray, Triangle3List triangles)
		{
			Vector3 nearest = null;
			double nearestT = double.MaxValue;
			foreach (Triangle3 triangle in triangles)
			{
				IntersectionResult ir = ray.IntersectsPlane(triangle.GetPlane());
				if (!ir.IsIntersecting || ir.Distance < 0.0 || ir.Distance >= nearestT)
				{
					continue;
				}
				Vector3 p = ir.Intersection3;
				Vector3 n = triangle.Normal;
				// inside: p lies on the inner side of all three edges
				if ((triangle.p2 - triangle.p1).CrossProduct(p - triangle.p1).DotProduct(n) >= 0.0
					&& (triangle.p3 - triangle.p2).CrossProduct(p - triangle.p2).DotProduct(n) >= 0.0
					&& (triangle.p1 - triangle.p3).CrossProduct(p - triangle.p3).DotProduct(n) >= 0.0)
				{
					nearestT = ir.Distance;
					nearest = p;
				}
			}
			return nearest;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);
			Vector3 reference = this.ToPlane(this.currentPoint);

			EditPointDialog dialog = new EditPointDialog(new Vector2());
			dialog.Title = this.undoText;
			Form owner = this.CurrentViewMap != null ? this.CurrentViewMap.View as Form : null;
			if (dialog.ShowDialog(owner) != DialogResult.OK || dialog.Point2D == null)
			{
				return Result.Abort;
			}
			reference.x += dialog.Point2D.x;
			reference.y += dialog.Point2D.y;
			this.currentPoint = this.referencePlaneMatrix.MultPoint(reference);
			return Result.Point;
		}

		/// <summary>
		/// The reference point in plane coordinates: the point (on a surface: taken vertically onto
		/// its plane) moved to the nearest point of the surface edges and outside lines, if any.
		/// </summary>
		private Vector3 ToPlane(Vector3 point)
		{
			Vector3 local = this.referencePlaneMatrixInvers.MultPoint(point);
			if (this.onSurface)
			{
				Vector3 up = this.referencePlaneMatrixInvers.MultVector(new Vector3(0.0, 0.0, 1.0));
				if (Util.Abs(up.z) > 1e-9)
				{
					double t = -local.z / up.z;
					local = new Vector3(local.x + t * up.x, local.y + t * up.y, 0.0);
				}
				else
				{
					local.z = 0.0;
				}
			}

			Vector3 nearest = null;
			double nearestDist = double.MaxValue;
			foreach (Line3List lines in new[] { this.surfaceEdges, this.outsideLines })
			{
				foreach (Line3 line in lines)
				{
					Vector3 a = this.referencePlaneMatrixInvers.MultPoint(line.p1);
					Vector3 b = this.referencePlaneMatrixInvers.MultPoint(line.p2);
					double dx = b.x - a.x;
					double dy = b.y - a.y;
					double len2 = dx * dx + dy * dy;
					double t = len2 > 0.0 ? ((local.x - a.x) * dx + (local.y - a.y) * dy) / len2 : 0.0;
					t = Math.Max(0.0, Math.Min(1.0, t));
					double px = a.x + t * dx;
					double py = a.y + t * dy;
					double dist = (local.x - px) * (local.x - px) + (local.y - py) * (local.y - py);
					if (dist < nearestDist)
					{
						nearestDist = dist;
						nearest = new Vector3(px, py, local.z);
					}
				}
			}
			return nearest ?? local;
		}
	}
}
