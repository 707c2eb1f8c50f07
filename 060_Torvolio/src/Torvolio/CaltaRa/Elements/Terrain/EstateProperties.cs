using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Materials; // for "AECMaterial"
using Torvolio.CyCore.Collections;
using Torvolio.CyCore; // for "Document", "VisuMaterial"usw.
using Torvolio.CyGUI.Base; // for "IDisplayNames", "ICyDialogPageProvider", "ICyDialogDefaultsProvider", ...
using Torvolio.CyGUI.Drawing; // for "LineProperties", "FillProperties".
using Torvolio.CyMath; // for "Plane", "Matrix4", "Vector3", ...
using Torvolio.CyMath.Collections; // for "Transform3DList", "Vector3List"
using Torvolio.CyMath.Geo3D; // for "Line3", "Poly3".
using Torvolio.PrilaZo; // for "CyProtectedException"
using Torvolio.PrilaZo.Attributes; // for "AssignablePropertyAttribute", "ClassVersionAttribute"
using Torvolio.PrilaZo.Configuration; // for "CyConfigCategory"
using Torvolio.Preview; // for "TorvolioPreview"
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore.Hatchures;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	/// <summary>
	/// Properties for creation of AEC objects of type "TerrainElementEstate".
	/// </summary>
	[Serializable]
	[ClassVersionAttribute(12)]
	public class EstateProperties
		:
		AECProperties,
		ICyDialogPageProvider,
		ICyDialogDefaultsProvider,
		ICyDialogPreviewProvider
	{
		#region Constructors

		// **************************************************************************************
		/// <summary>
		/// Initalizes a new instance. polygon is initialized with some predefined values.
		/// </summary>
		public EstateProperties()
			: this( false )
		{
			// The default plot is a 2 by 3 rectangle centred on the origin, listed anticlockwise.
			poly.Points.Add(new Vector3( -1.0, 1.5, 0.0));
			poly.Points.Add(new Vector3(  1.0, 1.5, 0.0));
			poly.Points.Add(new Vector3(  1.0,-1.5, 0.0));
			poly.Points.Add(new Vector3( -1.0,-1.5, 0.0)); // anticlockd.
		}

		// **************************************************************************************
		/// <summary>
		/// Initalizes a new instance.
		/// </summary>
		/// <param name="createDefaultMaterials">Whether the default materials are created.</param>
		public EstateProperties( bool createDefaultMaterials )
			: base( typeof(BEstate), 0 )
		{
			poly = new Poly3();
			preview3D = null;
			previewObj = null;
			lineProps = new LineProperties(LineProperties.Default);
			fillProps = new HatchFillProperties(HatchFillProperties.Empty);
			editInDialog = false;
			texTransformTop = new Transform3D();
			// Top and ground textures both start with the same uniform scale in X and Y, with no
			// scaling in Z.
			texTransformTop.Scale(.285714285714285714, .285714285714285714, 1.0);
			texTransformGround = new Transform3D();
			texTransformGround.Scale(.285714285714285714, .285714285714285714, 1.0);
        
			// The list always holds top first, then ground; this order is kept by CopyValuesTo.
			texTransformList.Add( texTransformTop);
			texTransformList.Add( texTransformGround);

			height = 0.1;
			heightBelowGround = 0.04;

			if (createDefaultMaterials)
				CreateDefaultMaterials();
		}

		public EstateProperties(EstateProperties source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source", "Trying to initialize a 'TerrainElementEstateProperties' " +
					"object using a null reference.");
			source.CopyValuesTo(this);
		}

		// **************************************************************************************
		/// <summary>
		/// Needed for xml formatter.
		/// </summary>
		protected EstateProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			SerializationInfoEnumerator e = info.GetEnumerator();
			// These defaults apply to archives that have no height entries. The height default of
			// .01 here differs from the 0.1 used by the normal constructor.
			height = .01;
			heightBelowGround = .04;
			while(e.MoveNext())
			{
				switch(e.Name)
				{
					case "Poly":
						poly = (Poly3) info.GetValue(e.Name, typeof(Poly3));
						break;
					case "LineProps":
						lineProps = (LineProperties) info.GetValue(e.Name, typeof(LineProperties));
						break;
					case "FillProps":
						// Data version 10 and earlier stored plain FillProperties, which are
						// converted into hatch fill properties on load.
						if (DataVersion > 10)
							fillProps = (HatchFillProperties) info.GetValue(e.Name, typeof(HatchFillProperties));
						else
							fillProps = new HatchFillProperties((FillProperties)info.GetValue("FillProps", typeof(FillProperties)));
						break;
					case "TexTransformTop":
						texTransformTop = (Transform3D) info.GetValue(e.Name, typeof(Transform3D));
						// The transform is added to the list in the order the archive enumerates
						// it, not by fixed position.
						texTransformList.Add( texTransformTop);
						break;
					case "TexTransformGround":
						texTransformGround = (Transform3D) info.GetValue(e.Name, typeof(Transform3D));
						texTransformList.Add( texTransformGround);
						break;
					case "Height":
						height = info.GetDouble(e.Name);
						break;
					case "HeightBelowGround":
						heightBelowGround = info.GetDouble(e.Name);
						break;
					case "isSpline":
						isSpline = info.GetBoolean(e.Name);
						break;
				}
			}
		}

		#endregion

		#region IDialogPageProvider Members

		// **************************************************************************************
		/// <summary>
		/// Copies all values to the given destination.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if ( destination == null )
				throw new BaseArgumentNullException("destination");
			// Copying onto itself is skipped, because the clear-and-refill below would work on the
			// same list it reads from.
			if ( destination == this )
				return;

			var dest = (EstateProperties)destination;
			if ( dest == null )
				throw new BaseArgumentException("Parameter has not type 'TerrainElementEstateProperties'.",
					"destination");
        
			base.CopyValuesTo(destination);

			// The polygon is cloned so source and destination never share points.
			dest.poly = (Poly3) poly.Clone();

			// Existing line, fill and transform objects are updated in place, so references other
			// code holds to them stay valid.
			if ( dest.lineProps == null)
				dest.lineProps = new CyGUI.Drawing.LineProperties(lineProps);
			else
				lineProps.CopyValuesTo(dest.lineProps);

			if ( dest.fillProps == null)
				dest.fillProps = new HatchFillProperties(fillProps);
			else
				fillProps.CopyValuesTo(dest.fillProps);

			dest.editInDialog = editInDialog;

			if ( dest.texTransformTop == null )
				dest.texTransformTop = new Transform3D(texTransformTop);
			else
				texTransformTop.CopyValuesTo(dest.texTransformTop);

			if ( dest.texTransformGround == null )
				dest.texTransformGround = new Transform3D(texTransformGround);
			else
				texTransformGround.CopyValuesTo(dest.texTransformGround);
        
			// The list is rebuilt to point at the destination's own transforms rather than the
			// source's.
			dest.texTransformList.Clear();
			dest.texTransformList.Add(dest.texTransformTop);
			dest.texTransformList.Add(dest.texTransformGround);

			dest.height = height;
			dest.heightBelowGround = heightBelowGround;
			dest.ObjectName = ObjectName;
			dest.isSpline = isSpline;
			// SegmentLength is copied but not written by GetObjectData, so it is lost on save and
			// reload.
			dest.segmentLength = segmentLength;
		}

		// **************************************************************************************
		/// <summary>
		/// Created the dialog page(s) which the user can fill out to set values for concrete AEC elements created with this set of properties.
		/// </summary>
		/// <param name="args">The dialog page arguments.</param>
		/// <returns>Always true.</returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
            
			FireAddingDialogPages(eventArgs);
			FireAddedDialogPages(eventArgs);
            
			return true;
		}
		#endregion

		#region ICyDialogDefaultsProvider members

		/// <summary>
		/// Read the AEC default name for this type of object (exemplary object) from config file.
		/// The name is then used from all newly created object of this type.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool value = true;
			CyConfigCategory cat = eventArgs.ConfigCategory;
			if(cat != null)
			{
				// Values are read into the existing matrices, so the transform objects keep their
				// identity.
				cat.GetValue("texTransformTop", texTransformTop.Matrix);
				cat.GetValue("texTransformGround", texTransformGround.Matrix);
				lineProps.ReadDefaults(eventArgs);
				fillProps.ReadDefaults(eventArgs);
				// User materials saved for this type take priority; otherwise the database
				// defaults are used.
				AECMaterial mat = AECManager.UserMaterials[UniqueTypeDescription, 0, 0];
				if(mat == null)
					mat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainElementBed"), false, true);
				if(mat != null)
					materials.Add(mat);
				mat = AECManager.UserMaterials[UniqueTypeDescription, 0, 1];
				if(mat == null)
					mat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainTop"), false, true);
				if(mat != null)
					materials.Add(mat);
			}
			else
				value = false;

			// If fewer than two materials exist, the built-in defaults are created whether or not a
			// config category was present.
			if(materials.Count < 2)
				CreateDefaultMaterials();

			return value;
		}

		/// <summary>
		/// Write the AEC default name of the exemplary AEC object to config file,
		/// so all new created objects can use that name. Is called after dialog data have been changed by user.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory cat = eventArgs.ConfigCategory;
			if(cat == null)
				return false;
			cat.SetValue("texTransformTop", texTransformTop.Matrix);
			cat.SetValue("texTransformGround", texTransformGround.Matrix);
			lineProps.WriteDefaults(eventArgs);
			fillProps.WriteDefaults(eventArgs);

			// Indexes 0 and 1 are written, so this assumes at least two materials are present.
			AECManager.UserMaterials.Add(new AECMaterialContainerElement( UniqueTypeDescription, 0,0, materials[0] as AECMaterial));
			AECManager.UserMaterials.Add(new AECMaterialContainerElement( UniqueTypeDescription, 0,1, materials[1] as AECMaterial));
			AECManager.UserMaterials.Write();
			
			// The result is whether the configuration could be persisted.
			return cat.Configuration.PersistChanges();
		}
		#endregion

		#region ICyDialogPreviewProvider Members

		public TorvolioPreview Preview3D
		{
			get { return preview3D; }
			set { preview3D = value;}
		}

		public object PreviewObject => previewObj;

		#endregion

		#region Properties

		// **************************************************************************************
		/// <summary>
		/// Returns a reference to the structure's top texture transform data.
		/// </summary>
		public Transform3D TextureTransformTop => texTransformTop;

		// **************************************************************************************
		/// <summary>
		/// Returns a reference to the structure's ground texture transform data.
		/// </summary>
		public Transform3D TextureTransformGround => texTransformGround;

		// **************************************************************************************
		/// <summary>
		/// Returns reference to the list of texture transforms.
		/// </summary>
		public override Transform3DList TextureTransformList => texTransformList;

		#endregion

		#region Methods
		public IAECMaterial Material
		{
			get
			{
				// With no materials, a shared default stands in, so callers never receive null.
				if ( Materials.Count > 0)
					return Materials[0];
				return AECMaterial.Default;
			}
		}
		#endregion

		#region Methods of ICyDialogPreviewProvider
		// **************************************************************************************
		public void CreatePreviewObject()
		{
			if ( preview3D != null )
			{
				// The preview element is created once and then reused for each later update.
				if ( previewObj == null )
					previewObj = new BEstate(new BasePropertiesCollection() { this });

				preview3D.Scene.ClearScene();
				preview3D.Scene.AddObject(previewObj.CreateVisualizationObject());

				preview3D.ShowAll();
			}
		}

		// **************************************************************************************
		/// <summary>
		/// Updates data shown in preview object.
		/// </summary>
		/// <param name="eventArgs">The dialog change arguments.</param>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if ( preview3D != null )
			{
				// A preview element that already exists is updated in place rather than replaced.
				if ( previewObj == null )
					previewObj = new BEstate(new BasePropertiesCollection() {this});
				else
					previewObj.ApplyDataToObject(this,eventArgs);
                
				// The scene is rebuilt only on a data transfer; other changes just update the
				// preview element.
				if ( eventArgs.Reason == DialogChangeReason.DataTransfer )
				{
					preview3D.Scene.ClearScene();
					preview3D.Scene.AddObject(previewObj.GetVisualizationObject());

					preview3D.ShowAll();
					((System.Windows.Forms.Control)preview3D).Refresh();
				}
			}
		}
		#endregion

		#region Overrides of AECProperties
		// **************************************************************************************
		/// <summary>
		/// Clone this object. Returns a reference to a completely identical copy.
		/// </summary>
		public override object Clone()
		{
			return new EstateProperties(this);
		}

		// **************************************************************************************
		/// <summary>
		/// The user wants to save the data of this object somewhere using SOAP - do it here!
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The current version is stamped before the base writes, so a reload takes the newer
			// fill-properties path.
			DataVersion = CurrentDataVersion;
			base.GetObjectData(info, context);

			info.AddValue("Poly", poly);
			info.AddValue("LineProps", lineProps);
			info.AddValue("FillProps", fillProps);
			info.AddValue("TexTransformTop", texTransformTop);
			info.AddValue("TexTransformGround", texTransformGround);
			info.AddValue("Height", height);
			info.AddValue("HeightBelowGround", heightBelowGround);
			info.AddValue("isSpline", isSpline);
		}
        
		#endregion

		#region Accessors

		// **************************************************************************************
		/// <summary>
		/// Returns / Sets the base polygon.
		/// </summary>
		public Poly3 Poly
		{
			get
			{
				return poly;
			}
			set
			{
				poly = value;
			}
		}

		// **************************************************************************************
		[AssignableProperty(typeof(ResourceHelper), "strLineProps", AssignablePropertyType.Properties)]
		/// <summary>
		/// Returns/sets the line properties for 2D representation.
		/// </summary>
		public LineProperties LineProps => lineProps;

		// **************************************************************************************
		[AssignableProperty(typeof(ResourceHelper), "strFilling", AssignablePropertyType.Properties)]
		/// <summary>
		/// Returns/sets the fill properties for 2D representation.
		/// </summary>
		public HatchFillProperties FillProps => fillProps;

		// **************************************************************************************
		/// <summary>
		/// Returns / Sets the variable that decides whether the geometry of this object shall be adjustable.
		/// </summary>
		public bool EditInDialog
		{
			get
			{
				return editInDialog;
			}
			set
			{
				editInDialog = value;
			}
		}

		// **************************************************************************************
		/// <summary>
		/// Returns / Sets the height below ground of this terrain element
		/// </summary>
		[AssignableProperty( typeof(ResourceHelper),"strExcavationDepth",AssignablePropertyType.Geometry)]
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

		// **************************************************************************************
		/// <summary>
		/// Returns / Sets the height of the base above the terrain
		/// </summary>
		[AssignableProperty( typeof(ResourceHelper), "strHeightAboveTerrain", AssignablePropertyType.Geometry)]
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

		// **************************************************************************************

		public double SegmentLength
		{
			get { return segmentLength; }
			set { segmentLength = value; }
		}

		public bool IsSpline
		{
			get { return isSpline; }
			set { isSpline = value; }
		}

		#endregion

		#region Data members
		private Poly3 poly;
		private TorvolioPreview preview3D;
		private BEstate previewObj;
		private LineProperties lineProps;
		private HatchFillProperties fillProps;
		private bool editInDialog;
		private Transform3D texTransformTop;
		private Transform3D texTransformGround;
		private double height;
		private double heightBelowGround;
		private double segmentLength;
		private bool isSpline;
		private const int CurrentDataVersion = 12;

		private readonly Transform3DList texTransformList = new Transform3DList(2);
		#endregion

		#region Helper Methods
		/// <summary>
		/// Create default materials for the estate
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			// Old visualization materials are released before the list is cleared, so the rebuild
			// does not leak render resources.
			if (materials.Count > 0)
			{
				materials.DisposeVisuMaterials();
				materials.Clear();
			}

			// Base material comes first and top material second; the material writes in
			// WriteDefaults depend on this order.
			var mat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainBase"), false, true);
			if (mat != null)
				materials.Add(mat);
			mat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainTop"), false, true);
			if (mat != null)
				materials.Add(mat);
		}
		#endregion
	}
}
