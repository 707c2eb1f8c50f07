/*
 * Supplies a ResourceEnumConverter fixed to ResourceHelper.Instance, so callers pass only the
 * type.
 */
using System;
using Brivelin.PrilaZo.Globalization;

namespace Brivelin.CyAEC
{
	public sealed class LocalizedEnumConverter : ResourceEnumConverter
	{
		public LocalizedEnumConverter(Type type)
			: base(type, ResourceHelper.Instance)
		{
		}
	}
}
