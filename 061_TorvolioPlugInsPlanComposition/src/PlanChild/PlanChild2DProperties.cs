using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.PlanComposition.PlanChild {
	/// <summary>
	/// This class represents the properties of an object of the CyPlan project.
	/// It will be connected to the view UI by the use of the base class methods.
	/// </summary>
	[Serializable]
	public class PlanChild2DProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider {

		/// <summary>
		/// Initializes a new instance of the PlanChild2DProperties class.
		/// </summary>
		public PlanChild2DProperties() :
			base(typeof(BPlanChild2D), 0) {
		} // PlanChild2DProperties

		/// <summary>
		/// Initializes a new instance of the PlanChild2DProperties class.
		/// </summary>
		/// <param name="source">Source of cloning.</param>
		public PlanChild2DProperties(PlanChild2DProperties source) :
			base(source) {
			// All eight fields are copied here and in CopyValuesTo. PlanChild is not copied by
			// either.
			fixedScale = source.fixedScale;
			transparent = source.transparent;
			scale = source.scale;
			exact3DObjects = source.exact3DObjects;
			contour3DObjects = source.contour3DObjects;
			sectionHiddenLine = source.sectionHiddenLine;
			enhancedHiddenLine = source.enhancedHiddenLine;
			sectionView = source.sectionView;
		} // PlanChild2DProperties

		/// <summary>
		/// Initializes a new instance of the PlanChild2DProperties class.
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		protected PlanChild2DProperties(SerializationInfo info, StreamingContext context) :
			base(info, context) {
			// Only FixedScale and Transparent are read, under the same keys GetObjectData writes.
			// The other fields keep their initializer values: scale 50, contour true, the rest
			// false.
			fixedScale = (bool)info.GetValue("FixedScale", typeof(bool));
			transparent = (bool)info.GetValue("Transparent", typeof(bool));
		} // PlanChild2DProperties

		/// <summary>
		/// Get object data for serialization.
		/// </summary>
		/// <param name="info">Serialization information.</param>
		/// <param name="context">Serialization context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			base.GetObjectData(info, context);

			info.AddValue("FixedScale", fixedScale);
			info.AddValue("Transparent", transparent);
		} // GetObjectData

		/// <summary>
		/// This is the default scale. The dialog accepts a user scale from 1 to 10000.
		/// </summary>
		double scale = 50.0;

		/// <summary>
		/// Gets or sets the current scale.
		/// </summary>
		/// <remarks>
		/// If the current scale is not one of the predefined ones, the current scale
		/// is set to a user defined value.
		/// </remarks>
		public double Scale {
			get {
				return scale;
			}
			set {
				// Any value is stored as is. The page decides between a predefined and a user
				// scale by matching this value against its list.
				scale = value;
			}
		} // Scale

		bool exact3DObjects;

		/// <summary>
		/// Gets or sets a value indicating whether the model is displayed as an exact
		/// 3D model or a mesh box.
		/// </summary>
		public bool Exact3DObjects {
			get {
				return exact3DObjects;
			}
			set {
				exact3DObjects = value;
			}
		} // Exact3DObjects

		/// <summary>
		/// While exact3DObjects is false, the page disables the contour and mesh choice, but this
		/// value is kept.
		/// </summary>
		bool contour3DObjects = true;

		/// <summary>
		/// Gets or sets a value indicating whether the model is displayed as a contour
		/// or a mesh view.
		/// </summary>
		public bool Contour3DObjects {
			get {
				return contour3DObjects;
			}
			set {
				contour3DObjects = value;
			}
		} // Contour3DObjects

		bool sectionHiddenLine;

		/// <summary>
		/// Gets or sets a value indicating whether only section hidden lines will be displayed.
		/// </summary>
		public bool SectionHiddenLine {
			get {
				return sectionHiddenLine;
			}
			set {
				sectionHiddenLine = value;
			}
		} // SectionHiddenLine

		bool enhancedHiddenLine;

		/// <summary>
		/// Gets or sets a value indicating whether a section hidden line with emhanced 3D 
		/// will be displayed.
		/// </summary>
		public bool EnhancedHiddenLine {
			get {
				return enhancedHiddenLine;
			}
			set {
				enhancedHiddenLine = value;
				}
		} // EnhancedHiddenLine

		bool sectionView;

		/// <summary>
		/// Gets or sets a value indicating whether the cutted object is a section object or an element.
		/// </summary>
		public bool SectionView {
			get {
				return sectionView;
			}
			set {
				sectionView = value;
			}
		} // SectionView

		bool fixedScale = true;

		/// <summary>
		/// Gets or sets a value indicating the scaling and width of the object.
		/// </summary>
		public bool FixedScale {
			get {
				return fixedScale;
			}
			set {
				fixedScale = value;
			}
		} // FixedScale

		/// <summary>
		/// Transparent has no property. It is only copied and serialized.
		/// </summary>
		bool transparent;

		/// <summary>
		/// This is the Bplanchild fromm which the object comes from.
		/// </summary>
		public BPlanChild PlanChild {
			get {
				return planChild;
			}
			set {
				// A null value is ignored, so once assigned, the reference can be replaced but
				// never cleared.
				if (value != null) {
					planChild = value;
				}
			}
		} // PlanChild

		BPlanChild planChild;

		/// <summary>
		/// Copies the values from this CyDialogData instance to another CyDialogData instance.
		/// </summary>
		/// <param name="destination">Destination to copy the data to. Must not be null.</param>
		public override void CopyValuesTo(CyDialogData destination) {
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			// Copying onto itself does nothing.
			if (destination == this) {
				return;
			}

			PlanChild2DProperties castedDestination = destination as PlanChild2DProperties;
			// After this check castedDestination is known to be non-null.
			if (! (destination is PlanChild2DProperties)) {
				throw new BaseArgumentException("Parameter has not type 'PlanChild2DProperties'.", "destination");
			}

			castedDestination.fixedScale = this.fixedScale;
			castedDestination.transparent = this.transparent;
			castedDestination.scale = this.scale;
			castedDestination.exact3DObjects = this.exact3DObjects;
			castedDestination.contour3DObjects = this.contour3DObjects;
			castedDestination.sectionHiddenLine = this.sectionHiddenLine;
			castedDestination.enhancedHiddenLine = this.enhancedHiddenLine;
			castedDestination.sectionView = this.sectionView;
		} // CopyValuesTo

		/// <summary>
		/// Adds the public pages of this dialog.
		/// </summary>
		/// <param name="args">Info for the pages.</param>
		/// <returns>True in any case.</returns>
		public bool AddDialogPages(CyDialogPageArgs args) {
			// False is returned only when args is null.
			if (args == null) {
				return false;
			}

			PlanChild2DPropertiesPage page = new PlanChild2DPropertiesPage();
			page.SetDataReference(this);
			page.ListImage = ResourceHelper.LoadBitmap("imgPlanChild2DProperties32");
			page.TreeImage = ResourceHelper.LoadBitmap("imgPlanChild2DProperties16");

			// The page goes under the parent node when one is given, otherwise at the top level of
			// the container.
			if (args.ParentPageNode != null) {
				args.ParentPageNode.PageNodes.Add(page);
			}
			else {
				args.PageContainer.PageNodes.Add(page);
			}

			return true;
		} // AddDialogPages

		/// <summary>
		/// Reads additional defaults.
		/// </summary>
		/// <param name="eventArgs">Info.</param>
		/// <returns>True if successful; otherwise false.</returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {
			// eventArgs must not be null. Nothing is read; the result only reports whether a
			// category exists.
			CyConfigCategory cat = eventArgs.ConfigCategory;
			if (cat == null) {
				return false;
			}

			return true;
		} // ReadDefaults

		/// <summary>
		/// Save defaults.
		/// </summary>
		/// <param name="eventArgs">Info.</param>
		/// <returns>True if successful; otherwise false.</returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {
			CyConfigCategory cat = eventArgs.ConfigCategory;
			// Without a category nothing is persisted. Otherwise the result is that of
			// PersistChanges.
			if (cat == null) {
				return false;
			}

			// Persist changes!!!
			return cat.Configuration.PersistChanges();
		} // WriteDefaults

		/// <summary>
		/// Clone this object.
		/// </summary>
		/// <returns>A deep copy of this object.</returns>
		public override object Clone() {
			// The deep copy is performed by the copy constructor.
			return new PlanChild2DProperties(this);
		} // Clone
	} // PlanChild2DProperties
} // Torvolio.PlugIns.PlanComposition.PlanChild
