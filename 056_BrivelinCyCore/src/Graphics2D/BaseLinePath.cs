using System;
using System.Runtime.Serialization;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A line path of the plan or of a view: the lines between the consecutive points of a
	/// polygon (with the closing line when the polygon is closed), one object with one set of
	/// line properties.
	/// </summary>
	[Serializable]
	public class BaseLinePath : BaseMultiLines
	{
		public BaseLinePath(Document doc, bool viewSpecific, Poly3 path, Line2DProperties properties)
			: base(doc, viewSpecific, Edges(path), properties)
		{
		}

		public BaseLinePath(BaseLinePath source)
			: base(source)
		{
		}

		protected BaseLinePath(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		private static Torvolio.CyMath.Collections.Line3List Edges(Poly3 path)
		{
			if (path == null)
			{
				throw new BaseArgumentNullException("path");
			}
			return path.GetEdges();
		}

		public override object Clone()
		{
			BaseLinePath obj = new BaseLinePath(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseLinePath(this);
		}
	}
}
