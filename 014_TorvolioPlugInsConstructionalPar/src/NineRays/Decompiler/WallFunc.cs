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

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
  /// <summary>
  /// Scope options for searching items, from all buildings down to the selected elements, or none.
  /// </summary>
  public enum ItemListSearchOptions
  {
    Buildings,
    CurrentBuilding,
    CurrentStory,
    CurrentFoil,
    SelectedElements,
    None
  }
}
