/*
 * Declares an empty internal attribute class without members or usage restrictions.
 */
using System;

namespace NineRays.Decompiler
{
    internal class NotDecompile : Attribute
    {
    }
}
