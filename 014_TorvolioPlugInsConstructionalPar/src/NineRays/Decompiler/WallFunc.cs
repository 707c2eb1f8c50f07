using System;

#pragma warning disable 1591

namespace NineRays.Decompiler
{
  /// <summary>
  /// Marker attribute with no members.
  /// </summary>
  internal class NotDecompile : Attribute
  {
  }
}

namespace Torvolio.PlugIns.ConstructionalParts.OpeningConstruction
{
  public delegate void ConstructionChangedEventHandler(object sender, ConstructionChangedEventArgs e);
}
