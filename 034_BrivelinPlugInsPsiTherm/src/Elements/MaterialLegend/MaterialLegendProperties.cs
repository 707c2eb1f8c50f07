using System;
using System.Runtime.Serialization;

namespace Brivelin.PlugIns.PsiTherm.Elements.MaterialLegend
{
	/// <summary>
	/// Lettering of the material legend: height of its texts, width of the symbol in front of each text and
	/// the distance between two rows.
	/// </summary>
	[Serializable]
	public class MaterialLegendProperties : PsiLegendProperties
	{
		#region ctor

		public MaterialLegendProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		public MaterialLegendProperties(MaterialLegendProperties source)
			: base(source)
		{
		}

		protected MaterialLegendProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		#endregion ctor

		public override object Clone()
		{
			return new MaterialLegendProperties(this);
		}
	}
}
