/*
 * Declares an attribute type that carries no data and defines no behavior.
 */
using System;

namespace NineRays.Decompiler
{
	class NotDecompile : Attribute
	{
		public NotDecompile()
		{
		}
	}
}
