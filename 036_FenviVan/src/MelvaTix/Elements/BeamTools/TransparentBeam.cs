using System.Runtime.Serialization.Formatters.Binary;
using Torvolio.CyCore.Base;
using Torvolio.CyCore.Cursors;
using Torvolio.CyVisu.RenderSys;

using Torvolio.CyCore;
using Torvolio.CyCore.Drawings;
using Torvolio.CyCore.Collections;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.CyVisu.Lights;
using Torvolio.CyVisu.Cameras;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Base;
using Torvolio.CyMath.Controls;
using Torvolio.CyVisu.Cursors;
using Torvolio.CyVisu.Controls.TextCntrl;

namespace FenviVan.MelvaTix.Elements.BeamTools
{
	/// <summary>
	/// Marks a beam drawn transparently by the select cursor; holds only the beam.
	/// </summary>
	public class TransparentBeam
	{
		internal AECNcNodeElement beam;

		//Constructor
		public TransparentBeam(AECNcNodeElement b)
		{
			beam = b;
		}
	}
}
