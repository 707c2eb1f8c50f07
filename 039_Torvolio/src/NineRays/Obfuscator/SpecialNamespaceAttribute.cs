/*
 * Attribute for classes, structs, enums, interfaces and delegates that carries one name string,
 * fixed at construction and exposed read-only through Name.
 */
namespace NineRays.Obfuscator
{
  using System;

  [AttributeUsage(
       System.AttributeTargets.Class    |
       System.AttributeTargets.Struct   |
       System.AttributeTargets.Enum     |
       System.AttributeTargets.Interface|
       System.AttributeTargets.Delegate
  )]
  public class SpecialNamespaceAttribute: System.Attribute
  {
    private string name;
    public SpecialNamespaceAttribute(string Name)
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
