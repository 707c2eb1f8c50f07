/*
 * Declares an area tool contract: CreatePolygon builds a Poly3 from a point, alongside a settable
 * Distance and read-only SolarAreaProperties. It repeats the signature of IPolyAreaTool but does
 * not derive from it.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Flat.Tools;
using Torvolio.CyGUI;
using Torvolio.CyVisu;
using Torvolio.CySolid;
using Torvolio.PlugIns.SolarPlants.Flat.Cursors;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.PlugIns.SolarPlants.Plants;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
	public interface IPolyAreaToolExtended
	{
		Poly3 CreatePolygon(Vector3 point);

		double Distance {	get;	set;}

		SolarAreaProperties AreaProps {	get;	}
	}
}
