using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;

namespace Torvolio.CyNcStruct.Solids
{
	/// <summary>
	/// A half-round gutter along x: the lower half of a pipe of outer diameter D and wall
	/// thickness T, open at the top (z = 0 is the rim), length LX extended by ExB before and ExE
	/// after, centred on the origin of its node.
	/// </summary>
	[Serializable]
	public class SolidArcGutter : NcBaseSolid
	{
		private const int Segments = 32;

		internal SolidArcGutter(NcBaseNode parent) : base(parent)
		{
		}

		public SolidArcGutter(NcBaseNode parent, string name, string lenX, string diameter, string thickness, string exBegin, string exEnd) : base(parent)
		{
			Name = name;
			Parameter.SetCapacity(5);
			Parameter.Add(new NcPara("LX", 0.0, lenX));
			Parameter.Add(new NcPara("D", 0.0, diameter));
			Parameter.Add(new NcPara("T", 0.0, thickness));
			Parameter.Add(new NcPara("ExB", 0.0, exBegin));
			Parameter.Add(new NcPara("ExE", 0.0, exEnd));
		}

		protected SolidArcGutter(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public override NcBaseObj Clone(object parentObj)
		{
			SolidArcGutter solid = new SolidArcGutter(parentObj as NcBaseNode);
			solid.Copy(this);
			return solid;
		}

		/// <summary>
		/// False for a (near) zero length or diameter, or a wall at least as thick as the radius.
		/// </summary>
		public override bool CreateSolid(Matrix34 globMatrix)
		{
			try
			{
				double lenX = Parameter[0].mVal.dVal;
				double radius = 0.5 * Parameter[1].mVal.dVal;
				double thickness = Parameter[2].mVal.dVal;
				double exBegin = Parameter[3].mVal.dVal;
				double exEnd = Parameter[4].mVal.dVal;
				double totalLen = lenX + exBegin + exEnd;
				if (Math.Abs(totalLen) < 1e-08 || radius < 1e-08 || thickness <= 0.0 || thickness >= radius)
				{
					return false;
				}
				CySolid.Solid pipe = new CySolid.Solid();
				pipe.Cylinder(radius, totalLen, Segments, mMatID, mMatID, mMatID);
				CySolid.Solid bore = new CySolid.Solid();
				// The bore is longer than the pipe so that it cuts cleanly through both ends.
				bore.Cylinder(radius - thickness, totalLen + 2.0, Segments, mMatID, mMatID, mMatID);
				bore.Translate(0.0, 0.0, -1.0);
				pipe.Difference(bore);
				bore.Dispose();
				CySolid.Solid top = new CySolid.Solid();
				top.Box(new Vector3(2.0 * radius + 2.0, radius + 1.0, totalLen + 2.0), mMatID, mMatID, mMatID);
				top.Translate(-radius - 1.0, 0.0, -1.0);
				pipe.Difference(top);
				top.Dispose();
				// The pipe stands on z with the open side towards +y; the frame lays it along x
				// (z goes to x, y to z), opening upward.
				Matrix34 alongX = new Matrix34(Vector3.unitY, Vector3.unitZ, Vector3.unitX, Vector3.zeroVector);
				Matrix34 matrix = alongX * Matrix34.Translation(-0.5 * lenX - exBegin, 0.0, 0.0) * globMatrix;
				pipe.Transform(new Matrix4(matrix));
				mSolid = new SolidObj(globMatrix, this, pipe, null);
				return true;
			}
			catch
			{
				return false;
			}
		}
	}
}
