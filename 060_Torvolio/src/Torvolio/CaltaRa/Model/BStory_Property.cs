/*
 * Finishes reference rebuilding after loading. A storey without a parent joins the building that
 * lists it, or else the first building. A storey without layers gets a default plan-view layer.
 * Each handler unsubscribes itself once it has done its work.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;

namespace Torvolio.CaltaRa.Model
{
	partial class BStory
    {
		void OnFoilReconstructedReferences(object sender, EventArgs e)
		{
			if (this.parent == null)
			{
				BEnvironment environment = AECManager.GetEnvironment(this.objectDocument);
				foreach (BBuilding building in environment.Buildings)
				{
					if (building.Stories.Contains(this))
					{
						this.parent = building;
						break;
					}
				}

				if (this.parent == null && environment.Buildings.Count > 0)
				{
					parent = environment.Buildings[0];
					environment.Buildings[0].Stories.Add(this);
				}

				this.objectFoil.ReconstructedReferences -= OnFoilReconstructedReferences;
			}
		}

		void OnDocumentReconstructedReferences(object sender, EventArgs e)
		{
			if (this.foils != null && this.foils.BaseObjectList.Count == 0)
			{
				CreateDefaultFoil();

				this.currentFoil = (BFoil)this.foils.BaseObjectList[0];

				this.objectDocument.ReconstructedReferences -= OnDocumentReconstructedReferences;
			}
		}

	}
}
