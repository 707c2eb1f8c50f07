using System;
using System.Linq;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyMath;

namespace Torvolio.DalbeNia.ApartmentViews {

    /// <summary>
    /// Implements a <see cref="ViewManTopView"/> for apartments.
    /// </summary>
    [Serializable]
    public class ApartmentViewManTopView : ViewManTopView {

        /// <summary> 
        /// Initializes a new instance of the <see cref="ApartmentViewManTopView" /> class.
        /// </summary>
        /// <param name="doc">The document owning the view manager.</param>
        /// <param name="viewTrans">Matrix defining how to view the object.</param>
        public ApartmentViewManTopView(Document doc, Matrix4 viewTrans) : base(doc, viewTrans) {
            // Empty
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ApartmentViewManTopView"/> class.
        /// This instance is used in the clone process.
        /// </summary>
        /// <param name="source">The source object to clone.</param>
        public ApartmentViewManTopView(ApartmentViewManTopView source) : base(source) {

        }

        /// <summary> 
        /// Initializes a new instance of the <see cref="ApartmentViewManTopView" /> class.
        /// This instance is used for deserialization.
        /// </summary>
        /// <param name="info">The serialized data.</param>
        /// <param name="context">The streaming context.</param>
        public ApartmentViewManTopView(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) {
            // Empty
        }

        /// <summary>
        /// Creates a clone of the object.
        /// </summary>
        public override object Clone() {
            ApartmentViewManTopView clone = new ApartmentViewManTopView(this);
            // A clone gets a fresh view manager GUID, so it is never identified with its source.
            clone.viewManGuid = Guid.NewGuid();
            return clone;
        }

        /// <summary>
        /// Method to provide an instance which implements this interface.
        /// </summary>
        /// <param name="view">The view to map.</param>
        public override IViewMap CreateViewMap(IView view) {

            if (view == null) {
                throw new CyUtil.BaseArgumentNullException("view");
            }

            return new ApartmentViewMap2D(view, this);
        }

        /// <summary>
        /// Method to retrieve fill properties for the provided <see cref="BaseObject"/> 
        /// when it is shown in this view and space.
        /// </summary>
        /// <param name="baseObject">The <see cref="BaseObject"/> to retrieve fill properties for.</param>
        /// <returns>The hatch fill properties to use for the provided <see cref="BaseObject"/>,
        /// if it is shown in this view and space.  If it is not shown, <b>null</b> is returned.</returns>
        public override HatchFillProperties GetFillProperties(BaseObject baseObject) {
            BaseFloor baseFloor = baseObject as BaseFloor;
            // Only floors whose room belongs to an apartment can be filled; every other object
            // gets null and so no fill.
            CyAEC.Model.Apartment curApt = baseFloor?.Room.Props.Apartment;
            if (curApt != null) {
                ApartmentView2DProperties aptViewProps = (ApartmentView2DProperties)(((BaseObject)base.ViewMap.ViewFoil).Properties.OfType<ApartmentView2DProperties>()).FirstOrDefault();
                // Floors of other apartments are left unfilled, so only the apartment this view's
                // foil properties name is highlighted.
                if (aptViewProps != null && aptViewProps.ApartmentGuid == curApt.ObjectGuid) {
                    return curApt.Props.RoomRepresentationFillProperties;
                }
            }
            return null;
        }
    }
}
