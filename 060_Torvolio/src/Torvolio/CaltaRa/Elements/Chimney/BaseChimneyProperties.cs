/*
 * Holds the editable settings of a chimney element and moves them between the dialog, the user
 * configuration, binary serialization and a 3D preview. The constructors, ReadDefaults and the
 * serialization constructor fill the same fields, and GetObjectData must write exactly the keys
 * the serialization constructor reads. Materials and texture transforms are kept as parallel
 * lists: index 0 is the outer surface, and each later entry belongs to the story at the same
 * position minus one in listStoriesGuids. UpdateMaterials rebuilds those entries when the story
 * set changes. The preview methods build a BaseChimney from the dialog data on first use and
 * redraw it in the attached preview scene.
 */
namespace Torvolio.CaltaRa.Elements.Chimney
{
	using System;
	using System.Collections.Generic;
	using System.Drawing.Design;
	using System.Runtime.Serialization;

	using System.Windows.Forms;

	using PrilaZo;
	using PrilaZo.Attributes;
	using PrilaZo.Configuration;
	using PrilaZo.IO;

	using CyMath;
	using CyMath.Collections;

	using CyCore;
	using CyCore.Collections;
	using CyCore.V2D;
	using CyCore.Serialization;

	using CyGUI.Base;
	using CyGUI.Controls;
	using CyGUI.Drawing;

	using CaltaRa;
	using CaltaRa.Collections;
	using CaltaRa.Materials;

	using Preview;
	using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;


	/// <summary>
	/// Holds the properties of a chimney.
	/// </summary>
	[Serializable]
	[ClassVersion(3)] // Ver. 8.0.4: new version number
	public class BaseChimneyProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
	{
		#region Private member field
		private double doubleWidth;
		private double doubleDepth;
		private double doubleRotation;
		private bool boolFixedHeight;
		private double doubleHeight;
		private double doubleRidgeHeight;
		private int intFluesCount;
		private double doubleFlue;
		private bool boolVentilation;
		private double doubleVentiAnchorage;
		private bool boolShowSymbol;
		/// <summary>
		/// Symbol geometry; it is replaced whenever a symbol file loads, and stays null until a
		/// symbol is set or loaded.
		/// </summary>
		private V2DObjectList cadv2DObjListSymbol;
		private string strSymbolFile;
		private LineProperties lineProps;
		/// <summary>
		/// Parallel to the material list: entry 0 goes with the outer material and entry i with
		/// material i, so ReadDefaults and WriteDefaults need at least two entries.
		/// </summary>
		private Transform3DList listTextureTransform;
		/// <summary>
		/// Story identifiers in the order of materials 1 and up; a single Guid.Empty entry is a
		/// placeholder that UpdateMaterials swaps for the first real story.
		/// </summary>
		private GuidCollList listStoriesGuids;
		/// <summary>
		/// Not serialized or written to the configuration; the serialization constructor resets it
		/// to -1 and only CopyValue carries it over.
		/// </summary>
		private int intDefaultMaterialStoryID;

		private TorvolioPreview torvolioPreview;
		/// <summary>
		/// Preview instance created on demand by CreatePreviewObject or UpdatePreviewObject, and
		/// exposed through PreviewObject.
		/// </summary>
		private BaseChimney chimney;

		#endregion


		#region Constructor and Destructor
		/// <summary>
		/// Default constructor
		/// </summary>
		public BaseChimneyProperties() : this(false) { }


