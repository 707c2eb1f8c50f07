/*
 * Declares an internal attribute class with no members that code in this assembly can apply.
 */
using System;

namespace NineRays.Decompiler
{
    class NotDecompile: Attribute
    {
    }
}
