/*
 * Attribute usable on any target that stores the given name and exposes it read-only.
 */
using System;

namespace DraraLio.NineRays.Obfuscator
{
	public class SpecialNameAttribute : Attribute
	{
		private string name;

		public string Name => name;

		public SpecialNameAttribute(string Name)
		{
			name = Name;
		}
	}
}
