using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CaltaRa.Elements.Roof;

namespace ae
{
	/// <summary>
	/// Two opposite roof sections, and further sections running along one of them, whose rafters
	/// are paired across the ridge.
	/// </summary>
	class SectionPairRafterGroup : RafterGroup
	{
		/// <summary>
		/// Rafters within 1 mm of a pair's plane belong to that pair.
		/// </summary>
		private const double PlaneTolerance = 0.001;

		public System.Collections.ArrayList mExtSections = new System.Collections.ArrayList();

		public SectionPairRafterGroup(RoofSection sec1, RoofSection sec2)
			: base(sec1, sec2)
		{
		}

		/// <summary>
		/// Adds a section whose rafters join the pairing of the two main sections.
		/// </summary>
		public void AddExtSection(RoofSection section)
		{
			mExtSections.Add(section);
		}

		/// <summary>
		/// The rafters of the section and of every extra section whose reference edge runs the
		/// same way (within about 3 degrees).
		/// </summary>
		private void RafterComputeAxisArrayOneSectionEx(RoofSection section, ref RayXYZArray rafterRays)
		{
			RafterComputeAxisArrayOneSection(section, ref rafterRays);
			Vector3 v1 = Vector3.Normalize(section.ReferenceEdge.p2 - section.ReferenceEdge.p1);
			foreach (RoofSection extSection in mExtSections)
			{
				Vector3 v2 = Vector3.Normalize(extSection.ReferenceEdge.p2 - extSection.ReferenceEdge.p1);
				if (Math.Abs(1 - Vector3.DotProduct(v1, v2)) > PerpendicularTolerance)
					continue;
				RafterComputeAxisArrayOneSection(extSection, ref rafterRays);
			}
		}

		/// <summary>
		/// Each rafter of the first side across its reference edge opens a pair, unless it lies
		/// in the plane of an earlier pair, which it then joins; the rafters of the second side in
		/// that plane join the pair as its second side, each in one pair only. The base axis runs
		/// between the feet of the pair's plane on the two reference edges.
		/// </summary>
		public override RafterPairList RafterComputeAxisArray()
		{
			RafterPairList pairs = new RafterPairList();
			RayXYZArray rafterRays1 = new RayXYZArray();
			RayXYZArray rafterRays2 = new RayXYZArray();
			RafterComputeAxisArrayOneSectionEx(mSec1, ref rafterRays1);
			RafterComputeAxisArrayOneSectionEx(mSec2, ref rafterRays2);
			Line3 l1 = mSec1.ReferenceEdge;
			Line3 l2 = mSec2.ReferenceEdge;
			Vector3 l1v = Vector3.Normalize(l1.p2 - l1.p1);
			foreach (RayXYZ ray in rafterRays1.Rays)
			{
				if (!IsAcross(l1v, ray))
					continue;
				RafterPair pair = pairs.Find(ray.Org, PlaneTolerance);
				if (pair != null)
				{
					pair.mRafters1.Add(ray);
					continue;
				}
				pair = new RafterPair(this, ray.Org, l1v);
				pair.mBaseAxis = new RayXYZ(true, l1.PerpendicularPoint(ray.Org), l2.PerpendicularPoint(ray.Org));
				pair.mRafters1.Add(ray);
				pairs.Add(pair);
				Vector3 planePoint = pair.mPlane.Point;
				Vector3 planeNormalEnd = planePoint + pair.mPlane.Normal;
				foreach (RayXYZ ray2 in rafterRays2.Rays)
				{
					if (!IsAcross(l1v, ray2))
						continue;
					if (Math.Abs(Vector3.GetLambdaPlumb(planePoint, planeNormalEnd, ray2.Org)) >= PlaneTolerance)
						continue;
					pair.mRafters2.Add(ray2);
				}
				foreach (RayXYZ ray2 in pair.mRafters2.Rays)
				{
					rafterRays2.Rays.Remove(ray2);
				}
			}
			return pairs;
		}
	}
}
