using System;
using System.Resources;

using Torvolio.PrilaZo.Globalization;

namespace Torvolio.CyVisu
{
	/// <summary>
	/// My own LocalizedEnumConverter, an enum converter that uses a resource manager
	/// to look up the string.
	/// </summary>
	public sealed class LocalizedEnumConverter : ResourceEnumConverter
	{
		/// <summary>
		/// Initializes a new instance of the Brivelin.CyVisu.LocalizedEnumConverter class.
		/// </summary>
		public LocalizedEnumConverter(System.Type type) : base(type, ResourceHelper.Instance) {}
	}
}
