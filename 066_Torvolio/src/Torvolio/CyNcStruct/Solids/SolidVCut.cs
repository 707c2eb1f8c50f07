/*
 * A parametric V-cut solid with seven parameters stored in the order LX, WY, HZ, AnL, PiL, AnR,
 * PiR. BuildSolid reads them by index, so that order must not change. Two planes through the
 * origin, with normals dirLeft and dirRight built from the angles, form the cut faces; their line
 * of intersection is the V edge. A five-sided profile is made at the top (z = HZ/2, points 0–4)
 * and the bottom (z = −HZ/2, points 5–9) and closed into a prism with a back face at x = −LX.
 * CreateSolid wraps the built solid in a SolidObj and returns false, leaving mSolid unchanged,
 * when building fails.
 */
using System;

namespace Torvolio.CyNcStruct.Solids
{
	[Serializable]
	public class SolidVCut : NcBaseSolid
	{
		internal SolidVCut (NcBaseNode parent) : base (parent)
		{
		}

		public SolidVCut (NcBaseNode parent, string name, string lenX, string widthY, string heightZ, string angleL, string pitchL, string angleR, string pitchR) : base (parent)
		{
			mName = name;
			mParameter.SetCapacity (7);
			mParameter.Add (new NcPara ("LX", 0.0, lenX));
			mParameter.Add (new NcPara ("WY", 0.0, widthY));
			mParameter.Add (new NcPara ("HZ", 0.0, heightZ));
			mParameter.Add (new NcPara ("AnL", 0.0, angleL));
			mParameter.Add (new NcPara ("PiL", 0.0, pitchL));
			mParameter.Add (new NcPara ("AnR", 0.0, angleR));
			mParameter.Add (new NcPara ("PiR", 0.0, pitchR));
		}

