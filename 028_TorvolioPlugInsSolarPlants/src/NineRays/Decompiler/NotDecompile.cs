/*
 * Declares an empty attribute type; applying it only marks a target.
 */
using System;

namespace NineRays.Decompiler
{
    class NotDecompile : Attribute
    {
        public NotDecompile() { }
    }
}
