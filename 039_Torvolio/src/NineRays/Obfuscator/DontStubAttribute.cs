/*
 * Marker attribute with no fields, allowed only on constructors and methods.
 */
namespace NineRays.Obfuscator
{
  using System;

  [AttributeUsage(System.AttributeTargets.Constructor | System.AttributeTargets.Method)]
  public class DontStubAttribute: System.Attribute
  {
    public DontStubAttribute()
    {
    }
  }
}