		protected SolidVCut (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base (info, context)
		{
		}

		public override NcBaseObj Clone (object parentObj)
		{
			SolidVCut solid = new SolidVCut (parentObj as NcBaseNode);
			solid.Copy (this);
			return solid;
		}

		internal CySolid.Solid BuildSolid (Torvolio.CyMath.Matrix34 matrix)
		{
			try {
				// Indices 0–6 follow the Add order in the public constructor.
				double lenX = Parameter [0].mVal.dVal;
				double widthY = Parameter [1].mVal.dVal;
				double heightZ = Parameter [2].mVal.dVal;
				// A zero length, width or height gives null, which CreateSolid reports as false.
				if (Torvolio.CyMath.Util.Abs (lenX) < 1E-08) {
					return null;
				}
				if (Torvolio.CyMath.Util.Abs (widthY) < 1E-08) {
					return null;
				}
				if (Torvolio.CyMath.Util.Abs (heightZ) < 1E-08) {
					return null;
				}
				// Angles and pitches are given in degrees and converted to radians.
				double degToRad = Math.PI / 180.0;
				double angleLeft = Parameter [3].mVal.dVal * degToRad;
				double pitchLeft = Parameter [4].mVal.dVal * degToRad;
				double angleRight = Parameter [5].mVal.dVal * degToRad;
				double pitchRight = Parameter [6].mVal.dVal * degToRad;
				Torvolio.CyMath.Vector3 origin = new Torvolio.CyMath.Vector3 ();
				// dirLeft starts along +Y and dirRight along −Y. The pitches rotate them about Z
				// with opposite signs, so equal values give mirror-image cuts; the results are
				// used as plane normals through the origin.
				Torvolio.CyMath.Vector3 dirLeft = new Torvolio.CyMath.Vector3 (0.0, 1.0, 0.0);
				Torvolio.CyMath.Vector3 dirRight = new Torvolio.CyMath.Vector3 (0.0, -1.0, 0.0);
				dirLeft = (Torvolio.CyMath.Matrix34.RotationZ (pitchLeft) * Torvolio.CyMath.Matrix34.RotationY (0.0, 1.0) * Torvolio.CyMath.Matrix34.RotationY (-angleLeft)).MultPoint (dirLeft);
				dirRight = (Torvolio.CyMath.Matrix34.RotationZ (-pitchRight) * Torvolio.CyMath.Matrix34.RotationY (0.0, 1.0) * Torvolio.CyMath.Matrix34.RotationY (-angleRight)).MultPoint (dirRight);
				// cutAxis is perpendicular to both normals, so it lies in both cut planes. The
				// line from origin through cutAxis is the V edge, and points 0 and 5 are where it
				// meets the top and bottom planes.
				Torvolio.CyMath.Vector3 cutAxis = Torvolio.CyMath.Vector3.CrossProduct (dirRight, dirLeft);
				Torvolio.CyMath.Vector3 [] points = new Torvolio.CyMath.Vector3 [10];
				if (!Torvolio.CyMath.Vector3.IntersectionLinePlane (origin, cutAxis, new Torvolio.CyMath.Vector3 (0.0, 0.0, 0.5 * heightZ), new Torvolio.CyMath.Vector3 (0.0, 0.0, 1.0), ref points [0])) {
					return null;
				}
				if (!Torvolio.CyMath.Vector3.IntersectionLinePlane (origin, cutAxis, new Torvolio.CyMath.Vector3 (0.0, 0.0, -0.5 * heightZ), new Torvolio.CyMath.Vector3 (0.0, 0.0, 1.0), ref points [5])) {
					return null;
				}
				double halfWidth = 0.5 * widthY;
				double halfHeight = 0.5 * heightZ;
				// Widens the half width so the V edge points sit at least 0.5 inside the side
				// faces. Example: WY 10 gives 5, but if points[0].y is 6 it becomes 6.5.
				halfWidth = Torvolio.CyMath.Util.Max (Torvolio.CyMath.Util.Abs (points [0].y) + 0.5, halfWidth);
				halfWidth = Torvolio.CyMath.Util.Max (Torvolio.CyMath.Util.Abs (points [5].y) + 0.5, halfWidth);
				// Points 1 and 6 are where the top and bottom +Y edges (lines along x) meet the
				// left cut plane; points 4 and 9 are where the −Y edges meet the right plane.
				if (!Torvolio.CyMath.Vector3.IntersectionLinePlane (new Torvolio.CyMath.Vector3 (0.0, halfWidth, halfHeight), new Torvolio.CyMath.Vector3 (10.0, halfWidth, halfHeight), origin, dirLeft, ref points [1])) {
					return null;
				}
				if (!Torvolio.CyMath.Vector3.IntersectionLinePlane (new Torvolio.CyMath.Vector3 (0.0, halfWidth, -halfHeight), new Torvolio.CyMath.Vector3 (10.0, halfWidth, -halfHeight), origin, dirLeft, ref points [6])) {
					return null;
				}
				if (!Torvolio.CyMath.Vector3.IntersectionLinePlane (new Torvolio.CyMath.Vector3 (0.0, -halfWidth, halfHeight), new Torvolio.CyMath.Vector3 (10.0, -halfWidth, halfHeight), origin, dirRight, ref points [4])) {
					return null;
				}
				if (!Torvolio.CyMath.Vector3.IntersectionLinePlane (new Torvolio.CyMath.Vector3 (0.0, -halfWidth, -halfHeight), new Torvolio.CyMath.Vector3 (10.0, -halfWidth, -halfHeight), origin, dirRight, ref points [9])) {
					return null;
				}
				// The back face sits at −LX unless a cut point lies further back, in which case it
				// moves 0.1 beyond that point, so no cut point lies behind the back face.
				double minX = 1E+30;
				minX = Torvolio.CyMath.Util.Min (minX, points [0].x);
				minX = Torvolio.CyMath.Util.Min (minX, points [5].x);
				minX = Torvolio.CyMath.Util.Min (minX, points [1].x);
				minX = Torvolio.CyMath.Util.Min (minX, points [9].x);
				minX = Torvolio.CyMath.Util.Min (minX, points [4].x);
				minX = Torvolio.CyMath.Util.Min (minX, points [6].x);
				double backX = -lenX;
				if (minX < backX) {
					backX = minX - 0.1;
				}
				// Top point k and bottom point k+5 are always the same corner, which the side-face
				// loop relies on.
				points [2] = new Torvolio.CyMath.Vector3 (backX, halfWidth, halfHeight);
				points [3] = new Torvolio.CyMath.Vector3 (backX, -halfWidth, halfHeight);
				points [8] = new Torvolio.CyMath.Vector3 (backX, -halfWidth, -halfHeight);
				points [7] = new Torvolio.CyMath.Vector3 (backX, halfWidth, -halfHeight);
				Torvolio.CySolid.Solid solid = new Torvolio.CySolid.Solid ();
				Torvolio.CyMath.Collections.Poly3List polys = new Torvolio.CyMath.Collections.Poly3List ();
				Torvolio.CyMath.Geo3D.Poly3 poly = new Torvolio.CyMath.Geo3D.Poly3 ();
				for (int k = 0; k < 5; k++) {
					poly.Points.Add (points [k]);
				}

				polys.Add (poly);
				poly = new Torvolio.CyMath.Geo3D.Poly3 ();
				// Listing the bottom points in reverse gives the bottom face the opposite winding
				// to the top face.
				for (int k = 4; k >= 0; k--) {
					poly.Points.Add (points [5 + k]);
				}

				polys.Add (poly);
				// Each side quad joins top edge k→next to its bottom counterpart, with next
				// wrapping from 4 back to 0.
				int sideCount = 5;
				for (int k = 0; k < sideCount; k++) {
					poly = new Torvolio.CyMath.Geo3D.Poly3 ();
					int next = k + 1;
					if (next >= sideCount) {
						next = 0;
					}

					poly.Points.Add (points [k]);
					poly.Points.Add (points [k + sideCount]);
					poly.Points.Add (points [next + sideCount]);
					poly.Points.Add (points [next]);
					polys.Add (poly);
				}

				solid.Construct (polys, mMatID);
				// The prism is built in local coordinates and only then moved into place by the
				// given matrix.
				solid.Transform (new Torvolio.CyMath.Matrix4 (matrix));
				return solid;
			} catch (Exception ex) {
				Torvolio.PrilaZo.Logging.Log (this, ex.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
				return null;
			}
		}

		public override bool CreateSolid (Torvolio.CyMath.Matrix34 globMatrix)
		{
			try {
				// Cloned so the SolidObj keeps its own matrix, independent of the caller's.
				Torvolio.CyMath.Matrix34 matrix = (Torvolio.CyMath.Matrix34)globMatrix.Clone ();
				CySolid.Solid solid = BuildSolid (matrix);
				if (solid != null) {
					mSolid = new SolidObj (matrix, this, solid, null);
					return true;
				}

				return false;
			} catch (Exception ex) {
				Torvolio.PrilaZo.Logging.Log (this, ex.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
				return false;
			}
		}
	}
}
