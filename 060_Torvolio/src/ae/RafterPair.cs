using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CaltaRa.Elements.Roof;

namespace ae
{
	/// <summary>
	/// The rafters of two opposite roof sections that stand in one plane across the ridge, with
	/// the horizontal base axis between the two sections' reference edges. Collar beams are laid
	/// along that axis between the pair's rafters.
	/// </summary>
	class RafterPair
	{
		public RafterGroup mParent;
		public PlanePN mPlane;
		public Vector3 mPlaneDir;
		public RayXYZ mBaseAxis;
		public RayXYZArray mRafters1 = new RayXYZArray();
		public RayXYZArray mRafters2 = new RayXYZArray();

		public RafterPair(RafterGroup parent, Vector3 planePoint, Vector3 planeDir)
		{
			mParent = parent;
			mPlaneDir = planeDir;
			mPlane = new PlanePN(planePoint, planeDir);
		}

		/// <summary>
		/// The plane through the first rafter whose height range holds the range from botHeight
		/// to topHeight; it contains the rafter and the pair's plane direction, its normal points
		/// upward. Null when no rafter reaches that height.
		/// </summary>
		public PlanePN GetPlane(RayXYZArray rafters, double topHeight, double botHeight)
		{
			if (rafters == null)
				return null;
			for (int pos = 0; pos < rafters.Count; pos++)
			{
				RayXYZ ray = rafters.Item(pos);
				double maxZ = Math.Max(ray.Org.z, ray.Org.z + ray.Dir.z);
				double minZ = Math.Min(ray.Org.z, ray.Org.z + ray.Dir.z);
				if (topHeight <= maxZ && botHeight >= minZ)
				{
					Vector3 normal = Vector3.CrossProduct(mPlaneDir, Vector3.Normalize(ray.Dir));
					if (normal.z < -0.0001)
					{
						normal *= -1;
					}
					return new PlanePN(ray.Org, normal, ray.Tag);
				}
			}
			return null;
		}

		/// <summary>
		/// The plane of the first or second section where no rafter gives one: the creases are
		/// searched from last to first, a verge crease or the section without a fitting crease
		/// gives the vertical plane on the section's reference edge, a crease lying under botHeight
		/// gives the plane of its roof surface.
		/// </summary>
		public PlanePN GetPlane(bool first, double topHeight, double botHeight)
		{
			RoofSection section = first ? mParent.mSec1 : mParent.mSec2;
			if (section == null)
				return null;
			RoofCreaseList creases = section.RoofCreases;
			for (int cpos = creases.Count - 1; cpos >= 0; cpos--)
			{
				RoofCrease crease = creases[cpos];
				if (crease.IsVerge)
					break;
				if (botHeight > crease.Height)
				{
					Matrix34 matrix = crease.GetMatrix();
					return new PlanePN(matrix.Origin, matrix.MultNormalNotNormalize(new Vector3(0, 0, 1)));
				}
			}
			Line3 refLine = section.ReferenceEdge;
			Vector3 refDir = refLine.p2 - refLine.p1;
			return new PlanePN(new Vector3(refLine.p1), Vector3.Normalize(new Vector3(-refDir.y, refDir.x, 0)));
		}
	}
}
