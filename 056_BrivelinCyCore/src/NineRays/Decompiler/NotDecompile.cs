/*
 * Declares an empty internal attribute with no members, usable as a marker.
 */
using System;

namespace NineRays.Decompiler
{
    internal class NotDecompile : Attribute { }
}
