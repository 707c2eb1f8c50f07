using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;

namespace Torvolio.CyNcStruct.Solids
{
	/// <summary>
	/// A box of length LX, width WY and height HZ, centred on the origin of its node.
	/// </summary>
	[Serializable]
	public class SolidBrick : NcBaseSolid
	{
		internal SolidBrick(NcBaseNode parent) : base(parent)
		{
		}

		public SolidBrick(NcBaseNode parent, string name, string lenX, string widthY, string heightZ) : base(parent)
		{
			Name = name;
			Parameter.SetCapacity(3);
			Parameter.Add(new NcPara("LX", 0.0, lenX));
			Parameter.Add(new NcPara("WY", 0.0, widthY));
			Parameter.Add(new NcPara("HZ", 0.0, heightZ));
		}

		protected SolidBrick(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public override NcBaseObj Clone(object parentObj)
		{
			SolidBrick solid = new SolidBrick(parentObj as NcBaseNode);
			solid.Copy(this);
			return solid;
		}

		/// <summary>
		/// False when a size is (near) zero, since such a box has no body.
		/// </summary>
		public override bool CreateSolid(Matrix34 globMatrix)
		{
			try
			{
				double lenX = Parameter[0].mVal.dVal;
				double widthY = Parameter[1].mVal.dVal;
				double heightZ = Parameter[2].mVal.dVal;
				if (Math.Abs(lenX) < 1e-08 || Math.Abs(widthY) < 1e-08 || Math.Abs(heightZ) < 1e-08)
				{
					return false;
				}
				Matrix34 matrix = Matrix34.Translation(-0.5 * lenX, -0.5 * widthY, -0.5 * heightZ) * globMatrix;
				CySolid.Solid solid = new CySolid.Solid();
				solid.Box(new Vector3(lenX, widthY, heightZ), mMatID, mMatID, mMatID);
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
