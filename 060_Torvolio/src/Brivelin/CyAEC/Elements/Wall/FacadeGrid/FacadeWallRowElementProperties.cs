using System;
using System.Security.Permissions;

using Brivelin.CyCore;
using Brivelin.PrilaZo;
using Brivelin.CyCore.Grids;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyAEC.Elements.Generic;
using Brivelin.CyAEC.Materials;
using Brivelin.CyCore.DialogControls;
using Brivelin.CyMath;
using Brivelin.CyCore.Collections;
using Brivelin.CyGUI.Base;
using System.Runtime.Serialization;
using Brivelin.CyAEC.Attributes;
using Brivelin.CyCore.Attributes;

namespace Brivelin.CyAEC.Elements.Wall.FacadeGrid
{
    /// <summary>
    /// Defines the properties to be used for the wall facade row element add-on.
    /// The <see cref="FacadeWallRowElementProperties"/> type provides a default
    /// associated element type, which is <see cref="FacadeWallRowElement"/>.
    /// </summary>    
    [Serializable]
    public class FacadeWallRowElementProperties : BaseGridRowElementProperties
    {
        /// <summary>
        /// Texture transform for the profile. It is serialized and deep-copied by the copy
        /// constructor, but Copy does not carry it over.
        /// </summary>
        private Transform3D texTransformProfile;

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallRowElementProperties"/> class from passed parameters.
        /// </summary>
        /// <param name="source">Reference to a source object.</param>
        public FacadeWallRowElementProperties(FacadeWallRowElementProperties source): 
            base(source)
        {
            // Created before Copy so the destination never holds a null transform.
            this.texTransformProfile = source.texTransformProfile != null ? new Transform3D(source.texTransformProfile) : new Transform3D();
            source.Copy(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallRowElementProperties"/> class.
        /// </summary>
        public FacadeWallRowElementProperties()
            : base(typeof(FacadeWallRowElement), 0)
        {
        }

        /// <summary>
        /// Deserialisation constructor.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected FacadeWallRowElementProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Older files may lack this entry; the field then stays null.
            try
            {
                this.texTransformProfile = (Transform3D)info.GetValue("texTransformProfile", typeof(Transform3D));
            }
            catch
            {
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallRowElementProperties"/> class from passed parameters.
        /// </summary>
        /// <param name="type">Type of this instance.</param>
        /// <param name="subType">The arbitrary user specified sub type of this instance.</param>
        public FacadeWallRowElementProperties(Type type, int subType) : base(type, subType)
        {
        }

        /// <summary>
        /// Copies the values of this data object to the specified destination data object.
        /// </summary>
        /// <param name="destination">Reference to the destination data object.</param>
        /// <exception cref="Brivelin.CyUtil.BaseArgumentException">Thrown when the destination data object
        /// is not of type <see cref="FacadeWallRowElementProperties"/>.</exception>
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.SerializationFormatter)]
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            // Copying onto itself is a no-op.
            if (destination == this)
            {
                return;
            }

            base.CopyValuesTo(destination);

            // A direct cast throws InvalidCastException for a wrong type before the null check
            // runs, so the null check below is only reached for a matching type.
            FacadeWallRowElementProperties typedDestination = (FacadeWallRowElementProperties)destination;
            if (typedDestination == null)
            {
                throw new BaseArgumentException("Parameter has not type 'BaseGridRowElementProperties'.", "destination");
            }

            // Copy adds nothing to what the base copy already transfers.
            this.Copy(typedDestination);
        }

        private void Copy(FacadeWallRowElementProperties typedDestination)
        {
        }

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>New <see cref="FacadeWallRowElementProperties"/> instance that
        /// has the same parameters as this instance.</returns>
        public override object Clone()
        {
            return new FacadeWallRowElementProperties(this);
        }

        /// <summary>
        /// Populates a System.Runtime.Serialization.SerializationInfo with the data needed to serialize the target object.
        /// </summary>
        /// <param name="info">System.Runtime.Serialization.SerializationInfo to populate with data.</param>
        /// <param name="context">Context for the serialization (see System.Runtime.Serialization.StreamingContext).</param>
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.SerializationFormatter)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("texTransformProfile", this.texTransformProfile);
        }
    }
}
