/*
 * Holds the editable settings of a terrain path element: its outline polygon, width, height above
 * ground, depth below ground, line and hatch fill styles, a texture transform and its materials.
 * An instance is built with defaults, copied from another instance, or restored from serialized
 * data, where the data version decides how the fill and the two heights are read. The dialog
 * framework uses the same object for three jobs: loading and saving user defaults through a
 * configuration category and the user material store, raising page events, and driving a 3D
 * preview built as a TerrainElementPath from these settings. The texture transform is also the
 * entry this class places in the list returned by TextureTransformList.
 */
using System;
using System.Drawing.Drawing2D;

using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Public;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Hatchures;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCatalog;
using Torvolio.CaltaRa.Materials;

namespace  Torvolio.CaltaRa.Elements.Terrain
{
	/// <summary>
	/// Class TerrainElementPathProperties is used to hold all properties of
	/// TerrainElementPath.
	/// </summary>
	[Serializable, ClassVersion(11)]
	public class TerrainElementPathProperties : AECProperties,
		ICyDialogPageProvider,
		ICyDialogDefaultsProvider,
		ICyDialogPreviewProvider
	{
		#region === constructors, serialization, copy methods ====================

		/// <summary>
		/// Default constructor. Initializes member variables to a default state.
		/// </summary>
		public TerrainElementPathProperties()
			: this(false)
		{
			// default shape: a simple rectangle
			poly.Points.Add(new Vector3(-1.0, 1.5, 0.0));
			// The four corners form a 2 by 3 rectangle centred on the origin at z = 0, listed
			// clockwise when y points up. The chained constructor created the polygon empty, so
			// these are its only points.
			poly.Points.Add(new Vector3(1.0, 1.5, 0.0));
			poly.Points.Add(new Vector3(1.0, -1.5, 0.0));
			poly.Points.Add(new Vector3(-1.0, -1.5, 0.0));
		}

		/// <summary>
		/// Standard constructor. Initializes member variables to a default state.
		/// </summary>
		public TerrainElementPathProperties(bool createDefaultMaterials)
			: base(typeof(TerrainElementPath), 0)
		{
			poly = new Poly3();
			width = 1.0;
			textureTransform = new Transform3D();
			// Registering the texture transform in the list makes TextureTransformList hand out
			// the same object, so changes made through either reach both.
			transformList.Add(textureTransform);
			// The defaults are 0.01 above ground and 0.04 below ground. The deserializing
			// constructor falls back to the same pair.
			height = 0.01;
			heightBelowGround = 0.04;
			
			preview3D = null;
			previewObject = null;
			lineProps = new LineProperties(LineProperties.Default);
			fillProps = new HatchFillProperties(HatchFillProperties.Empty);
			editInDialog = false;

			// Materials are only created on request. The default constructor passes false, so
			// ReadDefaults or a later CreateDefaultMaterials call has to supply them.
			if(createDefaultMaterials)
			{
				CreateDefaultMaterials();
			}
		}

		public TerrainElementPathProperties(TerrainElementPathProperties source)
			: base(source)
		{
			if(source == null)
			{
				throw new BaseArgumentNullException("source", "Trying to initialize a 'TerrainElementPathProperties' object using a null reference.");
			}

			// The polygon is cloned, and the line, fill and transform objects are built anew from
			// the source's, so later edits to the copy do not reach the source.
			poly = (Poly3)source.poly.Clone();
			width = source.width;
			height = source.height;
			heightBelowGround = source.heightBelowGround;
			lineProps = new LineProperties(source.lineProps);
			fillProps = new HatchFillProperties(source.fillProps);
			editInDialog = source.editInDialog;
			textureTransform = new Transform3D(source.textureTransform);
			transformList.Add(textureTransform);
		}

		protected TerrainElementPathProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
			poly = (Poly3)info.GetValue("Poly", typeof(Poly3));
			width = (double)info.GetValue("Width", typeof(double));
			lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
			textureTransform = (Transform3D)info.GetValue("TexTransform", typeof(Torvolio.CyMath.Transform3D));
			transformList.Add(textureTransform);
			
			try
			{
				// Data below version 10 stored a plain FillProperties, which is wrapped into a
				// HatchFillProperties. From version 10 on, the hatch type is read directly.
				if(DataVersion < 10)
				{
					fillProps = new HatchFillProperties((FillProperties)info.GetValue("FillProps", typeof(FillProperties)));
				}
				else
				{
					fillProps = (HatchFillProperties)info.GetValue("FillProps", typeof(HatchFillProperties));
				}
			}
			catch(Exception ex)
			{
				// An unreadable fill is logged and replaced by a default-constructed hatch fill,
				// so the rest of the object still loads.
				Logging.Log(this, ex);
				fillProps = new HatchFillProperties();
			}

			// Heights are read only when DataVersion is above 10. Missing entries or older data
			// fall back to 0.01 and 0.04, the same values the standard constructor uses.
			if(DataVersion > 10)
			{
				try
				{
					height = info.GetDouble("Height");
					heightBelowGround = info.GetDouble("HeightBelowGround");
				}
				catch
				{ // add default values
					height = 0.01;
					heightBelowGround = 0.04;
				}
			}
			else
			{
				height = 0.01;
				heightBelowGround = 0.04;
			}
		}

