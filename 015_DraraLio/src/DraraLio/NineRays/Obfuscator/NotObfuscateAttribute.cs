/*
 * Marker attribute without AttributeUsage, so it may be placed on any target; no data.
 */
using System;

namespace DraraLio.NineRays.Obfuscator
{
	public class NotObfuscateAttribute : Attribute
	{
		public NotObfuscateAttribute()
		{
		}
	}
}
