using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using FenviVan.MelvaTix.IxreTia;

namespace ab
{
	/// <summary>
	/// A roof section without an opposite section: each of its rafters standing across the
	/// reference edge makes a crease piece of its own, with no rafters on the second side.
	/// </summary>
	internal class SingleSectionPair : SectionPair
	{
		public SingleSectionPair(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection sec) : base(sec, null)
		{
		}

		public override CreasePieceArray CreateRafterPairs()
		{
			var pairs = new CreasePieceArray();
			var rafterRays = new RayXYZArray();
			RafterComputeAxisArrayOneSection(mSec1, ref rafterRays);
			Line3 l1 = mSec1.SectionProperties.Data.ReferenceEdge;
			Vector3 l1v = Vector3.Normalize(l1.p2 - l1.p1);
			foreach (RayXYZ r in rafterRays.Rays)
			{
				// Same 0.0017 tolerance on the cosine as the two-section pairing.
				if (Util.Abs(l1v.DotProduct(Vector3.Normalize(r.Dir))) > 0.0017)
					continue;
				var rp = new CreasePiece(this, r.Org, l1v);
				rp.mBaseAxis = new RayXYZ(r);
				rp.mRafters1.Add(r);
				pairs.Add(rp);
			}
			return pairs;
		}
	}
}