		/// <summary>
		/// Copies every setting into an existing instance. Passing the instance itself does
		/// nothing. Line, fill and texture transform are updated in place, so holders of the
		/// destination's objects keep valid references; only the polygon is replaced, by a clone.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if(destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			
			if(destination == this)
			{
				return;
			}

			TerrainElementPathProperties typed = (TerrainElementPathProperties)destination;
			if(typed == null)
			{
				throw new BaseArgumentException("Parameter has not type 'TerrainElementPathProperties'.", "destination");
			}
			base.CopyValuesTo(destination);
			typed.poly = (Poly3)this.poly.Clone();
			typed.width = this.width;
			typed.height = this.height;
			typed.heightBelowGround = this.heightBelowGround;
			lineProps.CopyValuesTo(typed.lineProps);
			fillProps.CopyValuesTo(typed.fillProps);
			typed.editInDialog = this.editInDialog;
			textureTransform.CopyValuesTo(typed.textureTransform);
			// The destination's list is rebuilt so that it holds the destination's own texture
			// transform, which was just updated in place.
			typed.transformList.Clear();
			typed.transformList.Add(typed.textureTransform);
			typed.ObjectName = this.ObjectName;
		}

		#endregion
		
		#region === methods implementing ICyDialogPageProvider ===================

		/// <summary>
		/// Adds no pages itself. It raises the adding and added events with one shared argument
		/// object so subscribers can contribute pages, and it always returns true.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

			// fire BEFORE event
			FireAddingDialogPages(eventArgs);

			// fire AFTER event
			FireAddedDialogPages(eventArgs);

			return true;
		}
		#endregion

		#region === methods implementing ICyDialogDefaultsProvider ===============

		/// <summary>
		/// Read user defaults from the provided configuration object.
		/// </summary>
		/// <param name="eventArgs">CyDialogDefaultsEventArgs</param>
		/// <returns>True if operation was successful.</returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Returns false only when the event carries no configuration category. Even then, the
			// final check still makes sure at least one material exists.
			bool retVal = true;
			CyConfigCategory category = eventArgs.ConfigCategory;
			if(category != null)
			{
				// A stored matrix becomes the texture transform. A missing option or a null value
				// resets the transform to the identity.
				CyConfigOption option = category.Options["TexTransform"];
				if(option != null && option.Value != null)
				{
					Matrix4 matrix = (Matrix4)option.Value;
					this.textureTransform.Matrix = matrix;
				}
				else
				{
					this.textureTransform.Matrix = Matrix4.identityMatrix;
				}

				// Missing entries give a width of 1.0, a height of 0.05 and 0.05 below ground. The
				// below-ground depth is read from the key HeightAboveGround, the same key
				// WriteDefaults writes it to.
				width = category.GetValue<double>("Width", 1.0);
				height = category.GetValue<double>("Height", 0.05);
				heightBelowGround = category.GetValue<double>("HeightAboveGround", 0.05);

				lineProps.ReadDefaults(eventArgs);
				fillProps.ReadDefaults(eventArgs);

				// The user's stored material for this type is preferred. Otherwise one is created
				// from the database's default name for terrain paths. A material found here is
				// appended to the existing list, not swapped in.
				AECMaterial mat = AECManager.UserMaterials[this.UniqueTypeDescription, 0, 0];
				if(mat == null)
				{
					mat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainElementPath"), false, true);
				}
                if (mat != null)
                {
                    materials.Add(mat);
                }
            }
			else
			{
				retVal = false;
			}

			// If neither lookup produced a material, CreateDefaultMaterials supplies one.
			if(materials.Count == 0)
			{
				CreateDefaultMaterials();
			}

			return retVal;
		}

		/// <summary>
		/// Write user defaults into the provided configuration object.
		/// </summary>
		/// <param name="eventArgs">CyDialogDefaultsEventArgs</param>
		/// <returns>True if operation was successful.</returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;

			// Without a category, nothing is written and false is returned.
			if (category == null)
            {
                return false;
            }

			// The option is requested with true as a second argument, and it is only written when
			// the lookup returns one.
			CyConfigOption option = category.Options["TexTransform", true];
			if(option != null)
			{
				option.Value = this.textureTransform.Matrix;
			}

			category.SetValue("Width", width);
			category.SetValue("Height", height);
			category.SetValue("HeightAboveGround", heightBelowGround);

			lineProps.WriteDefaults(eventArgs);
			fillProps.WriteDefaults(eventArgs);
			// The first material is stored as this type's user material, and the material store is
			// written before the configuration changes are persisted. The result of persisting is
			// what the method returns.
			AECManager.UserMaterials.Add(new AECMaterialContainerElement(this.UniqueTypeDescription, 0, 0, materials[0] as AECMaterial));
			AECManager.UserMaterials.Write();
			return category.Configuration.PersistChanges();
		}
		#endregion

		#region === methods implementing ICyDialogPreviewProvider ================

		public Torvolio.Preview.TorvolioPreview Preview3D
		{
			set
			{
				preview3D = value;
			}
			get
			{
				return preview3D;
			}
		}

		public object PreviewObject
		{
			get
			{
				return previewObject;
			}
		}

		/// <summary>
		/// Does nothing until Preview3D is set. The preview element is built from this properties
		/// object once and then reused; each call clears the scene and adds a newly created
		/// visualization of it.
		/// </summary>
		public void CreatePreviewObject()
		{
			if(preview3D != null)
			{
				// create a preview object of the current user settings values
				if(previewObject == null)
				{
					previewObject = new TerrainElementPath(this);
				}
				preview3D.Scene.ClearScene();
				preview3D.Scene.AddObject(((TerrainElementPath)previewObject).CreateVisualizationObject());
				preview3D.ShowAll();
			}
		}

		/// <summary>
		/// Pushes changed settings into the existing preview element, or builds the element on
		/// first use. The scene is only rebuilt and redrawn when the reason is XYPositionFinished;
		/// other changes update the element without redrawing.
		/// </summary>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if(preview3D != null)
			{
				if(previewObject == null)
				{
					previewObject = new TerrainElementPath(this);
				}
				else
				{
					((TerrainElementPath)previewObject).ApplyDataToObject(this, eventArgs);
				}
				if(eventArgs.Reason == DialogChangeReason.XYPositionFinished)
				{
					preview3D.Scene.ClearScene();
					preview3D.Scene.AddObject(((TerrainElementPath)previewObject).GetVisualizationObject());
					preview3D.ShowAll();
					preview3D.Refresh();
				}
			}
		}
		#endregion

		public override object Clone()
		{
			return new TerrainElementPathProperties(this);
		}

		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			// DataVersion is set to 11 before the base call. The deserializing constructor reads
			// Height and HeightBelowGround only when DataVersion is above 10.
			DataVersion = 11;
			base.GetObjectData(info, context);

			info.AddValue("Poly", poly);
			info.AddValue("Width", width);
			info.AddValue("LineProps", lineProps);
			info.AddValue("FillProps", fillProps);
			info.AddValue("TexTransform", textureTransform);
			info.AddValue("Height", height);
			info.AddValue("HeightBelowGround", heightBelowGround);
		}

		#region === members and member access methods ============================

		private Poly3 poly;
		private double width;
		private Torvolio.Preview.TorvolioPreview preview3D;
		private TerrainElementPath previewObject;
		/// <summary>
		/// Line, fill and texture transform are readonly and live as long as the instance; copying
		/// changes their contents instead of replacing them.
		/// </summary>
		private readonly LineProperties lineProps;
		private readonly HatchFillProperties fillProps;
		private bool editInDialog;
		private readonly Transform3D textureTransform;
		private double height;
		private double heightBelowGround;
		/// <summary>
		/// Capacity 1, matching the single transform that each constructor and CopyValuesTo add.
		/// </summary>
		private readonly Transform3DList transformList = new Transform3DList(1);
		private const int classVersion = 11;

		/// <summary>
		/// The setter stores the given reference without cloning it.
		/// </summary>
		public Poly3 Poly
		{
			set
			{
				poly = value;
			}
			get
			{
				return poly;
			}
		}

		public double Width
		{
			set
			{
				width = value;
			}
			get
			{
				return width;
			}
		}

		public Transform3D TextureTransform
		{
			get
			{
				return textureTransform;
			}
		}

		/// <summary>
		/// Returns the first material, falling back to AECMaterial.Default when the list is empty.
		/// </summary>
		public IAECMaterial Material
		{
			get
			{
				if(this.Materials.Count > 0)
				{
					return this.Materials[0];
				}
				return AECMaterial.Default;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strLineProps", AssignablePropertyType.AcceptsWallProp)]
		public LineProperties LineProps
		{
			get
			{
				return lineProps;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strFilling", AssignablePropertyType.AcceptsWallProp)]
		public HatchFillProperties FillProps
		{
			get
			{
				return fillProps;
			}
		}

		public bool EditInDialog
		{
			set
			{
				editInDialog = value;
			}
			get
			{
				return editInDialog;
			}
		}

		public override Transform3DList TextureTransformList
		{
			get
			{
				return transformList;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strExcavationDepth", AssignablePropertyType.AcceptsBeam)]
		public double HeightBelowGround
		{
			get
			{
				return heightBelowGround;
			}
			set
			{
				heightBelowGround = value;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strHeightAboveTerrain", AssignablePropertyType.AcceptsBeam)]
		public double Height
		{
			get
			{
				return height;
			}
			set
			{
				height = value;
			}
		}
		#endregion

		/// <summary>
		/// Replaces any existing materials: their visualization materials are disposed before the
		/// list is cleared. Then the database default for terrain paths is created and added if
		/// creation returns one.
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			if(materials.Count > 0)
			{
				materials.DisposeVisuMaterials();
				materials.Clear();
			}
            AECMaterial mat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainElementPath"), true, true);
            if (mat != null)
            {
                materials.Add(mat);
            }
        }
	}
}
