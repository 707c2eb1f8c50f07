/*
 * Declares an empty marker attribute, applied to both dialog page classes above.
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
