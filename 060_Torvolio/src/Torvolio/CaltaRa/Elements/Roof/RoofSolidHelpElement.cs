/*
 * Holds one roof solid together with the type, layer properties, distance and dormer flag it was
 * built with. TestCreate compares two such records to decide whether a solid must be created
 * again. A null layer-property argument is replaced by a default instance, so TestCreate can read
 * the wall-distance and cladding settings of the first record.
 */
using System;

using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CySolid;
using Torvolio.CyRoof;

namespace Torvolio.CaltaRa.Elements.Roof
{
	public class RoofSolidHelpElement
	{
		public RoofSolidHelpElement(eRoofSolidTyp t, Solid s, CyRoofLayerProperties p, Double d, bool withDor)
		{
			type = t;
			theSolid = s;
			layerProps = p;
			if (layerProps == null)
				layerProps = new CyRoofLayerProperties();
			distance = d;
			withDormers = withDor;
		}

		/// <summary>
		/// Returns true, meaning create anew, when either record is null or when type, dormer flag,
		/// wall-distance flag or cladding layer differ, or the distances differ by more than
		/// 0.0001. For example, distances 1.00000 and 1.00005 count as equal.
		/// </summary>
		public static bool TestCreate(RoofSolidHelpElement test1, RoofSolidHelpElement test2)
		{
			if (test1 == null || test2 == null) return true;
			if (test1.type != test2.type) return true;
			if (!Util.NearEqual(test1.distance, test2.distance, 0.0001)) return true;
			if (test1.withDormers != test2.withDormers) return true;
			if (test2.layerProps != null)
			{
				if (test1.layerProps.withWallDistances != test2.layerProps.withWallDistances) return true;
				if (test1.layerProps.claddingLayer != test2.layerProps.claddingLayer) return true;
			}
			return false;
		}

		public eRoofSolidTyp type = eRoofSolidTyp.Nothing;
		public Solid theSolid;
		public CyRoofLayerProperties layerProps;
		public Double distance;
		public bool withDormers;
		public object Tag;

	}
}
