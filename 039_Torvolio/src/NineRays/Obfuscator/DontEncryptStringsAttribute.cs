/*
 * Stateless marker attribute that AttributeUsage restricts to constructors and methods; it carries
 * no data.
 */
namespace NineRays.Obfuscator
{
  using System;

  [AttributeUsage(System.AttributeTargets.Constructor | System.AttributeTargets.Method)]
  public class DontEncryptStringsAttribute: System.Attribute
  {
    public DontEncryptStringsAttribute()
    {
    }
  }
}
