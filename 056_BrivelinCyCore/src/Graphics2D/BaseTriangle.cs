using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A filled 2D triangle (isosceles or equilateral, as <see cref="ToolTriangle"/> made it), kept
	/// as its closed polygon.
	/// </summary>
	[Serializable]
	public class BaseTriangle : BasePoly
	{
		private TriangleType triangleType;

		public BaseTriangle(Document doc, bool viewSpecific, Poly3 triangle, Filled2DProperties properties, TriangleType triangleType)
			: base(doc, viewSpecific, triangle, properties)
		{
			this.triangleType = triangleType;
		}

		public BaseTriangle(BaseTriangle source)
			: base(source)
		{
			this.triangleType = source.triangleType;
		}

		protected BaseTriangle(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.triangleType = (TriangleType)info.GetValue("TriangleType", typeof(TriangleType));
		}

		public TriangleType TriangleType
		{
			get { return this.triangleType; }
		}

		/// <summary>
		/// The triangle as it lies now: base from the first to the second point, apex the third.
		/// </summary>
		public Triangle3 Triangle
		{
			get { return new Triangle3(this.poly); }
		}

		public override object Clone()
		{
			BaseTriangle obj = new BaseTriangle(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseTriangle(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("TriangleType", this.triangleType);
		}
	}
}
