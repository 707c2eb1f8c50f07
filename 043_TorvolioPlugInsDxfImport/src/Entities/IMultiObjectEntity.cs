using System;

using Torvolio.CyMath;
using Torvolio.CyGUI;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.DxfImport.Entities
{
  /// <summary>
  /// Interface for import entities which convert to more than just one V2DObject.
  /// </summary>
  public interface IMultiObjectEntity
  {
    #region Declarations
    // --------------------------------------------------------

    /// <summary>
    /// Gets a value indicating whether this object delivers more than one V2DObject.
    /// </summary>
    Boolean DeliversObjectList { get; }

    /// <summary>
    /// Creates additional V2DObjects which need to be returned by 'CreateV2DObject()'.
    /// </summary>
    /// <returns>An instance of <see cref="V2DObject"/> or NULL (Nothing in Visual Basic) in C#.NET</returns>
    V2DObject CreateAdditionalV2DObject();

    /// <summary>
    /// Creates a list of 'V2DObject' elements which should be returned by 'CreateV2DObject()'.
    /// </summary>
    /// <returns>An instance of <see cref="V2DObjectList"/> or NULL (Nothing in Visual Basic) in C#.NET</returns>
    V2DObjectList CreateAdditionalV2DObjectList();
    // --------------------------------------------------------
    #endregion Declarations
  }
}
