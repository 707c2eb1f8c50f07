using System;
using Torvolio.CyMath;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CaltaRa.Elements.Roof;

namespace ae
{
	/// <summary>
	/// A roof section without an opposite section: each of its rafters makes a pair of its own,
	/// with no rafters on the second side.
	/// </summary>
	class SectionRafterGroup : RafterGroup
	{
		public SectionRafterGroup(RoofSection section)
			: base(section, null)
		{
		}

		public override RafterPairList RafterComputeAxisArray()
		{
			RafterPairList pairs = new RafterPairList();
			RayXYZArray rafterRays = new RayXYZArray();
			RafterComputeAxisArrayOneSection(mSec1, ref rafterRays);
			Vector3 edgeDir = Vector3.Normalize(mSec1.ReferenceEdge.p2 - mSec1.ReferenceEdge.p1);
			foreach (RayXYZ ray in rafterRays.Rays)
			{
				if (!IsAcross(edgeDir, ray))
					continue;
				RafterPair pair = new RafterPair(this, ray.Org, edgeDir);
				pair.mBaseAxis = new RayXYZ(ray);
				pair.mRafters1.Add(ray);
				pairs.Add(pair);
			}
			return pairs;
		}
	}
}
