/*
 * A ray or segment is stored as an origin Org and an unnormalised direction Dir, with End = Org +
 * Dir, so the length of Dir is also the segment length. The projection and intersection helpers
 * measure their parameter lambda along the unit direction, then compare it with Dir.Length to
 * decide whether a point lies on the segment. The exception is GetLambdaInterSection, which works
 * in multiples of Dir. Constructors and transforms carry Tag along untouched. The plane helpers
 * work on PlanePN (a point and a normal) and route through Vector3.IntersectionLinePlane.
 */
using System;
using Torvolio.CyMath;

namespace Torvolio.CyNcStruct.Lib3D
{
	public class RayXYZ
	{
		public Vector3 Org;
		/// <summary>
		/// Dir is not normalised: its length is the segment length used by End and by the range
		/// checks in LineAboutLine and InterSectionTwoLines.
		/// </summary>
		public Vector3 Dir;
		/// <summary>
		/// Tag is passed by reference through Clone, the copy constructors, CopyValuesFrom, the
		/// transforms and Turn180, and no geometry here reads it.
		/// </summary>
		public object Tag;
		public RayXYZ ()
		{
			Org = new Vector3 ();
			Dir = new Vector3 ();
			Tag = null;
		}

		public RayXYZ (double px, double py, double nx, double ny)
		{
			Org = new Vector3 (px, py, 0.0);
			Dir = new Vector3 (nx, ny, 0.0);
			Tag = null;
		}

		public RayXYZ (double px, double py, double pz, double nx, double ny, double nz)
		{
			Org = new Vector3 (px, py, pz);
			Dir = new Vector3 (nx, ny, nz);
			Tag = null;
		}

		public RayXYZ (double px, double py, double pz, double nx, double ny, double nz, object tag)
		{
			Org = new Vector3 (px, py, pz);
			Dir = new Vector3 (nx, ny, nz);
			Tag = tag;
		}

		/// <summary>
		/// Dir runs from pt1 to pt2, so End equals pt2.
		/// </summary>
		public RayXYZ (Vector3 pt1, Vector3 pt2)
		{
			Org = new Vector3 (pt1);
			Dir = pt2 - pt1;
			Tag = null;
		}

		/// <summary>
		/// With withDir set, v2 is an end point (the direction runs from v1 to v2); without it, v2 is
		/// used as the direction itself.
		/// </summary>
		public RayXYZ (bool withDir, Vector3 v1, Vector3 v2)
		{
			if (withDir) {
				Org = new Vector3 (v1);
				Dir = v2 - v1;
			} else {
				Org = new Vector3 (v1);
				Dir = new Vector3 (v2);
			}

			Tag = null;
		}

		public RayXYZ (bool withDir, Vector3 v1, Vector3 v2, object tag)
		{
			if (withDir) {
				Org = new Vector3 (v1);
				Dir = v2 - v1;
			} else {
				Org = new Vector3 (v1);
				Dir = new Vector3 (v2);
			}

			Tag = tag;
		}

		/// <summary>
		/// Org and Dir become new vectors, but Tag is the same object as in r.
		/// </summary>
		public RayXYZ (RayXYZ r)
		{
			Org = new Vector3 (r.Org);
			Dir = new Vector3 (r.Dir);
			Tag = r.Tag;
		}

		/// <summary>
		/// Builds the ray from l.p1 towards l.p2, so End equals p2.
		/// </summary>
		public RayXYZ (CyMath.Geo3D.Line3 l, object tag)
		{
			Org = new Vector3 (l.p1);
			Dir = new Vector3 (l.p2) - new Vector3 (l.p1);
			Tag = tag;
		}

		public object Clone ()
		{
			// Passing false makes the cloned Dir the direction itself, not an end point.
			return new RayXYZ (false, Org.Clone () as Vector3, Dir.Clone () as Vector3, Tag);
		}

		/// <summary>
		/// Writes into the existing Org and Dir vectors rather than replacing them, so anyone
		/// holding those vector references sees the new values.
		/// </summary>
		public void CopyValuesFrom (RayXYZ src)
		{
			Org.CopyValuesFrom (src.Org);
			Dir.CopyValuesFrom (src.Dir);
			Tag = src.Tag;
		}

