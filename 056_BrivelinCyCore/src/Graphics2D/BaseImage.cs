using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore.V2D;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A picture placed in the plan or in a view: the fill image of its
	/// <see cref="Image2DProperties"/> drawn into the quadrangle of its four corners (first corner
	/// bottom left, counterclockwise), framed by its line.
	/// </summary>
	[Serializable]
	public class BaseImage : BaseRect
	{
		public BaseImage(Document doc, bool viewSpecific, Vector3 p1, Vector3 p2, Vector3 p3, Vector3 p4, Image2DProperties properties)
			: base(doc, viewSpecific, p1, p2, p3, p4, properties)
		{
		}

		public BaseImage(BaseImage source)
			: base(source)
		{
		}

		protected BaseImage(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public Image2DProperties ImageProps
		{
			get { return this.objectProps.GetTypedObject(typeof(Image2DProperties)) as Image2DProperties; }
		}

		/// <summary>
		/// An image that does not belong to a view is drawn in the top view only.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if (viewMan == null || (!this.IsViewSpecific && !(viewMan is ViewManTopView)))
			{
				return;
			}
			Image2DProperties props = this.ImageProps;
			if (props == null || this.poly.Points.Count < 4)
			{
				return;
			}
			viewMan.InsertImage(this, this.poly.Points[0], this.poly.Points[1], this.poly.Points[2], this.poly.Points[3],
				props.LineProps, props.FillProps,
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable,
				this.DrawingPriority);
		}

		public override object Clone()
		{
			BaseImage obj = new BaseImage(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseImage(this);
		}
	}
}
