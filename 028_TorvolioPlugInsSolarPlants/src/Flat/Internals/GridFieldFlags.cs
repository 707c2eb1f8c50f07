using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;

namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{
    #region Enum Flags

    /// <summary>
    /// Combinable state of a single grid field.
    /// </summary>
    [Flags]
    public enum GridFieldFlags
    {
        None = 0,
        /// <summary>
        /// A field outside the roof area gets no module.
        /// </summary>
        IgnoreField = 1,	//Feldpasst nicht in Dachfläche, und darf nicht bestücht werden
    }
    #endregion
}