		/// <summary>
		/// Shifts Org in XY by abst along the direction's right-hand normal (uy, -ux); for example
		/// Dir (1,0,z) with abst 2 moves Org by (0,-2). It returns false and changes nothing when
		/// Dir has almost no XY part; Dir and Org.z stay unchanged.
		/// </summary>
		public bool MoveParallelXY (double abst)
		{
			double dx = Dir.x;
			double dy = Dir.y;
			double len = Util.Sqrt (dx * dx + dy * dy);
			if (len < 1E-08) {
				return false;
			}

			double uy = dy / len;
			double ux = dx / len;
			double offX = abst * uy;
			double offY = abst * -ux;
			Org.x += offX;
			Org.y += offY;
			return true;
		}

		/// <summary>
		/// Drops a perpendicular from P onto the infinite line. pointOnLine says whether the foot
		/// lies within the segment widened by dTol at both ends. Example: Org (0,0,0), Dir
		/// (10,0,0), P (12,3,0), dTol 0.5 gives lambda 12 ≥ 10.5, so pointOnLine is false, OP
		/// (12,0,0) and dis 3. A degenerate Dir returns false and leaves the ref values unchanged.
		/// </summary>
		public static bool GetPlumbPoint (RayXYZ Ray1, Vector3 P, double dTol, ref Vector3 OP, ref double dis, ref bool pointOnLine)
		{
			double len = Ray1.Dir.Length;
			if (len < 1E-08) {
				return false;
			}

			Vector3 unit = Ray1.Dir / len;
			double lambda = Vector3.DotProduct (unit, P - Ray1.Org);
			pointOnLine = lambda > -dTol && lambda < len + dTol;
			OP = Ray1.Org + unit * lambda;
			dis = OP.GetDistanceTo (P);
			return true;
		}

		/// <summary>
		/// Returns the foot of the perpendicular on the infinite line, or null when Dir is near
		/// zero.
		/// </summary>
		public Vector3 GetPlumbPoint (Vector3 Point)
		{
			double len = Dir.Length;
			if (len < 1E-08) {
				return null;
			}

			Vector3 unit = Dir / len;
			double lambda = Vector3.DotProduct (unit, Point - Org);
			return new Vector3 (Org + unit * lambda);
		}

		/// <summary>
		/// Finds the common perpendicular of two lines. normal is perpendicular to both directions,
		/// and the plane through r2 spanned by r2.Dir and normal has normal planeNormal.
		/// Intersecting r1's line with that plane gives foot1, the point on r1 nearest r2, and
		/// projecting foot1 onto r2 gives foot2. The result runs from foot1 to foot2, so its Dir
		/// length is the distance between the lines. The 1E-05 test works on the unnormalised
		/// directions, so short rays are judged parallel sooner.
		/// </summary>
		public static RayXYZ GetPlumbLine (RayXYZ r1, RayXYZ r2)
		{
			Vector3 normal = Vector3.CrossProduct (r1.Dir, r2.Dir);
			if (normal.Length < 1E-05) {
				return null;
			}

			normal.Normalize ();
			Vector3 planeNormal = Vector3.CrossProduct (r2.Dir, normal);
			if (planeNormal.Length < 1E-05) {
				return null;
			}

			planeNormal.Normalize ();
			Vector3 foot1 = Vector3.IntersectionLinePlane (r1.Org, r1.End, r2.Org, planeNormal);
			if (foot1 == null) {
				return null;
			}

			Vector3 foot2 = r2.GetPlumbPoint (foot1);
			if (foot2 == null) {
				return null;
			}

			return new RayXYZ (true, foot1, foot2);
		}

		public static bool LineAboutLine (RayXYZ l1, RayXYZ l2, double dTol)
		{
			double minDist = dTol;
			if (LineAboutLine (l1, l2, dTol, ref minDist)) {
				double lambdaOrg = GetLambdaPlumb (l1, l2.Org);
				double lambdaEnd = GetLambdaPlumb (l1, l2.End);
				double maxLambda = l1.Dir.Length - dTol;
				if (lambdaOrg > maxLambda && lambdaEnd > maxLambda) {
					return false;
				}

				if (lambdaOrg < dTol && lambdaEnd < dTol) {
					return false;
				}

				return true;
			}

			return false;
		}

