using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CaltaRa.Materials;
using Torvolio.Preview;
using System.Windows.Forms;


namespace Torvolio.CaltaRa.Elements.Support
{
	/// <summary>
	/// Properties of <see cref="BaseSupport"/>.
	/// </summary>
	[Serializable]
	public class BaseSupportProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
	{
		#region Constructors

		/// <summary>
		/// Default constructor. Initialize a new instance of the <see cref="BaseSupportProperties"/> class.
		/// </summary>
		public BaseSupportProperties()
			: this(SupportType.Rectangular)
		{			
		}

		/// <summary>
		/// Initialize a new instance of the <see cref="BaseSupportProperties"/> class.
		/// </summary>
		/// <param name="type">The support type.</param>
		public BaseSupportProperties(SupportType type)
			: this(type, false)
		{
		}

		/// <summary>
		/// Initialize a new instance of the <see cref="BaseSupportProperties"/> class.
		/// </summary>
		/// <param name="type">The support type.</param>
		/// <param name="createDefaultMaterials">
		/// Creates default materials if true.
		/// Indicates whether default materials should be created.</param>
		public BaseSupportProperties(SupportType type, bool createDefaultMaterials)
			: base(typeof(BaseSupport), (int)type)
		{
			supportType = type;
			autoHeight = true;
			// These defaults (0.3 x 0.3 x 2.8, auto height on) must match the fallbacks in
			// ReadDefaults.
			width = 0.3;
			depth = 0.3;
			height = 2.8;
			lineProps = new LineProperties();
			inTexTransform3D = new Transform3D();
			// The single-entry list holds the same instance as inTexTransform3D, so changes to the
			// field show in TextureTransformList. Every constructor must repeat this add.
			textureTransform3DList.Add(inTexTransform3D);

			if (createDefaultMaterials)
				CreateDefaultMaterials();
		}


		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">Source object.</param>
		/// <exception cref="BaseArgumentNullException">
		/// When a <c>null</c> value is passed for <c>source</c>.
		/// </exception>
		public BaseSupportProperties(BaseSupportProperties source)
			: base(source)
		{
			// The check runs after base(source), so a null source may already fail inside the base
			// constructor.
			if (null == source)
			{
				throw new BaseArgumentNullException("source",
				                                    "Trying to initialize a 'BaseSupportProperties' object using a null reference.");
			}
		
			supportType = source.SupportType;
			autoHeight = source.autoHeight;
			width = source.width;
			depth = source.depth;
			height = source.height;
			lineProps = new LineProperties(source.lineProps);
			// Line properties and the texture transform are deep-copied so that the copy does not
			// share mutable state with the source.
			inTexTransform3D = new Transform3D(source.inTexTransform3D);
			textureTransform3DList.Add(inTexTransform3D);
		}

		/// <summary>
		/// Serialization constructor.
		/// </summary>
		/// <param name="info">Information object containing serialized data.</param>
		/// <param name="context">Streaming context for the serialization process.</param>
		protected BaseSupportProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			supportType = (SupportType)info.GetValue("SupportType", typeof(SupportType));
			autoHeight = (bool)info.GetValue("AutoHeight", typeof(bool));
			width = (double)info.GetValue("Width", typeof(double));
			depth = (double)info.GetValue("Depth", typeof(double));
			height = (double)info.GetValue("Height", typeof(double));
			lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
			// The key names must match those written in GetObjectData.
			inTexTransform3D = (Transform3D)info.GetValue("TexTransform", typeof(Transform3D));
			textureTransform3DList.Add(inTexTransform3D);
		}

		#endregion

		#region Public Methods

		
		
		/// <summary>
		/// Copy values to destination.
		/// </summary>
		/// <param name="destination">Destination for copying.</param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (null == destination)
			{
				throw new BaseArgumentNullException("destination");
			}

			if (destination == this)
			{
				return;
			}

