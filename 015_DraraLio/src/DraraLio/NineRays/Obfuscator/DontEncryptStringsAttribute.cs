/*
 * Marker attribute for constructors and methods; it stores no data and has no behaviour.
 */
using System;

namespace DraraLio.NineRays.Obfuscator
{
	[AttributeUsage(AttributeTargets.Constructor | AttributeTargets.Method)]
	public class DontEncryptStringsAttribute : Attribute
	{
		public DontEncryptStringsAttribute()
		{
		}
	}
}
