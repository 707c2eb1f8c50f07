using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The reference grid of a document (kept in its internal foil): a rectangular grid of points
	/// through the origin with the spacing <see cref="StepX"/> by <see cref="StepY"/>, shown in the
	/// 2D views that don't hide it, and snapped to.
	/// </summary>
	[Serializable]
	public class BGridRectangular : BaseObject
	{
		private double stepX;
		private double stepY;

		public BGridRectangular(Document doc, double stepX, double stepY)
			: base(doc)
		{
			this.stepX = stepX;
			this.stepY = stepY;
		}

		public BGridRectangular(BGridRectangular source)
			: base(source)
		{
			this.stepX = source.stepX;
			this.stepY = source.stepY;
		}

		protected BGridRectangular(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.stepX = info.GetDouble("StepX");
			this.stepY = info.GetDouble("StepY");
		}

		/// <summary>The spacing of the grid along x (world units).</summary>
		public double StepX
		{
			get { return this.stepX; }
			set { this.stepX = value; }
		}

		/// <summary>The spacing of the grid along y (world units).</summary>
		public double StepY
		{
			get { return this.stepY; }
			set { this.stepY = value; }
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if (viewMan == null || this.stepX <= 0.0 || this.stepY <= 0.0)
			{
				return;
			}
			Vector2 origin = new Vector2(viewMan.WCtoViewManC(new Vector3(0.0, 0.0, 0.0)));
			V2DGridRectangular grid = new V2DGridRectangular(origin, this.stepX, this.stepY, new MarkerProperties(),
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Snapable);
			viewMan.InsertV2DObject(this, grid);
		}

		/// <summary>
		/// The grid stays where it is.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			return false;
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			return ResourceHelper.GetString("ReferenceGrid");
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("StepX", this.stepX);
			info.AddValue("StepY", this.stepY);
		}
	}
}
