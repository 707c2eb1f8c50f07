/*
 * A holder for one beam element. The selection tools in this namespace wrap each selected beam in
 * it and pass it to CursorBeamSelect.AddTargetBeam to be drawn as a target.
 */
using System.Runtime.Serialization.Formatters.Binary;
using Torvolio.CyCore.Cursors;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

namespace FenviVan.MelvaTix.Elements.BeamTools
{
	public class TargetBeam
	{
		internal AECNcNodeElement beam;

		//Constructor
		public TargetBeam(AECNcNodeElement b)
		{
			beam = b;
		}
	}
}
