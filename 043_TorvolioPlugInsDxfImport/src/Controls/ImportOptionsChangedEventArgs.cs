using System;
using Torvolio.PlugIns.DxfImport.Controls;

namespace Torvolio.PlugIns.DxfImport.Controls
{
  /// <summary>
  /// Event data to use with the 'ImportOptionsChanged' and the 'DataChanged' event handlers of 'ImportOptionsSelector' (and 'ImportOptionsControl').
  /// </summary>
  public class ImportOptionsChangedEventArgs : EventArgs
  {
    #region Private fields
    // ---------------------------------------------------------

    /// <summary>
    /// Stores the dialog data.
    /// </summary>
    private readonly ImportOptions importOptions;
    // ---------------------------------------------------------
    #endregion Private fields

    #region Construction/Destruction
    // ---------------------------------------------------------

    /// <summary>
    /// Creates a new instance of the <see cref="ImportOptionsChangedEventArgs"/> class.
    /// </summary>
    /// <param name="importOptions">Initializes <see cref="ImportOptions"/> </param>
    internal ImportOptionsChangedEventArgs( ImportOptions importOptions )
    {
      // Holds the reference, not a copy, so listeners see the same options object that the
      // controls keep editing. The internal constructor means only this assembly raises these
      // events.
      this.importOptions = importOptions;
    }
    // ---------------------------------------------------------
    #endregion Construction/Destruction

    #region Public properties
    // ---------------------------------------------------------

    /// <summary>
    /// Gets an instance of <see cref="ImportOptions"/>.
    /// </summary>
    public ImportOptions ImportOptions
    {
      get
      {
        return importOptions;
      }
    }
    // ---------------------------------------------------------
    #endregion Public properties
  }
}