		/// <summary>
		/// True when both ends of l2 lie within dTol of l1's line and at least one foot falls
		/// inside l1's tolerant span, or the same holds with the roles swapped. minDist gets the
		/// smaller end distance from the test that passed, otherwise dTol. The &amp;&amp; chains
		/// short-circuit, so the second end is only checked if the first passes.
		/// </summary>
		public static bool LineAboutLine (RayXYZ l1, RayXYZ l2, double dTol, ref double minDist)
		{
			minDist = dTol;
			double distOrg = 0.0;
			double distEnd = 0.0;
			bool orgOnLine = false;
			bool endOnLine = false;
			Vector3 plumb = null;
			if (GetPlumbPoint (l1, l2.Org, dTol, ref plumb, ref distOrg, ref orgOnLine) && distOrg < dTol && GetPlumbPoint (l1, l2.End, dTol, ref plumb, ref distEnd, ref endOnLine) && distEnd < dTol && (orgOnLine || endOnLine)) {
				minDist = Util.Min (distOrg, distEnd);
				return true;
			}

			if (GetPlumbPoint (l2, l1.Org, dTol, ref plumb, ref distOrg, ref orgOnLine) && distOrg < dTol && GetPlumbPoint (l2, l1.End, dTol, ref plumb, ref distEnd, ref endOnLine) && distEnd < dTol && (orgOnLine || endOnLine)) {
				minDist = Util.Min (distOrg, distEnd);
				return true;
			}

			return false;
		}

		/// <summary>
		/// Hands the two points Org and End to Vector3.IntersectionLinePlane together with the
		/// plane.
		/// </summary>
		public Vector3 InterSection (PlanePN Plane)
		{
			Vector3 end = Org + Dir;
			return Vector3.IntersectionLinePlane (Org, end, Plane.Point, Plane.Normal);
		}

		/// <summary>
		/// Lambda is in multiples of Dir, so 0 is Org and 1 is End. Example: Org (0,0,0), Dir
		/// (0,0,2) and a plane through (0,0,5) with normal (0,0,1) give 5/2 = 2.5. A near-parallel
		/// ray returns the sentinel 1E+100.
		/// </summary>
		public double GetLambdaInterSection (PlanePN plane)
		{
			Vector3 diff = plane.Point - Org;
			double denom = Vector3.DotProduct (plane.Normal, Dir);
			if (Math.Abs (denom) < 1E-08) {
				return 1E+100;
			}

			return Vector3.DotProduct (plane.Normal, diff) / denom;
		}

		/// <summary>
		/// Signed distance from Org, along the unit direction, to the foot of P. It returns the
		/// sentinel 1E+30 when the normalised direction's squared length is below 1E-10.
		/// </summary>
		public static double GetLambdaPlumb (RayXYZ ray, Vector3 P)
		{
			Vector3 unit = Vector3.Normalize (ray.Dir);
			if (Vector3.DotProduct (unit, unit) < 1E-10) {
				return 1E+30;
			}

			return Vector3.DotProduct (unit, P - ray.Org);
		}
		/// <summary>
		/// Changes the ray in place. Org is mapped as a point; Dir goes through
		/// MultNormalNotNormalize, so it is not rescaled to unit length afterwards.
		/// </summary>
		public void Trans (Matrix34 mat)
		{
			Org.CopyValuesFrom (mat.MultPoint (Org));
			Dir.CopyValuesFrom (mat.MultNormalNotNormalize (Dir));
		}

		/// <summary>
		/// Unlike Trans, builds a new ray and leaves the input unchanged.
		/// </summary>
		public static RayXYZ TransCoordinates (RayXYZ ray, Matrix34 mat)
		{
			return new RayXYZ (false, mat.MultPoint (ray.Org), mat.MultNormalNotNormalize (ray.Dir), ray.Tag);
		}

