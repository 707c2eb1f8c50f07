using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Brivelin.PlugIns.PsiTherm.Elements;

namespace Brivelin.PlugIns.PsiTherm.V2D
{
	/// <summary>
	/// 2D representation of a U-value section: the section symbol as a polygon with the line
	/// and fill of the section, carrying the section's properties and its start and end point
	/// (world coordinates).
	/// </summary>
	[Serializable]
	public class V2DUValueSectionElement : V2DPolygon
	{
		private UValueSectionProperties uValueProps;
		private Vector3 startPoint;
		private Vector3 endPoint;

		public V2DUValueSectionElement(Poly2 poly, FillProperties fillProperties, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags)
			: base(poly, fillProperties, lineProperties, behaviorFlags)
		{
		}

		public V2DUValueSectionElement(V2DUValueSectionElement source)
			: base(source)
		{
			uValueProps = source.uValueProps;
			startPoint = source.startPoint == null ? null : new Vector3(source.startPoint);
			endPoint = source.endPoint == null ? null : new Vector3(source.endPoint);
		}

		protected V2DUValueSectionElement(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			uValueProps = info.GetValue("UValueProps", typeof(UValueSectionProperties)) as UValueSectionProperties;
			startPoint = info.GetValue("StartPoint", typeof(Vector3)) as Vector3;
			endPoint = info.GetValue("EndPoint", typeof(Vector3)) as Vector3;
		}

		/// <summary>The properties of the section that is drawn.</summary>
		public UValueSectionProperties UValueProps
		{
			get { return uValueProps; }
			set { uValueProps = value; }
		}

		/// <summary>Start point of the section line.</summary>
		public Vector3 StartPoint
		{
			get { return startPoint; }
			set { startPoint = value; }
		}

		/// <summary>End point of the section line.</summary>
		public Vector3 EndPoint
		{
			get { return endPoint; }
			set { endPoint = value; }
		}

		public override object Clone()
		{
			return new V2DUValueSectionElement(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("UValueProps", uValueProps);
			info.AddValue("StartPoint", startPoint);
			info.AddValue("EndPoint", endPoint);
		}
	}
}
