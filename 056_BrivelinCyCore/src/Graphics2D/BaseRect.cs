using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A rectangle of the plan or of a view, given by its four corners, with the line and fill of
	/// its Filled2DProperties.
	/// </summary>
	[Serializable]
	public class BaseRect : BasePoly
	{
		public BaseRect(Document doc, bool viewSpecific, Vector3 p1, Vector3 p2, Vector3 p3, Vector3 p4, Filled2DProperties properties)
			: base(doc, viewSpecific, Corners(p1, p2, p3, p4), properties)
		{
		}

		public BaseRect(BaseRect source)
			: base(source)
		{
		}

		protected BaseRect(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// The closed polygon of the four corners.
		/// </summary>
		internal static Poly3 Corners(Vector3 p1, Vector3 p2, Vector3 p3, Vector3 p4)
		{
			if (p1 == null || p2 == null || p3 == null || p4 == null)
			{
				throw new BaseArgumentNullException("p1..p4");
			}
			Poly3 poly = new Poly3();
			poly.Points.Add(new Vector3(p1));
			poly.Points.Add(new Vector3(p2));
			poly.Points.Add(new Vector3(p3));
			poly.Points.Add(new Vector3(p4));
			poly.Closed = true;
			return poly;
		}

		public override object Clone()
		{
			BaseRect obj = new BaseRect(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseRect(this);
		}
	}
}
