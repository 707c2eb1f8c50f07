/*
 * Rafter beam data for a trimmer at an opening, recording its location, the element the opening
 * belongs to, an existing trimmer joint and a tie piece index (-1 for none). The hole-based
 * constructor derives the element from the hole surface's tag. The other two constructors take the
 * crease and chimney directly and leave the hole unset.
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
	internal class TrimmerInfo : RafterBeamInfo {
		public Torvolio.CaltaRa.Elements.AECElement parentReplacementElement;
		public Torvolio.CyRoof.CyRoofSurface parentReplacementHole;
		public FenviVan.MelvaTix.Elements.Beams.eTrimmerLocation location;
		public FenviVan.MelvaTix.Elements.Beams.BeamTrimmerJoint existTrimmerEle;
		public int tiePieceIndex = -1;
		public TrimmerInfo(FenviVan.MelvaTix.Elements.Beams.eTrimmerLocation location, Torvolio.CyRoof.CyRoofSurface hole) {
			this.location = location;
			this.parentReplacementHole = hole;
			// The hole must be a Poly3W or the cast throws. A ChimneyReplacementTag yields its
			// chimney, any other tag is kept only when it is an AECElement, and otherwise the
			// element is null.
			if (((Torvolio.CyRoof.Poly3W)hole).Tag is FenviVan.MelvaTix.IxreTia.ChimneyReplacementTag) {
				this.parentReplacementElement = ((FenviVan.MelvaTix.IxreTia.ChimneyReplacementTag)((Torvolio.CyRoof.Poly3W)hole).Tag).chimney;
			}
			else {
				this.parentReplacementElement = ((Torvolio.CyRoof.Poly3W)hole).Tag as Torvolio.CaltaRa.Elements.AECElement;
			}
		}

		public TrimmerInfo(FenviVan.MelvaTix.Elements.Beams.eTrimmerLocation location, FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease crease, Torvolio.CaltaRa.Elements.BaseChimney cm) {
			this.location = location;
			// parentSurface and parentReplacementHole stay null on this route.
			this.parentCrease = crease;
			this.parentReplacementElement = cm;
		}

		public TrimmerInfo(FenviVan.MelvaTix.Elements.Beams.eTrimmerLocation location, FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease crease, Torvolio.CaltaRa.Elements.BaseChimney cm,
			FenviVan.MelvaTix.Elements.Beams.BeamTrimmerJoint exTJ, int tiePieceIndex) {
			this.location = location;
			this.parentCrease = crease;
			this.parentReplacementElement = cm;
			this.existTrimmerEle = exTJ;
			this.tiePieceIndex = tiePieceIndex;
		}
		/// <summary>
		/// Gives parentReplacementElement, which is null when a hole's tag was neither kind.
		/// </summary>
		public Torvolio.CaltaRa.Elements.AECElement ParentAECElement
		{
			get
			{
				try
				{
					return this.parentReplacementElement;
				}
				catch
				{
					return null;
				}
			}
		}
	}
}
