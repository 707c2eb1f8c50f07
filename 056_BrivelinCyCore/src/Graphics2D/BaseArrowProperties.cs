using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// The properties of a 2D arrow (<see cref="BaseArrow"/>): outline and fill, the width of its
	/// shaft, the width and length of its head, and the points the arrow tool took (start, an
	/// optional bend point and end, in plan coordinates).
	/// </summary>
	[Serializable]
	public class BaseArrowProperties : Filled2DProperties
	{
		private double arrowWidth = 0.1;
		private double widthArrowHead = 0.3;
		private double heightArrowHead = 0.3;
		private Vector2 startPoint;
		private Vector2 anglePoint;
		private Vector2 endPoint;

		public BaseArrowProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType, Filled2DType.Arrow)
		{
		}

		public BaseArrowProperties(BaseArrowProperties source)
			: base(source)
		{
			source.CopyValuesTo(this);
		}

		protected BaseArrowProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.arrowWidth = info.GetDouble("ArrowWidth");
			this.widthArrowHead = info.GetDouble("WidthArrowHead");
			this.heightArrowHead = info.GetDouble("HeightArrowHead");
			this.startPoint = (Vector2)info.GetValue("StartPoint", typeof(Vector2));
			this.anglePoint = (Vector2)info.GetValue("AnglePoint", typeof(Vector2));
			this.endPoint = (Vector2)info.GetValue("EndPoint", typeof(Vector2));
		}

		/// <summary>The width of the arrow's shaft.</summary>
		public new double Width
		{
			get { return this.arrowWidth; }
			set { this.arrowWidth = value; }
		}

		/// <summary>The width of the arrow head across its base.</summary>
		public double WidthArrowHead
		{
			get { return this.widthArrowHead; }
			set { this.widthArrowHead = value; }
		}

		/// <summary>The length of the arrow head from its base to the tip.</summary>
		public double HeightArrowHead
		{
			get { return this.heightArrowHead; }
			set { this.heightArrowHead = value; }
		}

		public Vector2 StartPoint
		{
			get { return this.startPoint; }
			set { this.startPoint = value; }
		}

		/// <summary>The bend point of an angled arrow; null for a straight one.</summary>
		public Vector2 AnglePoint
		{
			get { return this.anglePoint; }
			set { this.anglePoint = value; }
		}

		public Vector2 EndPoint
		{
			get { return this.endPoint; }
			set { this.endPoint = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			BaseArrowProperties target = destination as BaseArrowProperties;
			if (target != null && target != this)
			{
				target.arrowWidth = this.arrowWidth;
				target.widthArrowHead = this.widthArrowHead;
				target.heightArrowHead = this.heightArrowHead;
				target.startPoint = this.startPoint == null ? null : new Vector2(this.startPoint);
				target.anglePoint = this.anglePoint == null ? null : new Vector2(this.anglePoint);
				target.endPoint = this.endPoint == null ? null : new Vector2(this.endPoint);
			}
		}

		public override object Clone()
		{
			return new BaseArrowProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("ArrowWidth", this.arrowWidth);
			info.AddValue("WidthArrowHead", this.widthArrowHead);
			info.AddValue("HeightArrowHead", this.heightArrowHead);
			info.AddValue("StartPoint", this.startPoint);
			info.AddValue("AnglePoint", this.anglePoint);
			info.AddValue("EndPoint", this.endPoint);
		}
	}
}
