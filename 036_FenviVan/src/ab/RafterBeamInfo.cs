/*
 * Plain holder of one rafter beam's context: the owning beam, its NC node, a matrix with a
 * separately stored inverse, the crease piece reference, the surface and crease it came from, and
 * flags for cuts on hip and valley edges. Nothing here initialises the fields; TrimmerInfo derives
 * from it.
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
	internal class RafterBeamInfo {
		public FenviVan.MelvaTix.Elements.Beams.BeamRafter parentBeam;
		public Torvolio.CyNcStruct.NcNode ncNode;
		public Torvolio.CyMath.Matrix34 beamMatInv;
		public Torvolio.CyMath.Matrix34 beamMat;
		public FenviVan.MelvaTix.IxreTia.CreasePieceRef axisEdgeRefs;
		public Torvolio.CyRoof.CyRoofSurface parentSurface;
		public FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease parentCrease;
		public bool isCutedOnHipEdge;
		public bool isCutedOnValleyEdge;
	}
}
