/*
 * Declares the handler signature for construction-change events.
 */
using System;

#pragma warning disable 1591

namespace Torvolio.PlugIns.ConstructionalParts.OpeningConstruction
{
  public delegate void ConstructionChangedEventHandler(object sender, ConstructionChangedEventArgs e);
}
