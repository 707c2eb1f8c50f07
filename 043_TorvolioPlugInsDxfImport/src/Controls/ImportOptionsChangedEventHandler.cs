using System;
using Torvolio.PlugIns.DxfImport.Controls;

namespace Torvolio.PlugIns.DxfImport.Controls
{
  /// <summary>
  /// Represents the callback method that will handle the 'DataChanged' and the 'ImportOptionsChanged' event.
  /// </summary>
  public delegate void ImportOptionsChangedEventHandler( Object sender, ImportOptionsChangedEventArgs e );
}
