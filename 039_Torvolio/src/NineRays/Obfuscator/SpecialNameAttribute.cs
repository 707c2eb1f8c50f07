/*
 * Attribute holding one name string, set once in the constructor and read back through Name; it
 * has no AttributeUsage restriction.
 */
namespace NineRays.Obfuscator
{
  using System;

  public class SpecialNameAttribute:System.Attribute
  {
    private string name;
    public SpecialNameAttribute(string Name)
    {
      this.name=Name;
    }
    public string Name
    {
      get
      {
        return this.name;
      }
    }
  }
}