		/// <summary>
		/// Initializes a BaseChimneyProperties object.
		/// </summary>
		/// <param name="createDefaultMaterials">
		/// True, if the material one by default must be created.(default: false)
		/// </param>
		public BaseChimneyProperties(bool createDefaultMaterials) :
			base(typeof(BaseChimney), 0)
		{
			// These defaults match the fallback values used by ReadDefaults, so a missing
			// configuration entry gives the same chimney as a fresh object.
			DataVersion = 3; // Ver. 8.0.4: new version number
			doubleWidth = 0.6;
			doubleDepth = 0.6;
			doubleRotation = 0d;
			boolFixedHeight = false;
			doubleHeight = 2.8;
			doubleRidgeHeight = 0d;
			intFluesCount = 1;
			doubleFlue = 0.4;
			boolVentilation = false;
			doubleVentiAnchorage = 0.1;
			boolShowSymbol = false;
			cadv2DObjListSymbol = null;
			strSymbolFile = string.Empty; // Ver. 8.0.4: new member
			lineProps = new LineProperties();
			// Two transforms, one for the outer material and one for the inner material, matching
			// the two materials made by CreateDefaultMaterials.
			listTextureTransform = new Transform3DList(2);
			listTextureTransform.Add(new Transform3D());
			listTextureTransform.Add(new Transform3D());
			listStoriesGuids = new GuidCollList();
			// The placeholder pairs with material index 1 until UpdateMaterials receives the real
			// stories.
			listStoriesGuids.Add(Guid.Empty);	// Ver. 8.0.0: add the item
			intDefaultMaterialStoryID = -1;

			if (createDefaultMaterials == true)
				this.CreateDefaultMaterials();
		}

		/// <summary>
		/// Initializes a new instance of a BaseChimneyProperties by specifing another BaseChimneyProperties.
		/// </summary>
		/// <param name="source">
		/// A reference to a <see cref="BaseChimneyProperties"/> ob. 
		/// </param>
		public BaseChimneyProperties(BaseChimneyProperties source) : base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException(
					"source",
					"Trying to initialize a 'BaseChimneyProperties' object using a null reference.");

			// The base copy constructor runs first. At this point lineProps and
			// listTextureTransform are still null, so CopyValue creates new instances instead of
			// copying into existing ones.
			CopyValue(source, this);
		}

