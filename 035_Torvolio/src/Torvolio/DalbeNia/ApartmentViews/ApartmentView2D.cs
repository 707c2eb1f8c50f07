using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Views;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Drawing;

namespace Torvolio.DalbeNia.ApartmentViews {

    /// <summary>
    /// Provides a view for apartments.
    /// </summary>
    [Serializable]
    public class ApartmentView2D : BView2D {

        /// <summary>
        /// Initializes a new instance of the <see cref="ApartmentView2D"/> class.
        /// </summary>
        /// <param name="view">The view used to present the foil.</param>
        /// <param name="doc">The document owning the view.</param>
        /// <param name="name">The view name.</param>
        /// <param name="workingPlane">The working plane used to provide the foil.</param>
        /// <param name="propsList">
        /// A list of <see cref="IClonable"/> objects which contains properties
        /// for the view. The objects in the collection should be of the <see cref="ApartmentView2DProperties"/> class.
        /// </param>
        public ApartmentView2D(IView view, Document doc, string name, WorkingPlane workingPlane, System.Collections.IList propsList) : base(view, doc, name, workingPlane, propsList) {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ApartmentView2D"/> class.
        /// </summary>
        /// <param name="view">The view used to present the foil.</param>
        /// <param name="doc">The document owning the view.</param>
        /// <param name="name">The view name.</param>
        /// <param name="workingPlane">The working plane used to provide the foil.</param>
        public ApartmentView2D(IView view, Document doc, string name, WorkingPlane workingPlane) : base(view, doc, name, workingPlane) {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ApartmentView2D"/> class.
        /// This instance is used in the clone process.
        /// </summary>
        /// <param name="source">The source object to clone.</param>
        public ApartmentView2D(BView2D source) : base(source) {

        }

        /// <summary> 
        /// Initializes a new instance of the <see cref="ApartmentView2D" /> class. This instance
        /// is used in the deserialization process.
        /// </summary>
        /// <param name="info">The serialization information.</param>
        /// <param name="context">The streaming context.</param>
        public ApartmentView2D(SerializationInfo info, StreamingContext context) : base(info, context) {
            // Empty
        }

        /// <summary>
        /// Creates the image which is added to the application tree.
        /// </summary>
        public override Image CreateTreeImage() {
            // The same bitmap serves as the tree image and, after deserialisation, as the window
            // icon.
            return ResourceHelper.LoadBitmap("Apartment_16x16.bmp");
        }

        /// <summary>
        /// Method is called when the object was deserialized. Perform initialization
        /// operations which can only performed after the complete object graph was restored.
        /// </summary>
        public override void OnDeserializationFinished() {
            base.OnDeserializationFinished();
            // The window icon can be set only after the whole object graph is restored, because
            // the view map and its form are not available before then.
            Form viewForm = view.ViewMap.ViewForm as Form;
            if (viewForm != null) {
                using (Bitmap bitmap = ResourceHelper.LoadBitmap("Apartment_16x16.bmp")) {
                    IntPtr hIcon = bitmap.GetHicon();
                    using (Icon tempIcon = Icon.FromHandle(hIcon)) {
                        viewForm.Icon = (Icon)tempIcon.Clone();
                    }
                    DestroyIcon(hIcon);
                }
            }
        }

        [DllImport("User32.dll")]
        private static extern bool DestroyIcon(IntPtr hIcon);
    }
}
