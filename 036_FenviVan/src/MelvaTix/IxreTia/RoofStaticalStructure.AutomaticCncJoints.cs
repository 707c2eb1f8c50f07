/*
 * Builds solids for the beam elements that depend on the roof, then uses the roof's purlins to cut
 * rafters and place tie and purlin cuts. It then rebuilds each element in constuctAgainList, which
 * is reset at the start. Any exception is logged and the method returns false.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Beams;

namespace FenviVan.MelvaTix.IxreTia
{
	public partial class RoofStaticalStructure
	{
		public bool PlaceCncJointsAutomatic()
		{
			try
			{
				// A new list is used for each run, so the rebuild loop at the end sees only
				// elements added during this call.
				this.constuctAgainList = new BaseObjectCollList();
			
				foreach(IBaseObject roofSection in this.FindBeamNcNodeElementsAtDependentOfRoof())
				{
					// An object that is not an AECElement makes the cast null, and the call then
					// throws into the catch, which returns false.
					AECElement aecElement = roofSection as AECElement;
					aecElement.ConstructSolidGeometry();
				}
				BaseObjectCollList beamPurlins = this.roof.FindChildren(typeof(BeamPurlin), true);
				this.CutRaftersAtPurlins(beamPurlins);
				this.CNCTieBeam_PlaceCncEvent(beamPurlins);
				this.CNCTie_PlacePurlinCuts(beamPurlins);
				foreach(IBaseObject obj in this.constuctAgainList)
				{
					AECElement aecElement = obj as AECElement;
					aecElement.ConstructSolidGeometry();
				}
				return true;
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
				return false;
			}
		}
	}
}
