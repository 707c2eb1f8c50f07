using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// An ellipse of the plan or of a view: the outline of the ellipse as a polygon, with the line and fill of its Filled2DProperties.
	/// </summary>
	[Serializable]
	public class BaseEllipse : BasePoly
	{
		public BaseEllipse(Document doc, bool viewSpecific, Ellipse3 ellipse, Filled2DProperties properties)
			: base(doc, viewSpecific, Discretize(ellipse), properties)
		{
		}

		public BaseEllipse(BaseEllipse source)
			: base(source)
		{
		}

		protected BaseEllipse(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		private static Poly3 Discretize(Ellipse3 ellipse)
		{
			if (ellipse == null)
			{
				throw new BaseArgumentNullException("ellipse");
			}
			return ellipse.Discretize();
		}

		public override object Clone()
		{
			BaseEllipse obj = new BaseEllipse(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseEllipse(this);
		}
	}
}
