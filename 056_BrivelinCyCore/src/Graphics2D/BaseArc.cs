using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// An arc of the plan or of a view: the open polygon along the arc, with the line (and fill) of its Filled2DProperties.
	/// </summary>
	[Serializable]
	public class BaseArc : BasePoly
	{
		public BaseArc(Document doc, bool viewSpecific, Arc3 arc, Filled2DProperties properties)
			: base(doc, viewSpecific, Discretize(arc), properties)
		{
		}

		public BaseArc(BaseArc source)
			: base(source)
		{
		}

		protected BaseArc(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		private static Poly3 Discretize(Arc3 arc)
		{
			if (arc == null)
			{
				throw new BaseArgumentNullException("arc");
			}
			return arc.Discretize(false);
		}

		public override object Clone()
		{
			BaseArc obj = new BaseArc(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseArc(this);
		}
	}
}
