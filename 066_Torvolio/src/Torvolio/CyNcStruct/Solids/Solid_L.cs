/*
 * An L-section solid: a box LX+ExB+ExE long, minus a cutter one unit larger in every direction and
 * shifted by the thickness T along y and z, leaving two legs of thickness T. Parameters are stored
 * in the order LX, WY, HZ, ExB, ExE, T, which is not the constructor's argument order, and
 * CreateSolid reads them by those indices. Any exception makes CreateSolid return false without
 * logging.
 */
using System;

namespace Torvolio.CyNcStruct.Solids
{
	[Serializable]
	public class Solid_L : NcBaseSolid
	{
		internal Solid_L (NcBaseNode parent) : base (parent)
		{
		}

		public Solid_L (NcBaseNode parent, string name, string lenX, string widthY, string heightZ, string thickness, string exBegin, string exEnd) : base (parent)
		{
			Name = name;
			Parameter.SetCapacity (5);
			Parameter.Add (new NcPara ("LX", 0.0, lenX));
			Parameter.Add (new NcPara ("WY", 0.0, widthY));
			Parameter.Add (new NcPara ("HZ", 0.0, heightZ));
			Parameter.Add (new NcPara ("ExB", 0.0, exBegin));
			Parameter.Add (new NcPara ("ExE", 0.0, exEnd));
			Parameter.Add (new NcPara ("T", 0.0, thickness));
		}

		protected Solid_L (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base (info, context)
		{
		}

		public override NcBaseObj Clone (object parentObj)
		{
			Solid_L solid = new Solid_L (parentObj as NcBaseNode);
			solid.Copy (this);
			return solid;
		}

		public override bool CreateSolid (Torvolio.CyMath.Matrix34 globMatrix)
		{
			try {
				double exBegin = Parameter [3].mVal.dVal;
				double exEnd = Parameter [4].mVal.dVal;
				double lenX = Parameter [0].mVal.dVal;
				double totalLen = lenX + exBegin + exEnd;
				double widthY = Parameter [1].mVal.dVal;
				double heightZ = Parameter [2].mVal.dVal;
				double thickness = Parameter [5].mVal.dVal;
				// Keeps T above zero so the cutter never shares faces with the box.
				thickness = Torvolio.CyMath.Util.Max (0.0001, thickness);
				// Shifts the box so the LX part is centred on the local origin, with ExB extending
				// before it and ExE after it.
				Torvolio.CyMath.Matrix34 matrix = Torvolio.CyMath.Matrix34.Translation (-0.5 * lenX - exBegin, -0.5 * widthY, -0.5 * heightZ) * globMatrix;
				CySolid.Solid solid = new CySolid.Solid ();
				solid.Box (new Torvolio.CyMath.Vector3 (totalLen, widthY, heightZ), mMatID, mMatID, mMatID);
				CySolid.Solid cutter = new CySolid.Solid ();
				cutter.Box (new Torvolio.CyMath.Vector3 (totalLen + 1.0, widthY + 1.0, heightZ + 1.0), mMatID, mMatID, mMatID);
				// The −0.5 shift in x makes the cutter overhang both ends of the box, so the cut
				// runs through the whole length.
				cutter.Translate (-0.5, thickness, thickness);
				solid.Difference (cutter);
				solid.Transform (new Torvolio.CyMath.Matrix4 (matrix));
				mSolid = new SolidObj (matrix, this, solid, null);
				return true;
			} catch {
				return false;
			}
		}
	}
}
