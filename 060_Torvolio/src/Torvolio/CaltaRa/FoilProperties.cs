using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// The base of the properties of the building's foils (story foils, sub shells): a foil
	/// carrying them is one of the building's drawing foils, which the printing sequence orders.
	/// </summary>
	[Serializable]
	public abstract class FoilProperties : BaseProperties
	{
		protected FoilProperties(Type baseObjectType, int subType) : base(baseObjectType, subType)
		{
		}

		protected FoilProperties(FoilProperties source) : base(source)
		{
		}

		protected FoilProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}
}
