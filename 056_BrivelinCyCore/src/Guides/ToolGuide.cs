using System;
using System.Collections.Generic;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Guides
{
	/// <summary>
	/// Draws guides (<see cref="BGuide"/>, <see cref="BGuide3D"/>, <see cref="BGuideEllipse"/>) in
	/// one of the ways of the guide "how" buttons. Once the points of a way are given the guides are
	/// inserted under one undo entry and the tool takes the points of the next one; the chain ways
	/// add a guide with every further point until Enter.
	/// Plan guides are built in the world x/y plane at the height of the first point; the guides of
	/// a line family "GuideRange" end at their points, other families reach as far as the guide
	/// properties say. A guide through a single point has no second point to end at and is endless.
	/// </summary>
	public class ToolGuide : ToolNPoints
	{
		public enum GuideHow
		{
			/// <summary>Through two points.</summary>
			TwoPoints,
			/// <summary>Along x through one point.</summary>
			Horizontal,
			/// <summary>Along y through one point.</summary>
			Vertical,
			/// <summary>Parallel to the line of two points through a third.</summary>
			Parallel,
			/// <summary>Perpendicular to the line of two points through a third.</summary>
			Perpendicular,
			/// <summary>Bisecting the angle at the first point between the second and third.</summary>
			AngleBisector,
			/// <summary>The perpendicular bisector of two points.</summary>
			MidPerpendicular,
			/// <summary>Along x and along y through one point.</summary>
			Cross,
			/// <summary>From each point to the next, until Enter.</summary>
			Chain,
			/// <summary>The four edges of the rectangle of two opposite corners.</summary>
			Rectangle,
			/// <summary>A circle of centre and a point on it.</summary>
			CircleCenterPoint,
			/// <summary>A circle of the two ends of a diameter.</summary>
			CircleDiameter,
			/// <summary>A circle through three points.</summary>
			CircleThreePoints,
			/// <summary>The circle inscribed in the triangle of three points.</summary>
			CircleInscribed,
			/// <summary>Circles round the first point, one through each further point, until Enter.</summary>
			CircleConcentric,
			/// <summary>A circle of centre with the radius of the distance of two further points.</summary>
			CircleCenterDistance,
			/// <summary>An ellipse of centre, end of its first axis and a point giving the second radius.</summary>
			EllipseCenterAxes,
			/// <summary>The ellipse inscribed in the rectangle of two opposite corners.</summary>
			EllipseInRectangle,
			/// <summary>An ellipse of the two ends of its first axis and a point giving the second radius.</summary>
			EllipseAxisEnds,
			/// <summary>A guide in space through two points.</summary>
			Line3DTwoPoints,
			/// <summary>A guide in space along x through one point.</summary>
			Line3DAlongX,
			/// <summary>A guide in space along y through one point.</summary>
			Line3DAlongY,
			/// <summary>A guide in space along z through one point.</summary>
			Line3DAlongZ,
			/// <summary>Parallel to the line of two points through a third, in the plane of the three.</summary>
			Line3DParallel,
			/// <summary>Perpendicular to the line of two points through a third, in the plane of the three.</summary>
			Line3DPerpendicular,
			/// <summary>Along the normal of the plane of three points, through the first.</summary>
			Line3DNormal,
			/// <summary>Bisecting the angle at the first point between the second and third.</summary>
			Line3DAngleBisector,
			/// <summary>The horizontal perpendicular bisector of two points.</summary>
			Line3DMidPerpendicular,
			/// <summary>Along x and along y through one point.</summary>
			Line3DCross,
			/// <summary>Along x, y and z through one point.</summary>
			Line3DAxes,
			/// <summary>From each point to the next in space, until Enter.</summary>
			Line3DChain
		}

		private readonly GuideHow how;
		private readonly string guideFamily;

		public ToolGuide(Document doc, BFoil foil, GuideHow how, string guideFamily)
			: base(doc, foil, ResourceHelper.GetString("Guide"), null, ExclusiveMode.Exclusive, GetNumberOfPoints(how))
		{
			this.how = how;
			this.guideFamily = guideFamily;
			if (IsChain(how))
			{
				this.flags = this.flags | ToolFlags.DoneByEnter;
			}
			// guides in space keep the height of their points
			this.restrictToWorkingPlane = how < GuideHow.Line3DTwoPoints;
			Tool.EnsureVisibiliy(Application.ActiveView, typeof(BGuide));
		}

		public GuideHow How
		{
			get { return this.how; }
		}

		private static bool IsChain(GuideHow how)
		{
			return how == GuideHow.Chain || how == GuideHow.CircleConcentric || how == GuideHow.Line3DChain;
		}

		private static int GetNumberOfPoints(GuideHow how)
		{
			switch (how)
			{
				case GuideHow.Horizontal:
				case GuideHow.Vertical:
				case GuideHow.Cross:
				case GuideHow.Line3DAlongX:
				case GuideHow.Line3DAlongY:
				case GuideHow.Line3DAlongZ:
				case GuideHow.Line3DCross:
				case GuideHow.Line3DAxes:
					return 1;
				case GuideHow.TwoPoints:
				case GuideHow.MidPerpendicular:
				case GuideHow.Rectangle:
				case GuideHow.CircleCenterPoint:
				case GuideHow.CircleDiameter:
				case GuideHow.EllipseInRectangle:
				case GuideHow.Line3DTwoPoints:
				case GuideHow.Line3DMidPerpendicular:
					return 2;
				case GuideHow.Chain:
				case GuideHow.CircleConcentric:
				case GuideHow.Line3DChain:
					return int.MaxValue;
				default:
					return 3;
			}
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			if (IsChain(this.how))
			{
				if (this.points.Count >= 2)
				{
					this.InsertGuides(this.CreateGuides());
				}
				return Result.GoOn;
			}
			if (result == Result.Done)
			{
				this.InsertGuides(this.CreateGuides());
				this.points.Clear();
				this.count = 0;
				result = Result.GoOn;
			}
			return result;
		}

		public override Result Finish(bool aborted)
		{
			this.points.Clear();
			this.count = 0;
			return base.Finish(aborted);
		}

		private void InsertGuides(List<BaseObject> guides)
		{
			if (guides.Count == 0)
			{
				return;
			}
			this.document.DocUndoManager.OpenEntry(UndoManager.UndoType.Inserted, this.undoText);
			try
			{
				foreach (BaseObject guide in guides)
				{
					if (guide.IsViewSpecific)
					{
						this.document.InsertExclusively(guide, this.currentViewMap, Document.UndoMode.CreateItem);
					}
					else
					{
						this.document.Insert(guide, this.foil, Document.UndoMode.CreateItem);
					}
				}
			}
			finally
			{
				this.document.DocUndoManager.CloseEntry();
			}
			this.UpdateAllViews(ViewUpdateReason.InvalidateView);
		}

		private GuideProperties Props
		{
			get
			{
				return (Application.BaseProps != null ? Application.BaseProps.FindBaseProperties(typeof(BGuide), 0) as GuideProperties : null)
					?? new GuideProperties();
			}
		}

		private List<BaseObject> CreateGuides()
		{
			List<BaseObject> guides = new List<BaseObject>();
			GuideProperties props = this.Props;
			bool viewSpecific = this.currentViewMap != null && this.currentViewMap.ViewMan != null && this.currentViewMap.ViewMan.PrefersViewSpecific;
			GuideLineExtensionType extension = this.guideFamily == "GuideRange" ? GuideLineExtensionType.SraightLineTwoPoint : props.ExtensionType;
			int n = this.points.Count;
			Vector3 p0 = new Vector3(this.points[0]);
			Vector3 p1 = n > 1 ? new Vector3(this.points[1]) : null;
			Vector3 p2 = n > 2 ? new Vector3(this.points[2]) : null;
			Vector3 xAxis = new Vector3(1.0, 0.0, 0.0);
			Vector3 yAxis = new Vector3(0.0, 1.0, 0.0);
			Vector3 zAxis = new Vector3(0.0, 0.0, 1.0);
			if (this.how < GuideHow.Line3DTwoPoints)
			{
				// plan guides lie at the height of the first point
				foreach (Vector3 p in new Vector3[] { p1, p2 })
				{
					if (p != null)
					{
						p.z = p0.z;
					}
				}
			}

			switch (this.how)
			{
				case GuideHow.TwoPoints:
					this.AddLine(guides, props, viewSpecific, extension, p0, p1);
					break;
				case GuideHow.Horizontal:
					this.AddLine(guides, props, viewSpecific, GuideLineExtensionType.Infinity, p0, p0 + xAxis);
					break;
				case GuideHow.Vertical:
					this.AddLine(guides, props, viewSpecific, GuideLineExtensionType.Infinity, p0, p0 + yAxis);
					break;
				case GuideHow.Cross:
					this.AddLine(guides, props, viewSpecific, GuideLineExtensionType.Infinity, p0, p0 + xAxis);
					this.AddLine(guides, props, viewSpecific, GuideLineExtensionType.Infinity, p0, p0 + yAxis);
					break;
				case GuideHow.Parallel:
					this.AddLine(guides, props, viewSpecific, extension, p2, p2 + (p1 - p0));
					break;
				case GuideHow.Perpendicular:
				{
					Vector3 foot = new Line3(p0, p1).Project(p2);
					if (foot.NearEqual(p2))
					{
						// the point lies on the line: perpendicular through it, as long as the line
						Vector3 along = p1 - p0;
						foot = p2 + new Vector3(-along.y, along.x, 0.0);
					}
					this.AddLine(guides, props, viewSpecific, extension, p2, foot);
					break;
				}
				case GuideHow.AngleBisector:
				case GuideHow.Line3DAngleBisector:
				{
					Vector3 a = p1 - p0;
					Vector3 b = p2 - p0;
					if (a.Length < Util.Epsilon || b.Length < Util.Epsilon)
					{
						break;
					}
					double length = a.Length;
					Vector3 bisector = a.Normalized() + b.Normalized();
					if (bisector.Length < Util.Epsilon)
					{
						break;
					}
					Vector3 end = p0 + bisector.Normalized() * length;
					if (this.how == GuideHow.AngleBisector)
					{
						this.AddLine(guides, props, viewSpecific, extension, p0, end);
					}
					else
					{
						this.AddLine3D(guides, props, extension, p0, end, this.PlaneOf(p0, p1, p2));
					}
					break;
				}
				case GuideHow.MidPerpendicular:
				case GuideHow.Line3DMidPerpendicular:
				{
					Vector3 mid = p0.MidPoint(p1);
					Vector3 half = (p1 - p0) / 2.0;
					Vector3 normal = new Vector3(-half.y, half.x, 0.0);
					if (this.how == GuideHow.MidPerpendicular)
					{
						this.AddLine(guides, props, viewSpecific, extension, mid - normal, mid + normal);
					}
					else
					{
						this.AddLine3D(guides, props, extension, mid - normal, mid + normal, new Plane(zAxis, mid));
					}
					break;
				}
				case GuideHow.Chain:
					this.AddLine(guides, props, viewSpecific, extension, this.points[n - 2], this.points[n - 1]);
					break;
				case GuideHow.Rectangle:
				{
					Vector3 c1 = new Vector3(p1.x, p0.y, p0.z);
					Vector3 c3 = new Vector3(p0.x, p1.y, p0.z);
					this.AddLine(guides, props, viewSpecific, extension, p0, c1);
					this.AddLine(guides, props, viewSpecific, extension, c1, p1);
					this.AddLine(guides, props, viewSpecific, extension, p1, c3);
					this.AddLine(guides, props, viewSpecific, extension, c3, p0);
					break;
				}
				case GuideHow.CircleCenterPoint:
					this.AddEllipse(guides, props, viewSpecific, p0, Distance2D(p0, p1), Distance2D(p0, p1), 0.0);
					break;
				case GuideHow.CircleDiameter:
					this.AddEllipse(guides, props, viewSpecific, p0.MidPoint(p1), Distance2D(p0, p1) / 2.0, Distance2D(p0, p1) / 2.0, 0.0);
					break;
				case GuideHow.CircleThreePoints:
				{
					Vector2 center = ToolCircle.GetCenterFromThreePoints(new Vector2(p0), new Vector2(p1), new Vector2(p2));
					if (center != null)
					{
						Vector3 c = new Vector3(center, p0.z);
						this.AddEllipse(guides, props, viewSpecific, c, Distance2D(c, p0), Distance2D(c, p0), 0.0);
					}
					break;
				}
				case GuideHow.CircleInscribed:
				{
					double a = Distance2D(p1, p2);
					double b = Distance2D(p2, p0);
					double c = Distance2D(p0, p1);
					double perimeter = a + b + c;
					double area = Math.Abs((p1.x - p0.x) * (p2.y - p0.y) - (p2.x - p0.x) * (p1.y - p0.y)) / 2.0;
					if (perimeter < Util.Epsilon || area < Util.Epsilon)
					{
						break;
					}
					Vector3 center = (p0 * a + p1 * b + p2 * c) / perimeter;
					center.z = p0.z;
					double radius = area / (perimeter / 2.0);
					this.AddEllipse(guides, props, viewSpecific, center, radius, radius, 0.0);
					break;
				}
				case GuideHow.CircleConcentric:
				{
					double radius = Distance2D(p0, this.points[n - 1]);
					this.AddEllipse(guides, props, viewSpecific, p0, radius, radius, 0.0);
					break;
				}
				case GuideHow.CircleCenterDistance:
					this.AddEllipse(guides, props, viewSpecific, p0, Distance2D(p1, p2), Distance2D(p1, p2), 0.0);
					break;
				case GuideHow.EllipseCenterAxes:
					this.AddEllipse(guides, props, viewSpecific, p0, Distance2D(p0, p1), DistanceToLine2D(p2, p0, p1),
						Math.Atan2(p1.y - p0.y, p1.x - p0.x));
					break;
				case GuideHow.EllipseInRectangle:
					this.AddEllipse(guides, props, viewSpecific, p0.MidPoint(p1), Math.Abs(p1.x - p0.x) / 2.0, Math.Abs(p1.y - p0.y) / 2.0, 0.0);
					break;
				case GuideHow.EllipseAxisEnds:
					this.AddEllipse(guides, props, viewSpecific, p0.MidPoint(p1), Distance2D(p0, p1) / 2.0, DistanceToLine2D(p2, p0, p1),
						Math.Atan2(p1.y - p0.y, p1.x - p0.x));
					break;
				case GuideHow.Line3DTwoPoints:
					this.AddLine3D(guides, props, extension, p0, p1, new Plane(zAxis, p0));
					break;
				case GuideHow.Line3DAlongX:
					this.AddLine3D(guides, props, GuideLineExtensionType.Infinity, p0, p0 + xAxis, new Plane(zAxis, p0));
					break;
				case GuideHow.Line3DAlongY:
					this.AddLine3D(guides, props, GuideLineExtensionType.Infinity, p0, p0 + yAxis, new Plane(zAxis, p0));
					break;
				case GuideHow.Line3DAlongZ:
					this.AddLine3D(guides, props, GuideLineExtensionType.Infinity, p0, p0 + zAxis, new Plane(xAxis, p0));
					break;
				case GuideHow.Line3DCross:
				case GuideHow.Line3DAxes:
					this.AddLine3D(guides, props, GuideLineExtensionType.Infinity, p0, p0 + xAxis, new Plane(zAxis, p0));
					this.AddLine3D(guides, props, GuideLineExtensionType.Infinity, p0, p0 + yAxis, new Plane(zAxis, p0));
					if (this.how == GuideHow.Line3DAxes)
					{
						this.AddLine3D(guides, props, GuideLineExtensionType.Infinity, p0, p0 + zAxis, new Plane(xAxis, p0));
					}
					break;
				case GuideHow.Line3DParallel:
					this.AddLine3D(guides, props, extension, p2, p2 + (p1 - p0), this.PlaneOf(p0, p1, p2));
					break;
				case GuideHow.Line3DPerpendicular:
				{
					Vector3 foot = new Line3(p0, p1).Project(p2);
					if (!foot.NearEqual(p2))
					{
						this.AddLine3D(guides, props, extension, p2, foot, this.PlaneOf(p0, p1, p2));
					}
					break;
				}
				case GuideHow.Line3DNormal:
				{
					Plane plane = this.PlaneOf(p0, p1, p2);
					if (plane != null)
					{
						this.AddLine3D(guides, props, GuideLineExtensionType.Infinity, p0, p0 + plane.Normal, new Plane(new Vector3(p1 - p0).Normalized(), p0));
					}
					break;
				}
				case GuideHow.Line3DChain:
					this.AddLine3D(guides, props, extension, this.points[n - 2], this.points[n - 1], new Plane(zAxis, this.points[n - 2]));
					break;
			}
			return guides;
		}

		/// <summary>
		/// The plane of three points; null when they lie on one line.
		/// </summary>
		private Plane PlaneOf(Vector3 p0, Vector3 p1, Vector3 p2)
		{
			Vector3 normal = (p1 - p0).CrossProduct(p2 - p0);
			if (normal.Length < Util.Epsilon)
			{
				return null;
			}
			return new Plane(normal.Normalized(), p0);
		}

		private static double Distance2D(Vector3 a, Vector3 b)
		{
			double dx = b.x - a.x;
			double dy = b.y - a.y;
			return Math.Sqrt(dx * dx + dy * dy);
		}

		private static double DistanceToLine2D(Vector3 p, Vector3 a, Vector3 b)
		{
			double length = Distance2D(a, b);
			if (length < Util.Epsilon)
			{
				return 0.0;
			}
			return Math.Abs((b.x - a.x) * (a.y - p.y) - (a.x - p.x) * (b.y - a.y)) / length;
		}

		private void AddLine(List<BaseObject> guides, GuideProperties props, bool viewSpecific, GuideLineExtensionType extension, Vector3 p1, Vector3 p2)
		{
			if (p1 == null || p2 == null || p1.NearEqual(p2))
			{
				return;
			}
			guides.Add(new BGuide(this.document, viewSpecific, props.GuideType, extension, props.LineType, props, p1, p2));
		}

		private void AddLine3D(List<BaseObject> guides, GuideProperties props, GuideLineExtensionType extension, Vector3 p1, Vector3 p2, Plane plane)
		{
			if (p1 == null || p2 == null || plane == null || p1.NearEqual(p2))
			{
				return;
			}
			guides.Add(new BGuide3D(this.document, extension, props, p1, p2, plane));
		}

		private void AddEllipse(List<BaseObject> guides, GuideProperties props, bool viewSpecific, Vector3 center, double radiusX, double radiusY, double angle)
		{
			if (radiusX < Util.Epsilon || radiusY < Util.Epsilon)
			{
				return;
			}
			guides.Add(new BGuideEllipse(this.document, viewSpecific, props, new Ellipse3(center, radiusX, radiusY, new Vector3(0.0, 0.0, 1.0), angle)));
		}
	}
}
