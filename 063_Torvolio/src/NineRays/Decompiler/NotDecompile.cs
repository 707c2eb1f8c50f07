/*
 * An attribute with no members, applied only as a marker on code.
 */
using System;

namespace NineRays.Decompiler
{
	internal class NotDecompile : Attribute
	{
		public NotDecompile()
		{
		}
	}
}
