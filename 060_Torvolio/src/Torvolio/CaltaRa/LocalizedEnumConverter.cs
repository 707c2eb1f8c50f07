using System;
using System.Resources;
using Torvolio.PrilaZo.Globalization;

namespace Torvolio.CaltaRa
{
	/// <summary>Auxiliary class to help internationalise enumeration values.</summary>
	public sealed class LocalizedEnumConverter : ResourceEnumConverter
	{
		/// <summary>Constructor used to initialise the class.</summary>
		/// <param name="type">The type of the object being converted.</param>
		public LocalizedEnumConverter( Type type ) : base( type, ResourceHelper.Instance )
		{}
	}
}