			// Cast must not fail
			BaseSupportProperties destData = (BaseSupportProperties)destination;
			if (null == destData)
			{
				throw new BaseArgumentException("Parameter has not type 'BaseSupportProperties'.", "destination");
			}

			base.CopyValuesTo(destination);
			// Values are copied into the destination's existing lineProps and transform objects,
			// keeping its list entry linked to its field.
			destData.SupportType = supportType;
			destData.autoHeight = autoHeight;
			destData.width = width;
			destData.depth = depth;
			destData.height = height;
			lineProps.CopyValuesTo(destData.lineProps);
			inTexTransform3D.CopyValuesTo(destData.inTexTransform3D);
		}


		/// <summary>
		/// Adds the specific dialog page to the dialog.
		/// </summary>
		/// <param name="args">The arguments which should be added to the page.</param>
		/// <returns><c>true</c> if the method was successful; <c>false</c> otherwise.</returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

			FireAddingDialogPages(eventArgs);

			FireAddedDialogPages(eventArgs);

			return true;
		}

		/// <summary>
		/// Method to read in the default parameters for this window.
		/// </summary>
		/// <param name="eventArgs">Information about the event.</param>
		/// <returns><c>true</c> if the given config category is okay and the method returns
		/// successful.</returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool retVal = true;

			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category != null)
			{
				// A missing option or null value falls back to the constructor default, so reading
				// an empty category restores those defaults.
				CyConfigOption option = category.Options["AutoHeight"];
				if (option != null && option.Value != null)
				{
					autoHeight = (bool)option.Value;
				}
				else
				{
					autoHeight = true;
				}

				option = category.Options["Width"];
				if (option != null && option.Value != null)
				{
					width = (double)option.Value;
				}
				else
				{
					width = 0.3;
				}

				option = category.Options["Depth"];
				if (option != null && option.Value != null)
				{
					depth = (double)option.Value;
				}
				else
				{
					depth = 0.3;
				}

				option = category.Options["Height"];
				if (option != null && option.Value != null)
				{
					height = (double)option.Value;
				}
				else
				{
					height = 2.8;
				}

				option = category.Options["TexTransform"];
				if (option != null && option.Value != null)
				{
					Matrix4 mat = (Matrix4)option.Value;
					inTexTransform3D.Matrix = mat;
				}
				else
				{
					inTexTransform3D.Matrix = Matrix4.identityMatrix;
				}

				// var LineProperties		
				lineProps.ReadDefaults(eventArgs);
			}
			else
			{
				// Without a category the size values stay as they are, but materials are still
				// filled in below.
				retVal = false;
			}

			// Update AECManager for the moment according to the first user material
			if (materials.Count == 0)
			{
				// The first stored user material for this type and support type is preferred, and
				// the database default is used only when none is stored.
				AECMaterial mat = AECManager.UserMaterials[UniqueTypeDescription, (int) supportType, 0];
				if (mat == null)
				{
					mat = AECManager.MaterialDatabase.CreateMaterial(
						AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatSupportCommon"), false, true);
				}

				materials.Add(mat);
			}

			// This can still be zero if CreateMaterial returned null and was added anyway;
			// CreateDefaultMaterials then retries.
			if (materials.Count == 0)
			{
				CreateDefaultMaterials();
			}

			return retVal;
		}

		/// <summary>
		/// Method to write the default parameters of this window if the preferences dialog is ok'ed.
		/// </summary>
		/// <param name="eventArgs">Information about the event.</param>
		/// <returns><c>true</c> if the given config category is okay and the method returns
		/// successful.</returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;

			if (category == null)
			{
				return false;
			}

			// The second argument presumably creates missing options, so each value is written
			// even on first save.
			CyConfigOption option = category.Options["AutoHeight", true];
			if (option != null)
			{
				option.Value = autoHeight;
			}

			option = category.Options["Width", true];
			if (option != null)
			{
				option.Value = width;
			}

			option = category.Options["Depth", true];
			if (option != null)
			{
				option.Value = depth;
			}

			option = category.Options["Height", true];
			if (option != null)
			{
				option.Value = height;
			}
			option = category.Options["TexTransform", true];
			if (option != null)
			{
				option.Value = inTexTransform3D.Matrix;
			}

			// var LineProperties
			lineProps.WriteDefaults(eventArgs);

			// This uses materials[0], which assumes at least one material exists; ReadDefaults
			// normally ensures it.
			AECManager.UserMaterials.Add(
				new AECMaterialContainerElement(
				UniqueTypeDescription,
				(int)supportType,
				0,
				materials[0] as AECMaterial));

			AECManager.UserMaterials.Write();


			// The result reflects only the persistence of the config, not the write of the user
			// materials.
			return category.Configuration.PersistChanges();
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Preview 3D of this dialog.
		/// </summary>
		public TorvolioPreview Preview3D { get { return previewDialog3D; } set { previewDialog3D = value; } }
		/// <summary>
		/// Gets the preview object.
		/// </summary>
		/// <value>The preview object.</value>
		public Object PreviewObject
		{
			get { return previewObject; }
		}

		/// <summary>
		/// Creates the preview object and shows it in the preview.
		/// </summary>
		public void CreatePreviewObject()
		{
			if (previewDialog3D != null)
			{
				// The preview object is created once from this instance and reused afterwards.
				if (previewObject == null)
					previewObject = new BaseSupport(this);

				// The scene is cleared first so that only the current preview object is shown.
				previewDialog3D.Scene.ClearScene();
				previewDialog3D.Scene.AddObject(previewObject.CreateVisualizationObject());
				previewDialog3D.ShowAll();
			}
		}

		/// <summary>
		/// Updates the preview object.
		/// </summary>
		/// <param name="eventArgs">Event Args</param>
		/// <remarks>
		/// Creates the preview object if none exists.
		/// </remarks>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (previewDialog3D != null)
			{
				if (previewObject == null)
					previewObject = new BaseSupport(this);
				else
					previewObject.ApplyDataToObject(this, eventArgs);

				previewDialog3D.Scene.ClearScene();
				previewDialog3D.Scene.AddObject(previewObject.GetVisualizationObject());
				previewDialog3D.Refresh();
			}
		}


		/// <summary>
		/// ICloneable.Clone
		/// Implementation of the ICloneable interface.
		/// </summary>
		/// <returns>Reference to the clone.</returns>
		/// <include file='CyAEC.doc' path='/CyAEC/Elements/CopyCtrs/Clone/*'/>
		public override Object Clone()
		{
			return new BaseSupportProperties(this);
		}

		#endregion

		#region ISerializable Interface

		/// <summary>
		/// ISerializable.GetObjectData
		/// Implementation of the ISerializable interface. Use this function
		/// to serialize non-public variables.
		/// </summary>
		/// <param name="info">Serialization information object.</param>
		/// <param name="context">Serialization context.</param>
		/// <include file='CyAEC.doc' path='/CyAEC/Elements/Serialization/GetObjectData/*'/>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Serialize private variables
			base.GetObjectData(info, context);

			info.AddValue("SupportType", supportType);
			info.AddValue("AutoHeight", autoHeight);
			info.AddValue("Width", width);
			info.AddValue("Depth", depth);
			info.AddValue("Height", height);
			info.AddValue("LineProps", lineProps);
			info.AddValue("TexTransform", inTexTransform3D);

		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the support type.
		/// </summary>
		[AssignableProperty(
			typeof(ResourceHelper),
			"strSupportType",
			AssignablePropertyType.Style)]
		public SupportType SupportType
		{
			get { return supportType; }
			set { supportType = value; }
		}

		/// <summary>
		/// Gets or sets the automatic height.
		/// </summary>
		[AssignableProperty(
			typeof(ResourceHelper),
			"strAutoHeight",
			AssignablePropertyType.Style)]
		public bool AutoHeight
		{
			get { return autoHeight; }
			set { autoHeight = value; }
		}

		/// <summary>
		/// Gets or sets the width.
		/// </summary>
		[AssignableProperty(
			typeof(ResourceHelper),
			"strWidth",
			AssignablePropertyType.Style)]
		public double Width
		{
			get { return width; }
			set { width = value; }
		}
		/// <summary>
		/// Gets or sets the depth.
		/// </summary>
		[AssignableProperty(
			typeof(ResourceHelper),
			"strDepth",
			AssignablePropertyType.Style)]
		public double Depth
		{
			get { return depth; }
			set { depth = value; }
		}

		/// <summary>
		/// Gets or sets the height.
		/// </summary>
		[AssignableProperty(
			typeof(ResourceHelper),
			"strHeight",
			AssignablePropertyType.Style)]
		public double Height
		{
			get { return height; }
			set { height = value; }
		}

		/// <summary>
		/// Gets the outer point line props.
		/// </summary>
		[AssignableProperty(
			typeof(ResourceHelper),
			"strContourLineProps",
			AssignablePropertyType.Geometry)]
		public LineProperties LineProps
		{
			get { return lineProps; }
		}

		/// <summary>
		/// Gets the in texture transform3 D.
		/// </summary>
		[AssignableProperty(
			typeof(ResourceHelper),
			"strTextureTransform",
			AssignablePropertyType.Material)]
		public Transform3D TextureTransform
		{
			get
			{
				return inTexTransform3D;
			}
		}
		
		/// <summary>
		/// Return the first material of the material list.
		/// </summary>
		[AssignableProperty(
		typeof(ResourceHelper),
		"strMaterial",
		AssignablePropertyType.Material)]
		public IAECMaterial Material
		{
			get
			{
			    if (Materials.Count > 0)
			    {
			        return Materials[0];
			    }

			    // With no materials a shared default is returned; it is not added to the list.
			    return AECMaterial.Default;
			}
		}

	
		/// <summary>
		/// Method to create default materials for the support.
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			if (materials.Count > 0)
			{
				// Visualization materials are disposed before the list is cleared so that their
				// resources are released.
				materials.DisposeVisuMaterials();
				materials.Clear();
			}

			AECMaterial aecMat = AECManager.MaterialDatabase.CreateMaterial(
				AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatSupportCommon"),
				false, true);
			if (aecMat != null)
			{
				materials.Add(aecMat);
			}
		}

		/// <summary>
		/// The in texture transform3 D.
		/// </summary>
		public override CyMath.Collections.Transform3DList TextureTransformList
		{
			get { return textureTransform3DList; }
		}
				
		#endregion

		#region Private Methods

		/// <summary>
		/// Texture transform.
		/// </summary>
		private readonly Torvolio.CyMath.Collections.Transform3DList textureTransform3DList =
			new Torvolio.CyMath.Collections.Transform3DList(1);
		#endregion

		#region Private Data-Members
		/// <summary>
		/// Support type.
		/// </summary>
		private SupportType supportType;

		/// <summary>
		/// Indicates whether the support should have an automatic height.
		/// </summary>
		private bool autoHeight;
		/// <summary>
		/// Width.
		/// </summary>
		private double width;

		/// <summary>
		/// Depth.
		/// </summary>
		private double depth;

		/// <summary>
		/// Height.
		/// </summary>
		private double height;

		/// <summary>
		/// Line properties.
		/// </summary>
		private readonly LineProperties lineProps;

		/// <summary>
		/// Texture transform.
		/// </summary>
		private readonly Transform3D inTexTransform3D;

		/// <summary>
		/// Preview dialog 3D.
		/// </summary>
		private TorvolioPreview previewDialog3D;

		/// <summary>
		/// Preview Object.
		/// </summary>
		private BaseSupport previewObject = null;
		#endregion
	}
}
