using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;

namespace Torvolio.CyNcStruct.Solids
{
	/// <summary>
	/// A round bar along x: length LX (extended by ExB before and ExE after), diameter D, made of
	/// Seg segments (default 32), centred on the origin of its node.
	/// </summary>
	[Serializable]
	public class SolidCylinder : NcBaseSolid
	{
		internal SolidCylinder(NcBaseNode parent) : base(parent)
		{
		}

		public SolidCylinder(NcBaseNode parent, string name, string lenX, string diameter, string exBegin, string exEnd)
			: this(parent, name, lenX, diameter, exBegin, exEnd, "32")
		{
		}

		public SolidCylinder(NcBaseNode parent, string name, string lenX, string diameter, string exBegin, string exEnd, string segments) : base(parent)
		{
			Name = name;
			Parameter.SetCapacity(5);
			Parameter.Add(new NcPara("LX", 0.0, lenX));
			Parameter.Add(new NcPara("D", 0.0, diameter));
			Parameter.Add(new NcPara("ExB", 0.0, exBegin));
			Parameter.Add(new NcPara("ExE", 0.0, exEnd));
			Parameter.Add(new NcPara("Seg", 32.0, segments));
		}

		protected SolidCylinder(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public override NcBaseObj Clone(object parentObj)
		{
			SolidCylinder solid = new SolidCylinder(parentObj as NcBaseNode);
			solid.Copy(this);
			return solid;
		}

		/// <summary>
		/// The kernel cylinder stands on z; it is laid along x and centred on LX, with the begin
		/// extension at negative x. False for a (near) zero length or diameter.
		/// </summary>
		public override bool CreateSolid(Matrix34 globMatrix)
		{
			try
			{
				double lenX = Parameter[0].mVal.dVal;
				double diameter = Parameter[1].mVal.dVal;
				double exBegin = Parameter[2].mVal.dVal;
				double exEnd = Parameter[3].mVal.dVal;
				int segments = Math.Max(3, (int)Math.Round(Parameter[4].mVal.dVal));
				double totalLen = lenX + exBegin + exEnd;
				if (Math.Abs(totalLen) < 1e-08 || Math.Abs(diameter) < 1e-08)
				{
					return false;
				}
				CySolid.Solid solid = new CySolid.Solid();
				solid.Cylinder(0.5 * diameter, totalLen, segments, mMatID, mMatID, mMatID);
				// The frame lays the kernel's z axis along x (x goes to y, y to z).
				Matrix34 alongX = new Matrix34(Vector3.unitY, Vector3.unitZ, Vector3.unitX, Vector3.zeroVector);
				Matrix34 matrix = alongX * Matrix34.Translation(-0.5 * lenX - exBegin, 0.0, 0.0) * globMatrix;
				solid.Transform(new Matrix4(matrix));
				mSolid = new SolidObj(globMatrix, this, solid, null);
				return true;
			}
			catch
			{
				return false;
			}
		}
	}
}
