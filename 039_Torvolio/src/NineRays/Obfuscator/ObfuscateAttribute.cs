/*
 * Stateless marker attribute with no AttributeUsage, so the default targets apply.
 */
namespace NineRays.Obfuscator
{
  using System;

  public class ObfuscateAttribute : System.Attribute
  {
    public ObfuscateAttribute()
    {
    }
  }
}
