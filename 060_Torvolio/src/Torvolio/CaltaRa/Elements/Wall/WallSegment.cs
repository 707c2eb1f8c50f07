/*
 * A straight piece of one wall side in plan, built on Line2 so it carries its own two points.
 * Besides the geometry it holds its owning side, its next and previous links, a referenced model
 * node, face polygons, a material ID and a paneling thickness. IsInside decides whether the
 * segment faces a room, and GetArea uses that answer to filter the area options before handing the
 * calculation to the owning wall.
 */
namespace Torvolio.CaltaRa.Elements.Wall
{
	using Torvolio.CaltaRa.Collections;
	using Torvolio.CaltaRa.Model;
	using Torvolio.CyCore.Quantities;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.PrilaZo;

	public class WallSegment : Line2, IAreaProvider
	{
		#region Protected member data
		protected WallSide wallSide = null;
		protected WallSegment next = null;
		protected WallSegment previous = null;
		protected bool divided = false;
		protected AECModelNode reference;
		protected WallFacePolyList facePolys;
		protected int matID = 0;
		protected double panelingThickness = 0;
		#endregion

		/// <summary>
		/// Every other constructor chains to this one. A new segment links next and previous to
		/// itself, forming a one-element ring. side.Owner must already be set, because the material
		/// ID is read from the owning wall's lateral material; paneling thickness starts at 0.01.
		/// </summary>
		public WallSegment(
			WallSide side,
			Vector2 p1,
			Vector2 p2)

			:
			base(p1.x, p1.y, p2.x, p2.y)
		{
			wallSide = side;
			next = this;
			previous = this;
			divided = false;
			this.reference = null;
			this.facePolys = new WallFacePolyList();
			this.matID = wallSide.Owner.LateralMatID;
			this.panelingThickness = 0.01;
		}

		public WallSegment(
			WallSide side,
			Vector2 p1,
			Vector2 p2,
			int matID)

			:
			this(side, p1, p2)
		{
			this.matID = matID;
		}

		/// <summary>
		/// Material and paneling thickness are overwritten after the chained constructor has set
		/// the wall's defaults.
		/// </summary>
		public WallSegment(
			WallSide side,
			Vector2 p1,
			Vector2 p2,
			int matID,
			double panelingThickness)

			:
			this(side, p1, p2)
		{
			this.matID = matID;
			this.panelingThickness = panelingThickness;
		}

		public WallSegment(
			WallSide side,
			Vector2 p1,
			Vector2 p2,
			AECModelNode node)

			:
			this(side, p1, p2)
		{
			this.reference = node;
		}

		/// <summary>
		/// Method constructs a WallSegment object.
		/// </summary>
		/// <param name="source">The source WallSegment object.</param>
		public WallSegment(
			WallSegment source)
		{
			if ((Line2)source == null) {
				throw new BaseArgumentNullException("source", "Trying to initialize a 'WallSegment' object using a null reference.");
			}

			// Points and face polygons are copied, while side, neighbour links and reference are
			// shared with the source. Divided is reset to false instead of being copied.
			this.p1 = (Vector2)source.p1.Clone();
			this.p2 = (Vector2)source.p2.Clone();
			this.wallSide = source.wallSide;
			this.next = source.next;
			this.previous = source.previous;
			this.divided = false;
			this.reference = source.reference;
			this.facePolys = source.facePolys.Copy();
			this.matID = source.matID;
			this.panelingThickness = source.PanelingThickness;
		}

		public WallSide WallSide {
			get { return this.wallSide; }
			set { this.wallSide = value; }
		}

		public WallSegment Next {
			get { return this.next;}
			set { this.next = value;}
		}

		public WallSegment Previous {
			get { return this.previous; }
			set { this.previous = value; }
		}

		public bool Divided  {
			get { return this.divided; }
			set { this.divided = value; }
		}

		public AECModelNode Reference {
			get { return this.reference; }
			set { this.reference = value; }
		}

		public bool IsInside {
			get {
				//for the dormer walls , only left side wall is considered to be on the inside and other walls are on the outside
				if (this.wallSide.Owner.IsDormerWall) {
					return (this.wallSide.Location == WallFaceLocation.Left) ? true : false;
				}

				// A segment that references a room counts as inside without any geometric test.
				if (this.reference != null && this.reference is BRoom) {
					return true;
				}

				if (this.wallSide.Owner.ParentStory != null) {
					// The test point sits 0.001 from the midpoint on the right-hand perpendicular
					// of p1→p2. For example, a segment from (0,0) to (2,0) is tested just off
					// (1,0), and it is inside if any room contour of the story contains that
					// point.
					Vector2 segNormal = this.p2.SubtractNormalized(this.p1).PerpendicularedRight();
					Vector2 segMidPt = Vector2.MidPoint(this.p1, this.p2).AddedToPoint(0.001, segNormal);
					for (int i = 0; i < this.wallSide.Owner.ParentStory.Rooms.Count; i++) {
						if (((BRoom)this.wallSide.Owner.ParentStory.Rooms[i]).Contour.IsPointInside(segMidPt, true, true)) {
							return true;
						}
					}
				}
				// The result is false when there is no parent story or when no room contains the
				// test point.
				return false;
			}
		}

		public WallFacePolyList FacePolys {
			get { return this.facePolys; }
			set { this.facePolys = value; }
		}

		public int MatID {
			get { return this.matID; }
			set { this.matID = value; }
		}

		public double PanelingThickness {
			get { return this.panelingThickness; }
			set { this.panelingThickness = value; }
		}

		public object Clone()
		{
			return new WallSegment(this);
		}

		public double GetArea(
			params object[] options)
		{
			bool isGross = false;
			bool isExterior = false;
			// Options are used only when exactly two are given: the first is the gross flag, the
			// second the exterior flag. The exterior flag is kept only for inside segments, so
			// outside ones always pass false.
			if ((options != null) && (options.GetLength(0) == 2)) {
				isGross = (bool)options.GetValue(0);
				if (this.IsInside) {
					isExterior = (bool)options.GetValue(1);
				}
			}

			return this.wallSide.Owner.GetWallSegmentArea(this, isGross, isExterior);
		}

		public AreaResult GetAreaResult(
			params object[] options)
		{
			return null;
		}
	} // Torvolio.CyAEC.Elements.Wall.WallSegment
} // Torvolio.CyAEC.Elements.Wall
