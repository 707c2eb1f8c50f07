/*
 * Tracks one tie piece built from a template: its pair of clipping planes, an optional neighbour,
 * the created beam, a template index (-1 when unset) and whether the rafter and purlin drills have
 * been placed.
 */
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyVisu;
using Torvolio.CyGUI;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyNcStruct;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyRoof;
using FenviVan.MelvaTix.IxreTia.SectionPair;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.IxreTia;

namespace ab {
	internal class TiePieceInfo {
		public FenviVan.MelvaTix.IxreTia.TiePiece tiePieceTemplate;
		public FenviVan.MelvaTix.IxreTia.ClipPlanePair cutInfo;
		public TiePieceInfo neighBour;
		public FenviVan.MelvaTix.Elements.Beams.BeamTiePiece parentTiePice;
		public int TemplateIndex = -1;
		public bool drillRafterPlaced;
		public bool drillPurlinsPlaced;
		public TiePieceInfo(FenviVan.MelvaTix.IxreTia.TiePiece template, Torvolio.CyMath.PlanePN plane1, Torvolio.CyMath.PlanePN plane2) {
			this.tiePieceTemplate = template;
			this.cutInfo = new FenviVan.MelvaTix.IxreTia.ClipPlanePair(plane1, plane2);
		}
		public TiePieceInfo(FenviVan.MelvaTix.IxreTia.TiePiece template, Torvolio.CyMath.PlanePN plane1, Torvolio.CyMath.PlanePN plane2, TiePieceInfo neighBour) {
			this.tiePieceTemplate = template;
			this.neighBour = neighBour;
			this.cutInfo = new FenviVan.MelvaTix.IxreTia.ClipPlanePair(plane1, plane2);
		}

		public TiePieceInfo CloneSpecial() {
			// Only the two planes go through Clone; the template and neighbour are shared.
			// parentTiePice, TemplateIndex and both drill flags return to their initial values,
			// and the clip objects of cutInfo are not carried over.
			var p1 = this.cutInfo.mPlane1.Clone() as Torvolio.CyMath.PlanePN;
			var p2 = this.cutInfo.mPlane2.Clone() as Torvolio.CyMath.PlanePN;
			var tp = new TiePieceInfo(this.tiePieceTemplate, p1, p2, this.neighBour);
			return tp;
		}

		public bool IsClipped {
			get {
				if (cutInfo != null) {
					// Clipped means either plane of the pair has a clip object assigned.
					if (cutInfo.mClippObj1 != null || cutInfo.mClippObj2 != null) {
						return true;
					}
				}
				return false;
			}
		}
	}
}
