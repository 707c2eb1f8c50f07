using Torvolio.CyCore;
using Torvolio.CyCore.Views;
using Torvolio.CyMath;

namespace Torvolio.DalbeNia.ApartmentViews {
    /// <summary>
    /// Provides a <see cref="ViewMap2D"/> for the <see cref="ApartmentView2D"/> class.
    /// </summary>
    public class ApartmentViewMap2D : ViewMap2D {

        /// <summary>
        /// Created by ApartmentViewManTopView.CreateViewMap for each view.
        /// </summary>
        public ApartmentViewMap2D(IView view, ViewMan2D viewMan) : base(view, viewMan) {
            // Empty
        }
    }
}
