/*
 * Declares a tool contract that exposes one Poly3 per geo view map, keyed by that view map.
 */
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyGUI;
using Torvolio.CyVisu;
using Torvolio.CySolid;
using Torvolio.PlugIns.SolarPlants.Flat.Cursors;
using Torvolio.CaltaRa.Elements;
using Torvolio.PlugIns.SolarPlants.PartsList;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
	public interface IChooseAreaHoleTool
	{
		IDictionary<IViewMapGeo, Poly3> ViewMapPolys { get; }
	}
}
