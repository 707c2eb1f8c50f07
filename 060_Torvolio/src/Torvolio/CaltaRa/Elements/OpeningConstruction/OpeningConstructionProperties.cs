using System;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyNcStruct;
using Torvolio.CyCatalog;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction {
	/// <summary>
	/// This class stores the properties of an opening construction.
	/// </summary>
	[Serializable()]
	public abstract class OpeningConstructionProperties : AECProperties, ICyDialogDefaultsProvider {
		
		#region [Fields]

		/// <summary>
		/// The name of the construction file.
		/// </summary>
		protected string constructionFile;

		/// <summary>
		/// The construction.
		/// </summary>
		protected Construction construction;

		/// <summary>
		/// The width. More information may be found here <see cref="BaseOpening.Width"/>.
		/// </summary>
		protected double width;

		/// <summary>
		/// The height. More information may be found here <see cref="BaseOpening.Height"/>.
		/// </summary>
		protected double height;

		/// <summary>
		/// The parapet height. More information may be found here <see cref="BaseOpening.ParapetHeight"/>.
		/// </summary>
		protected double parapetHeight;

		/// <summary>
		/// The hinge side. More information may be found here <see cref="BaseOpening.LeftHinge"/>.
		/// </summary>
		protected bool leftHinge;

		/// <summary>
		/// This field stores whether the element offset is calculated automatically.
		/// </summary>
		protected bool autoElementFloorOffset;

		/// <summary>
		/// This field stores the element offset, if it is not calculated automatically.
		/// </summary>
		protected double elementFloorOffset;

		/// <summary>
		/// List of texture transformations of this construction. The transformations are related to the materials
		/// of the constructions list. Therefore, this list has the same number of items as the materials list.
		/// </summary>
		protected BaseList<Transform3D> texTransformations;
		#endregion

		/// <summary>
		/// The name of the construction file. This file may
		/// behave in different ways for different types of openings.
		/// This class has no assumptions.
		/// </summary>
		public abstract string ConstructionFile {
			get;
			set;
		}
		/// <summary>
		/// Creates a new instance of this class, using the subType. 
		/// </summary>
		/// <param name="baseObjectType">The belonging class' type (i.e. Window).</param>
		/// <param name="subType">The belonging class' sub type.</param>
		/// <param name="createDefaultConstruction">A bool value indicating whether a default construction should be created to use in the class</param>
		public OpeningConstructionProperties(System.Type baseObjectType, int subType, bool createDefaultConstruction)
			: base(baseObjectType, subType) {

			this.constructionFile = string.Empty;
			if (createDefaultConstruction) {
				// Either way a construction always exists, so the copy path can copy into it.
				this.construction = Torvolio.CaltaRa.Elements.OpeningConstruction.Construction.CreateDefaultConstruction();
			} else {
				this.construction = new Construction();
			}
			this.width = 1.0;
			this.height = 1.0;
			this.parapetHeight = 0.9;
			this.leftHinge = false;

			this.autoElementFloorOffset = true;
			this.elementFloorOffset = 0.0;
			// The texture transformations start empty whatever materials the base class holds;
			// ValidateTexTransformations makes the two counts match.
			this.texTransformations = new BaseList<Transform3D>(2);
		}

		/// <summary>
		/// Copy constructor. Makes a deep copy of the variable source.
		/// </summary>
		/// <param name="source">Source construction.</param>
		public OpeningConstructionProperties(OpeningConstructionProperties source)
			: base(source) {
			if (source == null) {
				throw new BaseArgumentNullException("source");
			}
			// SetValuesAt copies into the existing construction and list rather than assigning
			// them, so both must exist before it is called.
			this.construction = new Construction();
			this.texTransformations = new BaseList<Transform3D>(source.texTransformations.Count);
			source.SetValuesAt(this);
		}

		/// <summary>
		/// Constructor used to de-serialize objects.
		/// </summary>
		/// <param name="info">Serialization Info object.</param>
		/// <param name="context">Streaming context.</param>
		protected OpeningConstructionProperties(
			System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context
		) : base(info, context) {
			this.constructionFile = info.GetString("ConstructionFile");
			this.construction = (Construction)info.GetValue("Construction", typeof(Construction));
			this.width = info.GetDouble("Width");
			this.height = info.GetDouble("Height");
			this.parapetHeight = info.GetDouble("ParapetHeight");
			this.leftHinge = info.GetBoolean("LeftHinge");
			this.autoElementFloorOffset = info.GetBoolean("AutoElementFloorOffset");
			this.elementFloorOffset = info.GetDouble("ElementFloorOffset");
			this.texTransformations = (BaseList<Transform3D>)info.GetValue("texTransformations", typeof(BaseList<Transform3D>));
		}

		#region [CyDialogData] User code

		/// <summary>
		/// Makes a deep copy of this instance. The destination will be the value of this instance.
		/// </summary>
		/// <param name="destination">The destination (must not be null).</param>
		public override void CopyValuesTo(CyDialogData destination) {
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this) {
				return;
			}

			OpeningConstructionProperties prop = (destination as OpeningConstructionProperties);
			if (prop == null) {
				throw new BaseArgumentException("Parameter has not type 'OpeningConstructionProperties'.", "destination");
			}
			// The base values are copied first and this class's fields after them.
			base.CopyValuesTo(destination);
			SetValuesAt(prop);
		}

		/// <summary>
		/// Called by the framework to provide access to your dialog's default values.
		/// </summary>
		/// <param name="eventArgs"></param>
		/// <returns></returns>
		public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {
			CyConfigCategory	category = eventArgs.ConfigCategory;
			if (category == null) {
				return false;
			}

			CyConfigOption option = category.Options["ConstructionFile"];
			if (option != null && option.Value != null) {
				// Missing or null options leave the constructor default; a stored value of another
				// type makes the cast throw.
				this.constructionFile = (string)option.Value;
			}

			option = category.Options["Width"];
			if (option != null && option.Value != null) {
				this.width = (double)option.Value;
			}

			option = category.Options["Height"];
			if (option != null && option.Value != null) {
				this.height = (double)option.Value;
			}

			option = category.Options["ParapetHeight"];
			if (option != null && option.Value != null) {
				this.parapetHeight = (double)option.Value;
			}

			option = category.Options["LeftHinge"];
			if (option != null && option.Value != null) {
				this.leftHinge = (bool)option.Value;
			}

			option = category.Options["AutoElementFloorOffset"];
			if (option != null && option.Value != null) {
				this.autoElementFloorOffset = (bool)option.Value;
			}

			option = category.Options["ElementFloorOffset"];
			if (option != null && option.Value != null) {
				this.elementFloorOffset = (double)option.Value;
			}

			// The construction is reloaded from the file, but the width and height read above are
			// kept because false is passed.
			LoadConstructionFile(false);
			return true;
		}

		/// <summary>
		/// Called by the framework to store the dialog's current values as defaults.
		/// </summary>
		/// <param name="eventArgs"></param>
		public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {
			CyConfigCategory	category = eventArgs.ConfigCategory;
			if (category == null) {
				return false;
			}

			// The true argument makes missing options be created so the value can be written.
			CyConfigOption option = category.Options["ConstructionFile", true];
			if (option != null) {
				option.Value = this.constructionFile;
			}

			option = category.Options["Width", true];
			if (option != null) {
				option.Value = this.width;
			}

			option = category.Options["Height", true];
			if (option != null) {
				option.Value = this.height;
			}

			option = category.Options["ParapetHeight", true];
			if (option != null) {
				option.Value = this.parapetHeight;
			}

			option = category.Options["LeftHinge", true];
			if (option != null) {
				option.Value = this.leftHinge;
			}

			option = category.Options["AutoElementFloorOffset", true];
			if (option != null) {
				option.Value = this.autoElementFloorOffset;
			}

			option = category.Options["ElementFloorOffset", true];
			if (option != null) {
				option.Value = this.elementFloorOffset;
			}

			// The result tells whether the configuration was saved.
			return category.Configuration.PersistChanges();
		}
		#endregion

		#region [ISerializable User code]

		/// <summary>
		/// Method used to serialize objects of this class.
		/// </summary>
		/// <param name="info">Serialization Info object.</param>
		/// <param name="context">Streaming context.</param>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context) {

			base.GetObjectData(info, context);
			info.AddValue("ConstructionFile", this.constructionFile);
			info.AddValue("Construction", this.construction);
			info.AddValue("Width", this.width);
			info.AddValue("Height", this.height);
			info.AddValue("ParapetHeight", this.parapetHeight);
			info.AddValue("LeftHinge", this.leftHinge);
			info.AddValue("AutoElementFloorOffset", this.autoElementFloorOffset);
			info.AddValue("ElementFloorOffset", this.elementFloorOffset);

			info.AddValue("texTransformations", this.texTransformations);
		}
		#endregion

		#region [New User code]

		/// <summary>
		/// Loads the file stored in the component ConstructionFile.
		/// </summary>
		public void LoadConstructionFile(bool useConstructionDimensions) {
			string fullPath = this.ConstructionFile;
			// A missing file, category, loader or a null result leaves the current construction as
			// it is.
			if (!string.IsNullOrEmpty(fullPath) && System.IO.File.Exists(fullPath)) {
				Torvolio.PrilaZo.IO.IFileTypeCategory category = Torvolio.PrilaZo.IO.IOManager.IOCategories[AECCategoryType.WindowConstructions];
				if (category != null) {
					IConstructionLoader loader = category.IORegister.FindLoaderByExtension(fullPath) as IConstructionLoader;
					if (loader != null) {
						Construction constr = loader.Load(fullPath);
						if (constr != null) {
							// The loaded construction replaces the old one; texture
							// transformations are not adjusted here.
							this.construction = constr;

							if (useConstructionDimensions) {
								this.width = this.construction.Width;
								this.height = this.construction.Height;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Called when a construction has been changed or loaded, this methods adjusts
		/// the construction texture transform labels. Otherwise there may be
		/// a bug, if openings have more materials than texTransformations, which
		/// has occurred in old versions of this code.
		/// Use this method at any place where the construction material's size changes.
		/// </summary>
		/// <param name="sourceIndex">Index of transformation used copy to a new set of
		/// texture transformations (must still be free). If it points to a non-existing
		/// location, the texture transformation will be initialized using default constructor.</param>
		public void ValidateTexTransformations(int sourceIndex) {
			// Keeps one transformation per material: extras are cut from the end and missing ones
			// are added at the end.
			if (this.materials.Count == this.texTransformations.Count) {
				return;
			}
			if (this.texTransformations.Count > this.materials.Count) {
				this.texTransformations.RemoveRange(
					this.materials.Count, this.texTransformations.Count - this.materials.Count);
				return;
			}
			// Here: texTransformations.Count < this.materials.Count
			int n = this.materials.Count - this.texTransformations.Count;
			for (int i = 0; i < n; ++i) {
				// The source index is checked against the current count on every pass, so it can
				// point at an entry appended earlier. An invalid index gives default
				// transformations.
				if (sourceIndex >= 0 && sourceIndex < this.texTransformations.Count) {
					this.texTransformations.Add((Transform3D)this.texTransformations[sourceIndex].Clone());
				}
				else {
					this.texTransformations.Add(new Transform3D());
				}
			}
		}
		#endregion

		#region [Properties]

		/// <summary>
		/// The construction, which belongs to the filling's panel. The construction specifies
		/// the profile's and material's properties of the panel. It can only be changed when
		/// loaded using an IO component.
		/// </summary>
		[Torvolio.PrilaZo.Attributes.AssignableProperty(typeof(ResourceHelper), "strConstruction", Torvolio.PrilaZo.Attributes.AssignablePropertyType.ReadOnly)]
		public Construction Construction {
			get {
				return this.construction;
			}
		}

		/// <summary>
		/// The filling's width. Any change here will change the filling's size.
		/// </summary>
		[Torvolio.PrilaZo.Attributes.AssignableProperty(typeof(ResourceHelper), "strWidth", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Value)]
		public double Width {
			get {
				return this.width;
			}
			set {
				this.width = value;
			}
		}

		/// <summary>
		/// The filling's height. Any change here will change the filling's size.
		/// </summary>
		[Torvolio.PrilaZo.Attributes.AssignableProperty(typeof(ResourceHelper), "strHeight", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Value)]
		public double Height {
			get {
				return this.height;
			}
			set {
				this.height = value;
			}
		}

		/// <summary>
		/// The parapet height.
		/// </summary>
		[Torvolio.PrilaZo.Attributes.AssignableProperty(typeof(ResourceHelper), "strParapetHeight", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Value)]
		public double ParapetHeight {
			get {
				return this.parapetHeight;
			}
			set {
				this.parapetHeight = value;
			}
		}

		/// <summary>
		/// Returns true if there is no parent opening or element contour, or if the
		/// element type of the parent opening allows to choose the hinge side.
		/// </summary>
		public bool ChoosableHinge {
			get {
				BaseOpening opening = this.Parent as BaseOpening;
				// The hinge side can be chosen only for a single leaf element (hinged left or
				// right), or when there is no opening or contour.
				if (opening == null || opening.ElementContour == null ||
					opening.ElementContour.ElementType == BaseOpeningObject.OpeningObjectType.Window ||
					opening.ElementContour.ElementType == BaseOpeningObject.OpeningObjectType.SingleLeafRightHinge) {
					return true;
				}
				return false;
			}
		}
		/// <summary>
		/// Whether the hinge is on the left side.
		/// </summary>
		[Torvolio.PrilaZo.Attributes.AssignableProperty(typeof(ResourceHelper), "strLeftHinge", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Value)]
		public bool LeftHinge {
			get {
				return this.leftHinge;
			}
			set {
				this.leftHinge = value;
			}
		}

		/// <summary>
		/// Whether the distance between element and floor is calculated automatically.
		/// </summary>
		[Torvolio.PrilaZo.Attributes.AssignableProperty(typeof(ResourceHelper), "strAutoElementFloorOffset", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Value)]
		public bool AutoElementFloorOffset {
			get {
				return this.autoElementFloorOffset;
			}
			set {
				this.autoElementFloorOffset = value;
			}
		}
		/// <summary>
		/// Distance between element and floor
		/// </summary>

		[Torvolio.PrilaZo.Attributes.AssignableProperty(typeof(ResourceHelper), "strElementFloorOffset", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Value)]
		public double ElementFloorOffset {
			get {
				return this.elementFloorOffset;
			}
			set {
				this.elementFloorOffset = value;
			}
		}
		/// <summary>
		/// The List of the materials' texture transform.
		/// </summary>
		public BaseList<Transform3D> TexTransformations {
			get {
				return this.texTransformations;
			}
		}
		#endregion
	
		#region [Helpers]
		/// <summary>
		/// This method moves all horizontal edges of the polygon that run from right to left
		/// parallel by the given distance.
		/// </summary>
		/// <remarks>
		/// The argument value may be both positive and negative.
		/// </remarks>
		internal static void MoveLeftHorizontalEdgesAtRight(Poly2 poly, double distance) {
			if (poly.EdgeCount < 1) {
				return;
			}
			Line2 edge = new Line2();
			for (int i = 0; i < poly.EdgeCount; i++) {
				poly.GetEdge(i, edge);

				double dx = (edge.p2.x - edge.p1.x);
				double dy = (edge.p2.y - edge.p1.y);
				// Only edges running right to left and horizontal within 0.001 are moved. The sign
				// is flipped, so a positive distance moves them the other way from
				// MoveEdgeParallel's own direction.
				if (dx < 0.0 && CyMath.Util.NearZero(dy, 0.001)) {
					poly.MoveEdgeParallel(i, -distance);
				}
			}		
		}

		/// <summary>
		/// Makes a deep copy of this instance's and of the values of the current instance.
		/// </summary>
		void SetValuesAt(OpeningConstructionProperties destination) {
			destination.constructionFile = this.constructionFile;
			// Copies into the destination's own construction, so the two never share one.
			destination.construction.CopyValuesFrom(this.construction);

			destination.width = this.width;
			destination.height = this.height;
			destination.parapetHeight = this.parapetHeight;
			destination.leftHinge = this.leftHinge;
			destination.autoElementFloorOffset = this.autoElementFloorOffset;
			destination.elementFloorOffset = this.elementFloorOffset;
			// The list is copied into the destination's list; the destination keeps its own
			// instance.
			this.texTransformations.CopyValuesTo(destination.texTransformations);
		}
		#endregion
	}
}
