using System;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.IxreTia;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.BusinessEntities;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Nodes;
using Torvolio.CyNcStruct.Tools;
using Torvolio.CyNcStruct.Tools.Jointers;
using Torvolio.CyNcStruct.Tools.Jointers.NodePathMaker;
using Torvolio.PrilaZo;
namespace FenviVan.MelvaTix.IxreTia {
	/// <summary>Calcula automáticamente los enlaces de un  
	/// casón estructural de cubierta.</summary>
	public partial class RoofStaticalStructure {
		#region Enlaces rígidos en aristas y limas.
		internal BaseObjectCollList CollectGeometricalNodes() {
			BaseObjectCollList list=new BaseObjectCollList();
			// Se sacan todos los nodos C.N.C.
			BaseObjectCollList childs=roof.FindChildren(null,true);
			// The search is recursive, so joints nested at any depth under the roof are included.
			foreach (BaseObject child in childs) {
				// Se mira si este nodo es un enlace entre componentes.
				if (child is AECNcNodeElement) {
					AECNcNodeElement node=child as AECNcNodeElement;
					NcNode nodeBough=node.Bough;
					// Only geometric manual joints not flagged as removed from C.N.C. are
					// collected.
					if (node.IsManuel(ComponentManuelFlags.geometrical)
						&& !node.IsManuel(ComponentManuelFlags.removed_CNC)
						&& iq(nodeBough,null)) {
						list.Add(node);
					}
				}
			}
			return list;
		}
		#endregion
		#region Métodos públicos.
		/// <summary>Coloca automáticamente los enlaces de un 
		/// casón estructural de cubierta.</summary>
		/// <returns>Indica si se han colocado los enlaces o no.</returns>
		public bool PlaceCncJointsAutomatic() {
			try {
				// A fresh list per run, so elements gathered by an earlier run are not rebuilt
				// again.
				constuctAgainList=new BaseObjectCollList();
				BaseObjectCollList purlinList;
				// Se sacan todos los nodos C.N.C. que ya existen (por ejemplo 
				// los que de colocan por modificadores manuales en los elementos
				// componentes) y se reconstruyen.
				foreach (BaseObject child in CollectGeometricalNodes()) {
					BConstructionalElement constructChild=
						(BConstructionalElement)(AECElement)child;
					constructChild.ConstructSolidGeometry();
				}
				purlinList=roof.FindChildren(typeof(BeamPurlin),true);
				// The three purlin passes run in this fixed order, each over the same purlin list;
				// the order is kept as shown.
				iQ(purlinList);
				ir(purlinList);
				iT(purlinList);
				// Se reconstruyen los elementos afectados.
				foreach (BaseObject ctsEl in constuctAgainList) {
					BConstructionalElement element=(BConstructionalElement)(AECElement)ctsEl;
					element.ConstructSolidGeometry();
				}
				return true;
			} catch (Exception ex) {
				Logging.Log(this,ex);
				return false;
			}
		}
		#endregion
	}
}
