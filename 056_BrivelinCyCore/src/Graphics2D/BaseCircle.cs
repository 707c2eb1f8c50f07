using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A circle of the plan or of a view: the outline of the circle as a polygon, with the line and fill of its Filled2DProperties.
	/// </summary>
	[Serializable]
	public class BaseCircle : BasePoly
	{
		public BaseCircle(Document doc, bool viewSpecific, Circle3 circle, Filled2DProperties properties)
			: base(doc, viewSpecific, Discretize(circle), properties)
		{
		}

		public BaseCircle(BaseCircle source)
			: base(source)
		{
		}

		protected BaseCircle(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		private static Poly3 Discretize(Circle3 circle)
		{
			if (circle == null)
			{
				throw new BaseArgumentNullException("circle");
			}
			return circle.Discretize();
		}

		public override object Clone()
		{
			BaseCircle obj = new BaseCircle(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseCircle(this);
		}
	}
}
