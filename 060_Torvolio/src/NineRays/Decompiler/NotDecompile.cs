/*
 * Declares an empty internal attribute with a parameterless constructor.
 */
using System;
using System.Runtime;
using System.Security;

namespace NineRays.Decompiler
{
	internal class NotDecompile : System.Attribute
	{
	public NotDecompile()
      {}
	}
}
