/*
 * Attribute for classes, structs, enums, interfaces and delegates that stores the given name
 * string and returns it unchanged through Name.
 */
using System;

namespace DraraLio.NineRays.Obfuscator
{
	[AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct | AttributeTargets.Enum | AttributeTargets.Interface | AttributeTargets.Delegate)]
	public class SpecialNamespaceAttribute : Attribute
	{
		private string name;

		public string Name => name;

		public SpecialNamespaceAttribute(string Name)
		{
			name = Name;
		}
	}
}
