namespace Torvolio.CaltaRa.Materials
{
    /// <summary>
    /// Represents an element of an <see cref="AECMaterialContainer"/>.
    /// </summary>
    public class AECMaterialContainerElement
    {
        #region Fields

        /// <summary>
        /// Set only in the constructor. The key fields cannot change, so the container's key for an
        /// entry stays stable.
        /// </summary>
        private string _objFullTypeName;
        private int _objSubType;
        private int _matID;
        /// <summary>
        /// A null material is not rejected here. Read calls OnReconstructReferences on every
        /// material and Write serializes every material, so a null here would be hit there.
        /// </summary>
        private AECMaterial _material;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="AECMaterialContainerElement"/> class.
        /// </summary>
        /// <param name="objFullTypeName">The full type name of objBase the <see cref="AECMaterial"/> may be used at.</param>
        /// <param name="objSubType">The sub ID of objBase the <see cref="AECMaterial"/> may be used at.</param>
        /// <param name="matID">The material ID the <see cref="AECMaterial"/> may be used at.</param>
        /// <param name="material">The <see cref="AECMaterial"/> used at the object and material ID class.</param>
        public AECMaterialContainerElement(string objFullTypeName, int objSubType, int matID, AECMaterial material)
        {
            _objFullTypeName    = objFullTypeName;
            _objSubType         = objSubType;
            _matID              = matID;
            _material           = material;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the full type name of objBase the <see cref="AECMaterial"/> may be used at.
        /// </summary>
        public string TypeFullName
        {
            get { return _objFullTypeName; }
        }

        /// <summary>
        /// Gets the sub ID of objBase the <see cref="AECMaterial"/> may be used at.
        /// </summary>
        public int SubType
        {
            get { return _objSubType; }
        }

        /// <summary>
        /// Gets the material ID the <see cref="AECMaterial"/> may be used at.
        /// </summary>
        public int MatID
        {
            get { return _matID; }
        }

        /// <summary>
        /// Gets the <see cref="AECMaterial"/> used at the object and material ID class.
        /// </summary>
        public AECMaterial Material
        {
            get { return _material; }
        }

        #endregion
    }
}
