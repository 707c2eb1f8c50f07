/*
 * Declares an empty attribute type with only a parameterless constructor.
 */
using System;

namespace NineRays.Decompiler
{
    class NotDecompile : Attribute
    {
		public NotDecompile()
        {}
    }    
}