		protected BaseChimneyProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// The key names here must stay in step with GetObjectData. Note the lower-case
			// "flueDimension" and the key "VentilationWidth" for the ventilation anchorage field.
			this.doubleWidth = info.GetDouble("Width");
			this.doubleDepth = info.GetDouble("Depth");
			this.doubleRotation = info.GetDouble("Rotation");
			this.boolFixedHeight = info.GetBoolean("FixedHeight");
			this.doubleHeight = info.GetDouble("Height");
			this.doubleRidgeHeight = info.GetDouble("RidgeHeight");
			this.intFluesCount = info.GetInt32("FluesCount");
			this.doubleFlue = info.GetDouble("flueDimension");
			this.boolVentilation = info.GetBoolean("Ventilation");
			this.doubleVentiAnchorage = info.GetDouble("VentilationWidth");
			this.boolShowSymbol = info.GetBoolean("UseSymbol");
			this.cadv2DObjListSymbol = (V2DObjectList)info.GetValue("Symbol", typeof(V2DObjectList));
			// DataVersion is read by the base constructor, so it already holds the stored version.
			// Data older than version 3 has no "SymbolFile" entry, and reading that key would
			// fail.
			if (this.DataVersion >= 3)  // Ver. 8.0.4: diagnosing the version
				this.strSymbolFile = (string)info.GetValue("SymbolFile", typeof(string));
			else
				this.strSymbolFile = string.Empty;
			this.lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
			this.listTextureTransform = (Transform3DList)info.GetValue("TextureTransform", typeof(Transform3DList));
			// Version 0 data has no "StoriesGuids"; the field then starts with a single Guid.Empty
			// entry, as in the default constructor.
			if (this.DataVersion >= 1) // support for Data Version 1 
				this.listStoriesGuids = (GuidCollList)info.GetValue("StoriesGuids", typeof(GuidCollList));
			else
			{
				this.listStoriesGuids = new GuidCollList();
				this.listStoriesGuids.Add(Guid.Empty);
			}
			// This value is not stored, so every deserialized object starts with no default
			// material story.
			this.intDefaultMaterialStoryID = -1;
		}

		#endregion


		#region Public properties
		/// <summary>
		/// Gets or sets a value indicating whether the chimney has a fixed height.
		/// </summary>
		/// <value>
		/// <b>True</b>, if the chimney has a fixed height.
		/// </value>
		[AssignableProperty(typeof(ResourceHelper), "strFixedHeight")]
		public bool FixedHeight
		{
			get { return this.boolFixedHeight; }
			set { this.boolFixedHeight = value; }
		}


		/// <summary>
		/// Gets or sets the width of the flat chimney.
		/// </summary>
		/// <value>
		/// The width of the flat chimney.
		/// </value>
		[AssignableProperty(typeof(ResourceHelper), "strWidth")]
		public double Width
		{
			get { return this.doubleWidth; }
			set { this.doubleWidth = value; }
		}


		/// <summary>
		/// Gets or sets the depth of the flat chimney.
		/// </summary>
		/// <value>
		/// The depth of the flat chimney.
		/// </value>
		[AssignableProperty(typeof(ResourceHelper), "strDepth")]
		public double Depth
		{
			get { return this.doubleDepth; }
			set { this.doubleDepth = value; }
		}


		/// <summary>
		/// Gets or sets the height of the chimney.
		/// </summary>
		/// <value>
		/// The height of the chimney.
		/// </value>
		[AssignableProperty(typeof(ResourceHelper), "strHeight")]
		public double Height
		{
			get { return this.doubleHeight; }
			set { this.doubleHeight = value; }
		}


		/// <summary>
		/// Gets or sets the chimney opening property 'ridge height'.
		/// </summary>
		/// <value>
		/// The chimney's ridge height.
		/// </value>
		[AssignableProperty(typeof(ResourceHelper), "strRidgeHeight")]
		public double RidgeHeight
		{
			get { return this.doubleRidgeHeight; }
			set { this.doubleRidgeHeight = value; }
		}


		/// <summary>
		/// Gets or sets the chimney opening property 'rotation'.
		/// </summary>
		/// <value>
		/// The chimney's rotation angle.
		/// </value>
		[AssignableProperty(typeof(ResourceHelper), "strRotation")]
		public double Rotation
		{
			get { return this.doubleRotation; }
			set { this.doubleRotation = value; }
		}

		/// <summary>
		/// Serialized under the key "flueDimension" and stored in the configuration as
		/// "FlueDimension".
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strFluesDimension")]
		public double FlueDimension
		{
			get { return this.doubleFlue; }
			set { this.doubleFlue = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether the chimney has a ventilation.
		/// </summary>
		/// <value>
		/// <b>True</b>, if ventilation is desired.
		/// </value>
		[AssignableProperty(typeof(ResourceHelper), "strVentilation")]
		public bool WithVentilation
		{
			get { return this.boolVentilation; }
			set { this.boolVentilation = value; }
		}


		/// <summary>
		/// Backed by the ventilation anchorage field. It has no AssignableProperty attribute,
		/// unlike its neighbours.
		/// </summary>
		public double VentilationWidth
		{
			get { return this.doubleVentiAnchorage; }
			set { this.doubleVentiAnchorage = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strFluesCount")]
		public int FluesCount
		{
			get { return this.intFluesCount; }
			set { this.intFluesCount = value; }
		}


		/// <summary>
		/// Gets or sets a value indicating whether the chimney symbol is shown.
		/// </summary>
		/// <value>
		/// <b>True</b>, if the chimney symbol is shown.
		/// </value>
		[AssignableProperty(typeof(ResourceHelper), "strShowSymbol")]
		public bool UseSymbol
		{
			get { return this.boolShowSymbol; }
			set { this.boolShowSymbol = value; }
		}


		[AssignableProperty(typeof(ResourceHelper),
			"strContourLineProps", AssignablePropertyType.CheckBox)]
		public LineProperties LineProps
		{
			// Read-only reference; callers change the contained line settings in place.
			get { return this.lineProps; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strTextureTransform",
			AssignablePropertyType.ListBox)]
		public override Transform3DList TextureTransformList
		{
			get
			{
				return this.listTextureTransform;
			}
		}


		/// <summary>
		/// Setting this directly does not change SymbolFile, so the two can differ until SymbolFile
		/// is assigned again.
		/// </summary>
		public V2DObjectList Symbol
		{
			get { return this.cadv2DObjListSymbol; }
			set { this.cadv2DObjListSymbol = value; }
		}


		[AssignableProperty(typeof(ResourceHelper), "strSymbol")]
		public string SymbolFile
		{
			get { return this.strSymbolFile; }
			// Assigning a path also tries to load the symbol geometry. A relative path such as
			// "sym\a.x" is first turned into an absolute path using the AEC register's default
			// paths. If no loader matches the extension, or loading returns null, only the path
			// changes and Symbol keeps its old geometry.
			set
			{
				// Ver. 8.0.4 Beginn - new assignment methode
				IORegister torvolioIORegister = IOManager.IORegistry[CyFileType.AEC];
				// Without an AEC register the path cannot be resolved or loaded, so it is stored
				// as given.
				if (torvolioIORegister == null)
				{
					this.strSymbolFile = value;
					return;
				}
				if (PathListItem.IsRelativePath(value))
					this.strSymbolFile = torvolioIORegister.DefaultPaths.GetAbsolutePath(value);
				else
					this.strSymbolFile = value;
				SymbolLoader torvolioSymbolLoader = torvolioIORegister.FindLoaderByExtension(this.strSymbolFile) as SymbolLoader;
				if (torvolioSymbolLoader != null)
				{
					PersistentSymbol torvolioPersistentSymbol = torvolioSymbolLoader.LoadSymbol(this.strSymbolFile);
					if (torvolioPersistentSymbol != null)
						this.cadv2DObjListSymbol = torvolioPersistentSymbol.V2DObjects;
				}
				// Ver. 8.0.4 End
			}
		}


		public int DefaultMaterialStoryID
		{
			get { return this.intDefaultMaterialStoryID; }
			set { this.intDefaultMaterialStoryID = value; }
		}


		public TorvolioPreview Preview3D
		{
			set { this.torvolioPreview = value; }
			get { return this.torvolioPreview; }
		}

		public object PreviewObject
		{
			get { return this.chimney; }
		}
		#endregion


		#region Helper function
		/// <summary>
		/// Deep-copies every chimney field from source to destination. Symbol gets its own
		/// V2DObjectList and the story list is cloned, so later edits to one object do not reach
		/// the other.
		/// </summary>
		private void CopyValue(BaseChimneyProperties source,
			BaseChimneyProperties destination)
		{
			destination.Width = source.doubleWidth;
			destination.Depth = source.doubleDepth;
			destination.Rotation = source.doubleRotation;
			destination.FixedHeight = source.boolFixedHeight;
			destination.Height = source.doubleHeight;
			destination.RidgeHeight = source.doubleRidgeHeight;
			destination.FluesCount = source.intFluesCount;
			destination.FlueDimension = source.doubleFlue;
			destination.WithVentilation = source.boolVentilation;
			destination.VentilationWidth = source.doubleVentiAnchorage;
			// The field is assigned directly. For SymbolFile below, this also skips the loading
			// the property setter would do, since the copied Symbol already holds the geometry.
			destination.boolShowSymbol = source.boolShowSymbol;
			if (source.cadv2DObjListSymbol != null)
				destination.cadv2DObjListSymbol = new V2DObjectList(source.cadv2DObjListSymbol);
			else
				destination.cadv2DObjListSymbol = null;
			destination.strSymbolFile = source.strSymbolFile;
			// An existing LineProperties object is updated in place, so references other code
			// holds to destination.LineProps stay valid. The texture transform list below is
			// handled the same way.
			if (destination.lineProps == null)
				destination.lineProps = new LineProperties(source.lineProps);
			else
				destination.lineProps.CopyValuesFrom(source.lineProps);
			if (destination.listTextureTransform == null)
				destination.listTextureTransform = new Transform3DList(source.listTextureTransform);
			else
				destination.listTextureTransform.CopyValuesFrom(source.listTextureTransform);
			// Clone is called unguarded; the source list is always set by every constructor.
			destination.listStoriesGuids = (GuidCollList)source.listStoriesGuids.Clone();
			destination.intDefaultMaterialStoryID = source.intDefaultMaterialStoryID;
		}


		/// <summary>
		/// Copies the values of this object to the specified destination object.
		/// </summary>
		/// <param name="destination">The object receiving the values.</param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			// Copying onto itself is a no-op. Any destination that is not a BaseChimneyProperties
			// is rejected before the base values are touched.
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			if (destination == this)
				return;

			BaseChimneyProperties chimneyDestination = destination as BaseChimneyProperties;
			if (chimneyDestination == null)
				throw new BaseArgumentException(
					"Parameter has not type 'BaseChimneyProperties'.", "destination");

			// The base values are copied first, and then the chimney-specific fields.
			base.CopyValuesTo(destination);
			CopyValue(this, chimneyDestination);
		}
		#endregion


		#region ICyDialogPageProvider interface implementation
		/// <summary>
		/// Adds the dialog pages to the output list.
		/// </summary>
		/// <param name="args">A collection that contains the dialog pages.</param>
		/// <returns>
		/// <b>true</b> if the returning dialog pages are valid; <b>false</b>, if not.
		/// </returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			// This provider adds no pages of its own. It raises the adding and added events so
			// that subscribers can contribute pages, and it always reports success.
			AddDialogPagesEventArgs eventargs = new AddDialogPagesEventArgs(args);
			base.FireAddingDialogPages(eventargs);

			base.FireAddedDialogPages(eventargs);

			return true;
		}
		#endregion


		#region ICyDialogDefaultsProvider interface implementation
		/// <summary>
		/// Reads the default values.
		/// </summary>
		/// <param name="eventArgs">Describes the dialog defaults event arguments.</param>
		/// <returns>
		/// A value indicating if the reading actions processed successfully.
		/// </returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Each value falls back to the constructor default when the key is missing. Nothing is
			// read when the category is null, but the material list is still filled below.
			CyConfigCategory aecConfig = eventArgs.ConfigCategory;
			if (aecConfig != null)
			{
				// Chimney configurations
				this.doubleWidth = aecConfig.GetValue("Width", 0.6);
				this.doubleDepth = aecConfig.GetValue("Depth", 0.6);
				this.doubleRotation = aecConfig.GetValue("Rotation", 0d);
				this.boolFixedHeight = aecConfig.GetValue("FixedHeight", false);
				this.doubleHeight = aecConfig.GetValue("Height", 2.8);
				this.doubleRidgeHeight = aecConfig.GetValue("RidgeHeight", 0d);
				this.intFluesCount = aecConfig.GetValue("FluesCount", 1);
				this.doubleFlue = aecConfig.GetValue("FlueDimension", 0.4);
				this.boolVentilation = aecConfig.GetValue("WithVentilation", false);
				this.doubleVentiAnchorage = aecConfig.GetValue("VentilationWidth", 0.1);
				this.boolShowSymbol = aecConfig.GetValue("UseSymbol", false);
				// Ver. 8.0.4 Beginn
				this.strSymbolFile = aecConfig.GetValue("SymbolFile", string.Empty);
				// If a symbol file is configured, the loader is chosen by file extension. Symbol
				// is replaced only when a loader is found and returns a symbol.
				if (string.IsNullOrEmpty(this.strSymbolFile) == false)
				{
					IORegister torvolioIORegister = IOManager.IORegistry[CyFileType.AEC];
					SymbolLoader torvolioSymbolLoader = torvolioIORegister.FindLoaderByExtension(this.strSymbolFile) as SymbolLoader;
					if (torvolioSymbolLoader != null)
					{
						PersistentSymbol torvolioPersistentSymbol = torvolioSymbolLoader.LoadSymbol(this.strSymbolFile);
						if (torvolioPersistentSymbol != null)
							this.cadv2DObjListSymbol = torvolioPersistentSymbol.V2DObjects;
					}
				}
				// Ver. 8.0.4 End
				CyConfigOption outerTextureTransformNode = aecConfig.Options["OuterTextureTransform"];
				// If the option is missing or does not hold a Matrix4, the identity matrix is
				// used, so the outer and inner texture transforms always end up with a valid
				// matrix.
				Matrix4 outerMatrix = (outerTextureTransformNode == null ? null : outerTextureTransformNode.Value as Matrix4);
				this.listTextureTransform[0].Matrix = outerMatrix ?? Matrix4.identityMatrix;

				CyConfigOption innerTextureTransformNode = aecConfig.Options["InnerTextureTransform"];
				Matrix4 innerMatrix = (innerTextureTransformNode == null ? null : innerTextureTransformNode.Value as Matrix4);
				this.listTextureTransform[1].Matrix = innerMatrix ?? Matrix4.identityMatrix;
			}

			// Only an empty material list is filled. Materials are added in ChimneyMaterial order,
			// Outer then Inner. A user material saved by WriteDefaults comes first; otherwise the
			// database default named "aecMatChimney" plus the enum name is used, the same names
			// that CreateDefaultMaterials uses.
			if (this.materials.Count == 0)
			{
				Array materialEnumValues = Enum.GetValues(typeof(ChimneyMaterial));
				for (int i = 0; i < materialEnumValues.Length; ++i)
				{
					AECMaterial userMat = AECManager.UserMaterials[this.UniqueTypeDescription, this.subType, i];
					if (userMat == null)
					{
						userMat = AECManager.MaterialDatabase.CreateMaterial(
							AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatChimney" + materialEnumValues.GetValue(i)), 
							false, true);
					}
					base.Materials.Add(userMat);
				}
			}

			// The return value only reports whether a configuration category was present; it does
			// not report whether the materials were found.
			return (aecConfig != null);
		}


		/// <summary>
		/// Mirrors ReadDefaults under the same keys, so values written here come back through
		/// ReadDefaults.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory aecConfig = eventArgs.ConfigCategory;
			if (aecConfig == null) return false;

			aecConfig.SetValue("Width", this.doubleWidth);
			aecConfig.SetValue("Depth", this.doubleDepth);
			aecConfig.SetValue("Rotation", this.doubleRotation);
			aecConfig.SetValue("FixedHeight", this.boolFixedHeight);
			aecConfig.SetValue("Height", this.doubleHeight);
			aecConfig.SetValue("RidgeHeight", this.doubleRidgeHeight);
			aecConfig.SetValue("FluesCount", this.intFluesCount);
			aecConfig.SetValue("FlueDimension", this.doubleFlue);
			aecConfig.SetValue("WithVentilation", this.boolVentilation);
			aecConfig.SetValue("VentilationWidth", this.doubleVentiAnchorage);
			aecConfig.SetValue("UseSymbol", this.boolShowSymbol);
			aecConfig.SetValue("SymbolFile", this.strSymbolFile);
			// The outer and inner matrices are stored as option values. They come from texture
			// transform entries 0 and 1.
			CyConfigOption cfgOption = aecConfig.Options["OuterTextureTransform", true];
			if (cfgOption != null)
				cfgOption.Value = this.listTextureTransform[0].Matrix;
			cfgOption = aecConfig.Options["InnerTextureTransform", true];
			if (cfgOption != null)
				cfgOption.Value = this.listTextureTransform[1].Matrix;

			// One user material is stored per ChimneyMaterial value, taken from materials 0 and 1
			// under this type description and sub type. The user material list is written out
			// before the configuration is persisted.
			Array materialEnumValues = Enum.GetValues(typeof(ChimneyMaterial));
			for (int i = 0; i < materialEnumValues.Length; ++i)
			{
				AECManager.UserMaterials.Add(
					new AECMaterialContainerElement(
					this.UniqueTypeDescription, this.subType, i, this.materials[i] as AECMaterial));
			}
			AECManager.UserMaterials.Write();

			// The result reflects only whether the configuration changes were persisted.
			return (aecConfig.Configuration.PersistChanges());
		}
		#endregion


		#region ICyDialogPreviewProvider interface implementation
		/// <summary>
		/// Does nothing until a preview is attached through Preview3D. Otherwise it clears the
		/// scene, adds a newly created visualization of the chimney and shows the whole scene.
		/// </summary>
		public void CreatePreviewObject()
		{
			if (this.torvolioPreview != null)
			{
				if (this.chimney == null)
					this.chimney = new BaseChimney(
						null, this.Parent as BaseChimney, this.DialogDataObjects);
				this.torvolioPreview.Scene.ClearScene();
				this.torvolioPreview.Scene.AddObject(this.chimney.CreateVisualizationObject());
				this.torvolioPreview.ShowAll();
			}
		}


		/// <summary>
		/// The first call creates the chimney from the current dialog data. Later calls push the
		/// changed data into the existing chimney with ApplyDataToObject, then show its
		/// visualization object again and refresh the view.
		/// </summary>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (this.torvolioPreview != null)
			{
				if (this.chimney == null)
					this.chimney = new BaseChimney(
						null, this.Parent as BaseChimney, this.DialogDataObjects);
				else
					this.chimney.ApplyDataToObject(
						this as CyDialogData, eventArgs);
				this.torvolioPreview.Scene.ClearScene();
				this.torvolioPreview.Scene.AddObject(this.chimney.GetVisualizationObject());
				this.torvolioPreview.Refresh();
			}
		}
		#endregion


		#region Public member functions

		/// <summary>
		/// Re-maps the per-story materials and texture transforms to a new story list, keeping
		/// entry 0 unchanged. For example, with old stories [A, B], materials [outer, mA, mB] and
		/// new stories [B, C]: B reuses mB, C gets a clone of mA, and mA, which is no longer used,
		/// has its visual material disposed. The result is [outer, mB, mA-clone].
		/// </summary>
		public void UpdateMaterials(GuidCollList stories)
		{
			// The Guid.Empty placeholder is taken to be the first new story, so its material is
			// reused instead of cloned. This step reads stories[0], so stories must then hold at
			// least one entry.
			if (this.listStoriesGuids.Count > 0 && this.listStoriesGuids[0] == Guid.Empty)
				this.listStoriesGuids[0] = stories[0];

			// Returns early only when both lists have the same length and match element by
			// element; the first mismatch breaks out and falls through to the rebuild.
			if (stories.Count == this.listStoriesGuids.Count)
			{
				for (int i = 0; i < stories.Count; i++)
				{
					if (stories[i] != this.listStoriesGuids[i])
						break;
					if (i == stories.Count - 1)
						return;
				}
			}

			// After this loop, mListCopy[k] and trListCopy[k] belong to old story
			// listStoriesGuids[k], because material k+1 belongs to story k.
			AECMaterialList mListCopy = new AECMaterialList(this.listStoriesGuids.Count);
			Transform3DList trListCopy = new Transform3DList(this.listStoriesGuids.Count);
			for (int i = 1; i < this.materials.Count; i++)
			{
				mListCopy.Add(this.materials[i]);
				trListCopy.Add(this.listTextureTransform[i]);
			}
			this.materials.RemoveRange(1, this.materials.Count - 1);
			this.listTextureTransform.RemoveRange(1, this.listTextureTransform.Count - 1);
			// It starts out holding every old story material; each reused one is removed, and what
			// remains at the end is disposed.
			AECMaterialList deleteList = mListCopy.Clone() as AECMaterialList;

			for (int i = 0; i < stories.Count; i++)
			{
				int index = this.listStoriesGuids.IndexOf(stories[i]);
				if (index >= 0)
				{
					this.materials.Add(mListCopy[index]);
					this.listTextureTransform.Add(trListCopy[index]);
					deleteList.Remove(mListCopy[index]);
				}
				else
				{
					// A new story gets a clone of the first old story's material, with its own
					// visual material and a reset visual material index, along with a clone of
					// that story's texture transform.
					AECMaterial copyMat = mListCopy[0].Clone() as AECMaterial;
					copyMat.CloneVisuMaterial();
					copyMat.ResetVisuMaterialIndex();
					this.materials.Add(copyMat);
					this.listTextureTransform.Add(trListCopy[0].Clone() as Transform3D);
				}
			}

			foreach (IAECMaterial mat in deleteList)
				mat.DisposeVisuMaterial();

			// The new order is saved only after the materials are rebuilt, so the next call
			// compares against these stories.
			this.listStoriesGuids.Clear();
			this.listStoriesGuids.AddRange(stories);
		}

		public override object Clone()
		{
			return new BaseChimneyProperties(this);
		}


		public override void GetObjectData(
			SerializationInfo info,
			StreamingContext  context)
		{
			// The object is always written in the current format, so the version checks in the
			// serialization constructor find the "SymbolFile" and "StoriesGuids" entries written
			// below.
			this.DataVersion = 3;	// Ver. 8.0.4 - increase data version

			base.GetObjectData(info, context);

			info.AddValue("Width", this.doubleWidth);
			info.AddValue("Depth", this.doubleDepth);
			info.AddValue("Rotation", this.doubleRotation);
			info.AddValue("FixedHeight", this.boolFixedHeight);
			info.AddValue("Height", this.doubleHeight);
			info.AddValue("RidgeHeight", this.doubleRidgeHeight);
			info.AddValue("FluesCount", this.intFluesCount);
			info.AddValue("flueDimension", this.doubleFlue);
			info.AddValue("Ventilation", this.boolVentilation);
			info.AddValue("VentilationWidth", this.doubleVentiAnchorage);
			info.AddValue("UseSymbol", this.boolShowSymbol);
			info.AddValue("Symbol", this.cadv2DObjListSymbol);
			info.AddValue("SymbolFile", this.strSymbolFile);
			info.AddValue("LineProps", this.lineProps);
			info.AddValue("TextureTransform", this.listTextureTransform);
			info.AddValue("StoriesGuids", this.listStoriesGuids);
		}


		/// <summary>
		/// Disposes the visual materials of any existing entries before clearing the list. It then
		/// adds the outer material and then the inner material, in the order given by
		/// ChimneyMaterial. A material that the database does not create is left out.
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			// Dispose all old visu materials
			if (this.materials.Count > 0)
			{
				this.materials.DisposeVisuMaterials();
				this.materials.Clear();
			}

			AECMaterial material = AECManager.MaterialDatabase.CreateMaterial(
				AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatChimneyOuter"), false, true);
			if (material != null)
				this.materials.Add(material);

			material = AECManager.MaterialDatabase.CreateMaterial(
				AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatChimneyInner"), false, true);
			if (material != null)
				this.materials.Add(material);
		}
		#endregion


		#region Enumeration
		/// <summary>
		/// The values are used as material list indices and, by name, to build the default material
		/// names in ReadDefaults.
		/// </summary>
		public enum ChimneyMaterial
		{
			Outer = 0,
			Inner
		} 
		#endregion
	}  // End of class BaseChimneyProperties
}  // End of namespace Torvolio.CyAEC.Elements.Chimney