		public static RayXYZ operator * (RayXYZ r, Matrix34 m)
		{
			// A null ray gives null instead of throwing.
			if (r == null) {
				return null;
			}

			return new RayXYZ (false, m.MultPoint (r.Org), m.MultNormalNotNormalize (r.Dir), r.Tag);
		}

		/// <summary>
		/// Covers the same segment backwards: the new Org is the old End and Dir is negated.
		/// </summary>
		public static RayXYZ Turn180 (RayXYZ Ray)
		{
			return new RayXYZ (false, Ray.Org + Ray.Dir, Ray.Dir * -1.0, Ray.Tag);
		}

		/// <summary>
		/// Closest point on ray1's infinite line to ray2's line, with lambda = ((o2−o1)×d2)·c /
		/// |c|². Example: ray1 from the origin along x and ray2 from (3,−1,0) along y give c =
		/// (0,0,1) and lambda 3, so the result is (3,0,0). Lambda is not clipped, and near-parallel
		/// rays give null.
		/// </summary>
		public static Vector3 InterSectionTwoRays (RayXYZ ray1, RayXYZ ray2)
		{
			Vector3 dir1 = Vector3.Normalize (ray1.Dir);
			Vector3 dir2 = Vector3.Normalize (ray2.Dir);
			Vector3 cross = Vector3.CrossProduct (dir1, dir2);
			double crossSq = Vector3.DotProduct (cross, cross);
			if (crossSq < 1E-10) {
				return null;
			}

			double lambda = Vector3.ScalarTripleProduct (ray2.Org - ray1.Org, dir2, cross) / crossSq;
			return new Vector3 (ray1.Org + dir1 * lambda);
		}

		/// <summary>
		/// Same result, with lambda (a length along ray1 from Org, possibly negative) also returned
		/// to the caller.
		/// </summary>
		public static Vector3 InterSectionTwoRays (RayXYZ ray1, RayXYZ ray2, ref double lambda)
		{
			Vector3 dir1 = Vector3.Normalize (ray1.Dir);
			Vector3 dir2 = Vector3.Normalize (ray2.Dir);
			Vector3 cross = Vector3.CrossProduct (dir1, dir2);
			double crossSq = Vector3.DotProduct (cross, cross);
			if (crossSq < 1E-10) {
				return null;
			}

			Vector3 diff = ray2.Org - ray1.Org;
			lambda = Vector3.ScalarTripleProduct (diff, dir2, cross) / crossSq;
			return new Vector3 (ray1.Org + dir1 * lambda);
		}

		/// <summary>
		/// Rejects lines whose distance (the triple product divided by |c|) exceeds maxDistance. It
		/// then computes lambda2 on ray2 and lambda1 on ray1 in length units. Both must lie
		/// strictly inside their segments, at least 0.0001 after the start and 1E-05 before the
		/// end, so contact at an end point counts as no intersection.
		/// </summary>
		public static Vector3 InterSectionTwoLines (RayXYZ ray1, RayXYZ ray2, double maxDistance)
		{
			Vector3 dir1 = Vector3.Normalize (ray1.Dir);
			Vector3 dir2 = Vector3.Normalize (ray2.Dir);
			Vector3 cross = Vector3.CrossProduct (dir1, dir2);
			double crossSq = Vector3.DotProduct (cross, cross);
			if (crossSq < 1E-12) {
				return null;
			}

			Vector3 diff = ray2.Org - ray1.Org;
			Vector3 diffCross = Vector3.CrossProduct (diff, dir1);
			if (Util.Abs (Vector3.DotProduct (diffCross, dir2) / Util.Sqrt (crossSq)) > maxDistance) {
				return null;
			}

			double lambda2 = Vector3.DotProduct (diffCross, cross) / crossSq;
			if (lambda2 < 0.0001 || lambda2 > ray2.Dir.Length - 1E-05) {
				return null;
			}

			double lambda1 = Vector3.ScalarTripleProduct (diff, dir2, cross) / crossSq;
			if (lambda1 < 0.0001 || lambda1 > ray1.Dir.Length - 1E-05) {
				return null;
			}

			return new Vector3 (ray1.Org + dir1 * lambda1);
		}

