/*
 * Repeatable assembly-level attribute that keeps one pattern string given to its constructor and
 * exposes it read-only through Pattern.
 */
namespace NineRays.Obfuscator
{
  using System;

  [AttributeUsage(System.AttributeTargets.Assembly, AllowMultiple = true)]
  public class ObfuscateMembersAttribute : System.Attribute
  {
    private System.String _Pattern = System.String.Empty;
    public ObfuscateMembersAttribute(System.String pattern)
    {
      _Pattern = pattern;
    }
    public System.String Pattern
    {
      get
      {
        return _Pattern;
      }
    }
  }
}
