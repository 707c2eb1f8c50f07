using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Views;

namespace Torvolio.DalbeNia.ApartmentViews {

    /// <summary>
    /// Class which stores properties for views of apartments.
    /// </summary>
    [Serializable]
    public class ApartmentView2DProperties : View2DProperties {

        private Guid _apartmentGuid;

        /// <summary>
        /// Initializes a new instance of the <see cref="ApartmentView2DProperties"/> class.
        /// </summary>
        /// <param name="isSectionView"><b>True</b> if the view the properties are intended for is a section view.</param>
        public ApartmentView2DProperties(bool isSectionView) : base(isSectionView) {
            // A new apartment view starts at scale 50, not at the base class default.
            Scale = 50;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ApartmentView2DProperties"/> class
        /// for cloning.
        /// </summary>
        /// <param name="source">The source instance to clone.</param>
        public ApartmentView2DProperties(ApartmentView2DProperties source) : base(source) {
            // The base constructor copies the inherited properties; this copies the apartment
            // GUID.
            source.CopyTo(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ApartmentView2DProperties"/> class
        /// for deserialization.
        /// </summary>
        /// <param name="info">The serialized data.</param>
        /// <param name="context">The streaming context.</param>
        protected ApartmentView2DProperties(SerializationInfo info, StreamingContext context) : base(info, context) {
            // The key must match the name written in GetObjectData.
            _apartmentGuid = (Guid)info.GetValue("apartmentGuid", typeof(Guid));
        }

        /// <summary>
        /// Gets or sets the <see cref="Guid"/> of the apartment to visualize.
        /// </summary>
        public Guid ApartmentGuid {
            get { return _apartmentGuid; }
            set { _apartmentGuid = value; }
        }

        /// <summary>
        /// Creates a clone of this instance.
        /// </summary>
        public override object Clone() {
            return new ApartmentView2DProperties(this);
        }

        /// <summary>         
        /// Sends serialization data.
        /// </summary>
        /// <param name="info">The serialization information.</param>
        /// <param name="context">Context for the streaming.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context) {
            base.GetObjectData(info, context);
            info.AddValue("apartmentGuid", _apartmentGuid);
        }

        /// <summary>
        /// Copies the values to a specified instance.
        /// </summary>
        /// <param name="target">The instance to copy the properties to.</param>
        private void CopyTo(ApartmentView2DProperties target) {
            target._apartmentGuid = _apartmentGuid;
        }
    }
}
