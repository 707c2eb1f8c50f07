/*
 * Declares an empty attribute class with only a parameterless constructor.
 */
using System;

namespace NineRays.Decompiler
{
    internal class NotDecompile : System.Attribute
    {
        public NotDecompile()
        {
        }
    }
}
