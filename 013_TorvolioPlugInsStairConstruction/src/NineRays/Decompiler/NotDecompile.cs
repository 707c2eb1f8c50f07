/*
 * An empty internal attribute class with no members or usage restrictions.
 */
namespace NineRays.Decompiler
{
    using System;

    internal class NotDecompile : Attribute
    {
    }
}
