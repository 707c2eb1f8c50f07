using System;

namespace Torvolio.CyCore
{
    #region BaseObjectFlags enum

    [Flags]
    public enum BaseObjectFlags : uint
    {
        /// <summary>
        /// Single bit value; further flags need distinct powers of two.
        /// </summary>
        ComplexRepresentation2D = 0x00000001,
		/// <summary>The object is shown in the object tree.</summary>
		InTree = 0x00000002
    }

    #endregion
}
