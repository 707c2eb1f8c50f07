/*
 * Groups the data about one purlin: its kind as one of the three TYP_ constants, a matrix, the
 * template purlin, the crease, and optional jointed axes and host element. The copy constructor
 * passes the matrix through its Clone method and shares the template, crease, jointed axes and
 * host references. AxisMatrix and tag are not carried over, because the chained constructor passes
 * null for the axis matrix.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CyRoof;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyGUI;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.IxreTia.SectionPair;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyMath.Geo2D;

namespace ab {
	internal class PurlinInfo {
		public const int TYP_InfPurlin = 1;
		public const int TYP_Purlin = 2;
		public const int TYP_RdgePurlin = 3;
		public int typ;
		public int item;
		public Matrix34 matrix;
		public Torvolio.CaltaRa.Elements.Roof.TemplatePurlin purlin;
		public BaseRoofCrease crease;
		public bool IsInsideSurface;
		public Torvolio.CyMath.Matrix34 AxisMatrix { get; private set; }
		public object tag;
		public RayXYZ jointedAxisBegin;
		public RayXYZ jointedAxisEnd;
		public FenviVan.MelvaTix.Elements.Beams.AECNcNodeElement nodeElementRef;	//Parent host element for join/in case of joint purlins
		public PurlinInfo(int typ, Matrix34 m, TemplatePurlin t, BaseRoofCrease cr, Matrix34 axisMatrix = null) {
			this.typ = typ;
			this.matrix = m;
			this.purlin = t;
			this.crease = cr;
			this.AxisMatrix = axisMatrix;
		}

		/// <summary>
		/// Leaves AxisMatrix null.
		/// </summary>
		public PurlinInfo(int typ, Matrix34 m, TemplatePurlin t, BaseRoofCrease cr, int item) :
			this(typ, m, t, cr, null) {
			this.item = item;
		}

		public PurlinInfo(PurlinInfo purlinInfo) :
			this(purlinInfo.typ, purlinInfo.matrix.Clone() as Torvolio.CyMath.Matrix34, purlinInfo.purlin, purlinInfo.crease, purlinInfo.item) {
			this.IsInsideSurface = purlinInfo.IsInsideSurface;
			this.jointedAxisBegin = purlinInfo.jointedAxisBegin;
			this.jointedAxisEnd = purlinInfo.jointedAxisEnd;
			this.nodeElementRef = purlinInfo.nodeElementRef;
		}
	}
}
