/*
 * Holds the settings of a facade column and adds one texture transform for the profile to the base
 * grid-column properties. The copy constructor gives the copy its own Transform3D instance, built
 * from the source's transform or, when that is null, from a new default one. Serialization writes
 * that transform under the key "texTransformProfile". Deserialization reads it back and
 * substitutes a default transform if reading fails. Copying between instances runs the base copy
 * first and then a type-specific step whose body is empty.
 */
using System; using System.Linq;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Grids;
using Torvolio.CyMath;
using Torvolio.PrilaZo.IO;
using Torvolio.CaltaRa.Elements.Profile;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CaltaRa.Materials;

namespace Torvolio.CaltaRa.Elements.Wall.FacadeGrid
{
    /// <summary>
    /// The parameterless constructor ties these properties to FacadeWallColumnElement with subtype
    /// 0.
    /// </summary>
    [Serializable]
    public class FacadeWallColumnElementProperties : BaseGridColumnElementProperties
    {
        /// <summary>
        /// Texture transform for the column profile; the constructors shown assign it in every path
        /// except the typed constructor and the parameterless one.
        /// </summary>
        private Transform3D texTransformProfile;
        #region Constructors
        public FacadeWallColumnElementProperties(FacadeWallColumnElementProperties source)
            : base(source)
        {
            // The source's transform is deep-copied here, not shared.
            texTransformProfile = source.texTransformProfile != null ? new Transform3D(source.texTransformProfile) : new Transform3D();
            // The type-specific copy has an empty body, so nothing is copied here beyond what
            // base(source) already did.
            source.CopyValuesToFacadeWallColumnElementProperties(this);
        }

        public FacadeWallColumnElementProperties()
            : base(typeof(FacadeWallColumnElement), 0)
        {
        }

        /// <summary>
        /// The try/catch lets streams that lack the "texTransformProfile" key, or hold an
        /// unreadable value, still load with a default transform.
        /// </summary>
        protected FacadeWallColumnElementProperties(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            try
            {
                texTransformProfile = (Transform3D)info.GetValue("texTransformProfile", typeof(Transform3D));
            }
            catch
            {
                texTransformProfile = new Transform3D();
            }
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallColumnElementProperties"/> class.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="subType">The sub type.</param>
        public FacadeWallColumnElementProperties(Type type, int subType)
            : base(type, subType)
        {
        }

        #endregion

        /// <summary>
        /// A null destination throws and copying onto itself is a no-op. The cast is checked only
        /// after base.CopyValuesTo has run, so a wrong destination type has already received the
        /// base values when the exception is thrown.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;

            base.CopyValuesTo(destination);

            var gridProp = destination as FacadeWallColumnElementProperties;
            if (gridProp == null)
                throw new BaseArgumentException("Parameter has not type 'BaseGridRowElementProperties'.", "destination");

            CopyValuesToFacadeWallColumnElementProperties(gridProp);
        }

        private void CopyValuesToFacadeWallColumnElementProperties(FacadeWallColumnElementProperties destination)
        {
        }

        public override object Clone()
        {
            return new FacadeWallColumnElementProperties(this);
        }

        /// <summary>
        /// The key written here must match the one read in the serialization constructor.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("texTransformProfile", texTransformProfile);
        }
    }
}
