namespace NineRays.Decompiler
{
  using System;
  using System.Reflection;

  /// <summary>
  /// Assembly- and class-level marker with no state and no runtime effect.
  /// </summary>
  [AttributeUsage(System.AttributeTargets.Assembly | System.AttributeTargets.Class)]
  public class NotDecompile : System.Attribute
  {
    public NotDecompile()
    {
    }
  }
}
