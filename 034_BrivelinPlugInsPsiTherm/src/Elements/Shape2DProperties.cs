using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Graphics2D;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
	/// <summary>
	/// Outline (line) properties of a PsiTherm shape such as a cross section or a heat source,
	/// registered per element type beside its fill properties.
	/// </summary>
	[Serializable]
	public class Shape2DProperties : Line2DProperties
	{
		public Shape2DProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		public Shape2DProperties(Shape2DProperties source)
			: base(source)
		{
		}

		protected Shape2DProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			return new Shape2DProperties(this);
		}
	}
}
