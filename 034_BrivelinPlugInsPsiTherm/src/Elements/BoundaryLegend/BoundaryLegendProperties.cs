using System;
using System.Runtime.Serialization;

namespace Brivelin.PlugIns.PsiTherm.Elements.BoundaryLegend
{
	/// <summary>
	/// Lettering of the boundary condition legend: height of its texts, width of the symbol in front of each text and
	/// the distance between two rows.
	/// </summary>
	[Serializable]
	public class BoundaryLegendProperties : PsiLegendProperties
	{
		#region ctor

		public BoundaryLegendProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		public BoundaryLegendProperties(BoundaryLegendProperties source)
			: base(source)
		{
		}

		protected BoundaryLegendProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		#endregion ctor

		public override object Clone()
		{
			return new BoundaryLegendProperties(this);
		}
	}
}