		/// <summary>
		/// Same as the overload above, except each segment is widened by onLineTol at both ends, so
		/// contact at an end point is accepted.
		/// </summary>
		public static Vector3 InterSectionTwoLines (RayXYZ ray1, RayXYZ ray2, double maxDistance, double onLineTol)
		{
			Vector3 dir1 = Vector3.Normalize (ray1.Dir);
			Vector3 dir2 = Vector3.Normalize (ray2.Dir);
			Vector3 cross = Vector3.CrossProduct (dir1, dir2);
			double crossSq = Vector3.DotProduct (cross, cross);
			if (crossSq < 1E-12) {
				return null;
			}

			Vector3 diff = ray2.Org - ray1.Org;
			Vector3 diffCross = Vector3.CrossProduct (diff, dir1);
			if (Util.Abs (Vector3.DotProduct (diffCross, dir2) / Util.Sqrt (crossSq)) > maxDistance) {
				return null;
			}

			double lambda2 = Vector3.DotProduct (diffCross, cross) / crossSq;
			if (lambda2 < -onLineTol || lambda2 > ray2.Dir.Length + onLineTol) {
				return null;
			}

			double lambda1 = Vector3.ScalarTripleProduct (diff, dir2, cross) / crossSq;
			if (lambda1 < -onLineTol || lambda1 > ray1.Dir.Length + onLineTol) {
				return null;
			}

			return new Vector3 (ray1.Org + dir1 * lambda1);
		}

		/// <summary>
		/// Takes matrix elements 9–11 as the origin and elements 0–2 times xlen as Dir. The ray is
		/// xlen long only if those three elements form a unit vector.
		/// </summary>
		public static RayXYZ GetXAxis (Matrix34 mat, double xlen)
		{
			return new RayXYZ (mat [9], mat [10], mat [11], xlen * mat [0], xlen * mat [1], xlen * mat [2]);
		}

		/// <summary>
		/// Intersection line of two planes. Dir = n1×n2, normalised. inPlane lies in plane 1 and is
		/// perpendicular to Dir, so the line from pt1.Point along inPlane meets plane 2 at a point
		/// on both planes, which becomes Org. Parallel planes give null.
		/// </summary>
		public static RayXYZ GetInterRay (PlanePN pt1, PlanePN pt2)
		{
			RayXYZ ray = new RayXYZ ();
			ray.Dir = Vector3.CrossProduct (pt1.Normal, pt2.Normal);
			if (ray.Dir.Length < 1E-08) {
				return null;
			}

			ray.Dir.Normalize ();
			Vector3 inPlane = Vector3.CrossProduct (pt1.Normal, ray.Dir);
			inPlane.Normalize ();
			if (inPlane.Length < 1E-08) {
				return null;
			}

			Vector3 target = Vector3.Add (pt1.Point, inPlane);
			ray.Org = Vector3.IntersectionLinePlane (pt1.Point, target, pt2.Point, pt2.Normal);
			if (ray.Org == null) {
				return null;
			}

			return ray;
		}

		/// <summary>
		/// Sends each end point along the plane normal into the plane and joins the two images,
		/// giving the projection of the segment. It returns null if either hit fails.
		/// </summary>
		public static RayXYZ GetRayProjection (PlanePN p, RayXYZ r)
		{
			RayXYZ orgRay = new RayXYZ (false, r.Org, p.Normal);
			RayXYZ endRay = new RayXYZ (false, r.Org + r.Dir, p.Normal);
			Vector3 orgProj = orgRay.InterSection (p);
			Vector3 endProj = endRay.InterSection (p);
			if (orgProj == null || endProj == null) {
				return null;
			}

			return new RayXYZ (orgProj, endProj);
		}

		/// <summary>
		/// Sends the point along the plane normal, giving its projection onto the plane.
		/// </summary>
		public static Vector3 GetPointProjection (PlanePN p, Vector3 point)
		{
			RayXYZ ray = new RayXYZ (false, point, p.Normal);
			return ray.InterSection (p);
		}

		/// <summary>
		/// Setting End keeps Org and changes Dir to value − Org.
		/// </summary>
		public Vector3 End {
			get {
				return Org + Dir;
			}

			set {
				Dir = value - Org;
			}
		}
	}
}
