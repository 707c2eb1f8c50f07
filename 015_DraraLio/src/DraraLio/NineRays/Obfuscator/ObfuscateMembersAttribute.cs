/*
 * Assembly-level attribute, allowed several times, that keeps the pattern string given to its
 * constructor and exposes it read-only.
 */
using System;

namespace DraraLio.NineRays.Obfuscator
{
	[AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
	public class ObfuscateMembersAttribute : Attribute
	{
		private string pattern = string.Empty;

		public string Pattern => pattern;

		public ObfuscateMembersAttribute(string pattern)
		{
			this.pattern = pattern;
		}
	}
}
