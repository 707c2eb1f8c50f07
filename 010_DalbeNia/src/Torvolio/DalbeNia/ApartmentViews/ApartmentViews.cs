/*
 * Defines an apartment-specific 2D view, its properties and its top-view manager, so that the
 * floors of one chosen apartment are drawn with that apartment's room fill.
 * ApartmentView2DProperties carries the apartment's GUID through copy, clone and serialization.
 * ApartmentViewManTopView reads that GUID from the view foil's properties in GetFillProperties and
 * compares it with each floor's apartment. The view manager creates an ApartmentViewMap2D for each
 * view, and the view itself gives its window and its tree entry the apartment bitmap.
 */
namespace Torvolio.DalbeNia.ApartmentViews {
   using System;
   using System.Collections;
   using System.Drawing;
   using System.Linq;
   using System.Runtime.InteropServices;
   using System.Runtime.Serialization;

   using Torvolio.CaltaRa.Elements;
   using Torvolio.CyCore;
   using Torvolio.CyCore.Hatchures;
   using Torvolio.CyCore.Views;
   using Torvolio.DalbeNia.Resources;
   using Torvolio.CyMath;
   using Torvolio.PrilaZo;

   using Point3 = System.Drawing.Point;
   using System.Windows.Forms;
   using ResourceHelper = Torvolio.DalbeNia.ResourceHelper;

   [Serializable]
   public class ApartmentView2D: BView2D {
      public ApartmentView2D(IView view, Document doc, string name, WorkingPlane workingPlane, IList propsList)
         : base(view, doc, name, workingPlane, propsList) { }

      public ApartmentView2D(IView view, Document doc, string name, WorkingPlane workingPlane)
         : base(view, doc, name, workingPlane) { }

      public ApartmentView2D(BView2D source)
         : base(source) { }

      public ApartmentView2D(SerializationInfo info, StreamingContext context)
         : base(info, context) { }

      /// <summary>
      /// After loading, sets the apartment icon on the hosting window when that window is a Form.
      /// GetHicon creates a native icon handle that Icon.FromHandle does not own, so the icon is
      /// cloned into a managed copy before DestroyIcon releases the handle. Without that call, each
      /// deserialized view would leave one icon handle allocated.
      /// </summary>
      public override void OnDeserializationFinished() {
         base.OnDeserializationFinished();
         Form viewForm = this.View.ViewMap.ViewForm as Form;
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

      /// <summary>
      /// Native release for the handle made by Bitmap.GetHicon in OnDeserializationFinished.
      /// </summary>
      [DllImport("User32.dll")]
      private static extern bool DestroyIcon(IntPtr hIcon);

      public override Image CreateTreeImage() {
         return ResourceHelper.LoadBitmap("Apartment_16x16.bmp");
      }

   }

   [Serializable]
   public class ApartmentView2DProperties: View2DProperties {
      /// <summary>
      /// GUID of the apartment whose rooms this view highlights; it is compared with
      /// Apartment.ObjectGuid in ApartmentViewManTopView.GetFillProperties.
      /// </summary>
      Guid m_apartmentGuid;
      public ApartmentView2DProperties(bool isSectionView)
         : base(isSectionView) {
            // New properties default to a scale of 50.
            Scale = 50.0;
      }

      public ApartmentView2DProperties(ApartmentView2DProperties source)
         : base(source) {
         // The base constructor copies the shared view settings; CopyTo adds the apartment GUID,
         // which the base type does not know about.
         source.CopyTo(this);
      }
      protected ApartmentView2DProperties(SerializationInfo info, StreamingContext context)
         : base(info, context) {
         // The key "apartmentGuid" must match the one written in GetObjectData, or loading a saved
         // view fails.
         m_apartmentGuid = (Guid)info.GetValue("apartmentGuid", typeof(Guid));
      }

      public Guid ApartmentGuid {
         get { return m_apartmentGuid; }
         set { m_apartmentGuid = value; }
      }

      public override object Clone() {
         return new ApartmentView2DProperties(this);
      }
      public override void GetObjectData(SerializationInfo info, StreamingContext context) {
         base.GetObjectData(info, context);
         info.AddValue("apartmentGuid", m_apartmentGuid);
      }
      private void CopyTo(ApartmentView2DProperties target) {
         target.m_apartmentGuid     = this.m_apartmentGuid;
      }
   }


   [Serializable]
   public class ApartmentViewManTopView: ViewManTopView {
      public ApartmentViewManTopView(Document doc, Matrix4 viewTrans)
         : base(doc, viewTrans) { }

      public ApartmentViewManTopView(ApartmentViewManTopView source)
         : base(source) { }

      public ApartmentViewManTopView(SerializationInfo info, StreamingContext context)
         : base(info, context) { }

      public override object Clone() {
         ApartmentViewManTopView viewMan = new ApartmentViewManTopView(this);
         // The copy gets its own GUID so that it is not treated as the same view manager as its
         // source.
         viewMan.viewManGuid = Guid.NewGuid();
         return viewMan;
      }
      public override IViewMap CreateViewMap(IView view) {
         if (view == null) {
            throw new BaseArgumentNullException("view");
         }
         return new ApartmentViewMap2D(view, this);
      }

      /// <summary>
      /// Returns the apartment's room fill only for a BaseFloor whose room belongs to an apartment
      /// whose GUID equals that of the first ApartmentView2DProperties on the view foil. It returns
      /// null for any other object, for a floor without an apartment, and for a view without such
      /// properties. The null-conditional chain sends a non-floor object, or a missing Room or
      /// Props, straight to null.
      /// </summary>
      public override HatchFillProperties GetFillProperties(BaseObject baseObject) {
         BaseFloor apartmentBaseObject = baseObject as BaseFloor;
         if (apartmentBaseObject?.Room.Props.Apartment != null) {
            ApartmentView2DProperties vp = base.ViewMap.ViewFoil.Properties.OfType<ApartmentView2DProperties>().FirstOrDefault();
            if (vp != null && vp.ApartmentGuid == apartmentBaseObject.Room.Props.Apartment.ObjectGuid) {
               return apartmentBaseObject.Room.Props.Apartment.Props.RoomRepresentationFillProperties;
            }
         }
         return null;
      }

   }

   public class ApartmentViewMap2D : ViewMap2D {
      public ApartmentViewMap2D(IView view, ViewMan2D viewMan)
         : base(view, viewMan) { }
   }
}
