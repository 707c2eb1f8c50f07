/*
 * Marker attribute limited to assemblies; it holds no data and its constructor does nothing.
 */
using System;

namespace DraraLio.NineRays.Decompiler
{
	[AttributeUsage(AttributeTargets.Assembly)]
	public class NotDecompile : Attribute
	{
		public NotDecompile()
		{
		}
	}
}
