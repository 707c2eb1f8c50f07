namespace NineRays.Decompiler
{
  using System;
  using System.Reflection;

  /// <summary>
  /// Assembly-level marker with no state and no runtime effect.
  /// </summary>
  [AttributeUsage(System.AttributeTargets.Assembly)]
  public class NotDecompile : System.Attribute
  {
    public NotDecompile()
    {
    }
  }
}
