/*
 * Stateless marker attribute that may be placed only on constructors and methods.
 */
namespace NineRays.Obfuscator
{
  using System;

  [AttributeUsage(System.AttributeTargets.Constructor | System.AttributeTargets.Method)]
  public class DontAnonymizeAttribute: System.Attribute
  {
    public DontAnonymizeAttribute()
    {
    }
  }
}
