/*
 * Declares an empty internal attribute class with no members or usage restrictions.
 */
using System;

namespace NineRays.Decompiler
{
  internal class NotDecompile: Attribute
  {
  }
}
