/*
 * Assembly-level attribute, allowed several times, that only stores its constructor's pattern
 * string and returns it through Pattern.
 */
using System;

namespace DraraLio.NineRays.Obfuscator
{
	[AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
	public class NotObfuscateMembersAttribute : Attribute
	{
		private string pattern = string.Empty;

		public string Pattern => pattern;

		public NotObfuscateMembersAttribute(string pattern)
		{
			this.pattern = pattern;
		}
	}
}
