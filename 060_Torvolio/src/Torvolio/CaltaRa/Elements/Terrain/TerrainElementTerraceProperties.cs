/*
 * Holds the editable data of a terrace terrain element: its outline polygon, line and hatch fill
 * styles, texture transform, the height above the terrain, the excavation depth below it, and its
 * materials. Copies, clones and the serialization constructor all fill the fields through the same
 * value copy or keys, and GetObjectData writes what the serialization constructor reads back.
 * Stored dialog defaults supply the texture matrix, styles and a material, and can be written back
 * to them. When a preview control is attached, a TerrainElementTerrace is built from this object
 * and redrawn as values are applied.
 */
#region
using System;
using System.Windows.Forms;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;

using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.V2D;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;


using Torvolio.CyCatalog;


using Torvolio.Preview;

using Torvolio.CaltaRa.Materials;
#endregion

namespace Torvolio.CaltaRa.Elements.Terrain {
	[Serializable]
	[ClassVersion (12)]
	public class TerrainElementTerraceProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider {

		// editable data
		private Poly3				    poly;
		/// <summary>
		/// Preview control assigned from outside; the preview methods do nothing while it is null.
		/// </summary>
		private TorvolioPreview				preview;
		/// <summary>
		/// Built on first use from this object and reused afterwards; never copied or serialized.
		/// </summary>
		private TerrainElementTerrace	previewObject;
		private LineProperties			lineProps;
		private HatchFillProperties	    fillProps;
		private bool				    editInDialog;
		/// <summary>
		/// Texture mapping; appended as both entries of textureTransformList by every constructor.
		/// </summary>
		private Transform3D				texTransform;
		private double					height, heightBelowGround;
		/// <summary>
		/// Written as DataVersion by GetObjectData; the serialization constructor branches on older
		/// values.
		/// </summary>
		private const int				currentVersion = 12;	// current version of this class


		/// <summary>
		/// The default outline is a rectangle centred on the origin at z = 0, from x = -1 to 1 and
		/// y = 1.5 to -1.5, so 2 by 3 units.
		/// </summary>
		public				TerrainElementTerraceProperties() : this(false) {
			// set some default geometry values
			poly.Points.Add(new Vector3(-1, 1.5, 0));
			poly.Points.Add(new Vector3(1, 1.5, 0));
			poly.Points.Add(new Vector3(1, -1.5, 0));
			poly.Points.Add(new Vector3(-1, -1.5, 0));
		}

		/// <summary>
		/// Filled in each constructor body rather than here, so every construction path adds
		/// exactly two entries.
		/// </summary>
		readonly Torvolio.CyMath.Collections.Transform3DList textureTransformList = new Torvolio.CyMath.Collections.Transform3DList(1);


		public				TerrainElementTerraceProperties(bool createDefaultMaterials) : base(typeof(TerrainElementTerrace), 0) {
			poly			= new Poly3();
			preview			= null;
			previewObject	= null;
			lineProps		= new LineProperties(LineProperties.Default);
			fillProps		= new HatchFillProperties(HatchFillProperties.Empty);

			editInDialog	= false;
			texTransform	= new Transform3D();

			textureTransformList.Add(texTransform);
			textureTransformList.Add(texTransform);

			Height		= 0.01;
			HeightBelowGround = 0.04;


			if (createDefaultMaterials) {
				CreateDefaultMaterials();
			}
		}

		/// <summary>
		/// The nested objects are allocated before CopyValuesTo because it copies into the
		/// destination's existing line, fill and transform objects; poly is not allocated since
		/// CopyValuesTo assigns a clone. Preview fields stay null.
		/// </summary>
		public				TerrainElementTerraceProperties(TerrainElementTerraceProperties source) : base(source) {
			if (source == null) {
				throw new BaseArgumentNullException("source", "Trying to initialize a 'TerrainElementTerraceProperties' object using a null reference.");
			}

			lineProps		= new LineProperties();
			fillProps		= new HatchFillProperties();
			texTransform	= new Transform3D();

			source.CopyValuesTo(this);

			textureTransformList.Add(texTransform);
			textureTransformList.Add(texTransform);
		}

		protected			TerrainElementTerraceProperties(SerializationInfo info, StreamingContext context) : base(info, context) {
			poly			= (Poly3) info.GetValue("Poly", typeof(Poly3));
			lineProps		= (LineProperties) info.GetValue("LineProps", typeof(LineProperties));
			texTransform	= (Transform3D) info.GetValue("TexTransform", typeof(Transform3D));
			// On load the transform is added twice, as in the other constructors.
			textureTransformList.Add(texTransform);
			textureTransformList.Add(texTransform);

			try {
				// Data of version 10 or lower stored a plain FillProperties, which is wrapped in a
				// HatchFillProperties; newer data stores the hatch type directly.
				if (base.DataVersion < 11) {
					fillProps = new HatchFillProperties((FillProperties)info.GetValue("FillProps", typeof(FillProperties)));
				}
				else {
					fillProps = (HatchFillProperties) info.GetValue("FillProps", typeof(HatchFillProperties));
				}
			}
			catch (Exception e) {
				Logging.Log(this, e);
				// A fill that cannot be read is replaced by an empty one instead of failing the
				// whole load.
				fillProps = new HatchFillProperties();
			}

			//Im Serialisierungsbasisobjekt eine Datenversionsabfrage einfuegen. Diese muss vor
			//dem Lesen der neuen Werte stehen.Mit GetDouble() wird dann versucht, die Werte
			//als double explizit zu lesen ohne Exception aber auch ohne Inhalt als double zu interpretieren.
			//Der Returnwert muss dann eine zugewiesene double-Variable sein.
			if (base.DataVersion > 11) {
				try {
					Height = info.GetDouble("Height");
					HeightBelowGround = info.GetDouble("HeightBelowGround");
				}
				catch {
					Height = 0.01;
					HeightBelowGround = 0.04;
				}
			}
			else {
                Height = 0.01;
                HeightBelowGround = 0.04;
            }
		}

		public override void CopyValuesTo(CyDialogData destination) {
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}

			// Copying onto itself returns early, before the destination's nested objects are
			// overwritten from themselves.
			if (destination == (CyDialogData)this) {
				return;
			}

			TerrainElementTerraceProperties dest = destination as TerrainElementTerraceProperties;
			if (dest == null) {
				throw new BaseArgumentException("Parameter has not type 'TerrainElementTerraceProperties'.", "destination");
			}


			base.CopyValuesTo(destination);

			// The polygon is cloned so the two objects never share point lists; the other nested
			// objects are copied value by value into the instances the destination already owns,
			// so references to them stay valid.
			dest.poly = (Poly3) poly.Clone();										// complete polygon
			lineProps.CopyValuesTo(dest.lineProps);									// base line properties
			fillProps.CopyValuesTo(dest.fillProps);									// base fill properties
			dest.editInDialog = editInDialog;										// always edit structure external
			texTransform.CopyValuesTo(dest.texTransform);							// texture mapping
			dest.Height = Height;
			dest.HeightBelowGround = HeightBelowGround;

			dest.ObjectName = ObjectName;
		}


		#region ICyDialogPageProvider Member

		/// <summary>
		/// Subscribers add the pages through the two events, which fire in order "adding" then
		/// "added"; the result is always true.
		/// </summary>
		public bool			AddDialogPages(CyDialogPageArgs args)  {
			AddDialogPagesEventArgs  addPagesEventArgs = new AddDialogPagesEventArgs(args);

			// fire overridable events:
			FireAddingDialogPages(addPagesEventArgs);
			FireAddedDialogPages(addPagesEventArgs);

			return(true);
		}

		#region 3D Preview block

		public TorvolioPreview	Preview3D { 
			get { return preview; }
			set { preview = value; }
		}

		public object		PreviewObject {
			get { return previewObject; }
		}

		#endregion

		#endregion

		#region ICyDialogDefaultsProvider Member
		
		/// <summary>
		/// Returns false only when there is no configuration category. With a category, the texture
		/// matrix comes from the stored option or else the identity, and one material is appended:
		/// the user's stored material for this type, or else a new one from the database default.
		/// In every case an empty material list afterwards is filled by CreateDefaultMaterials.
		/// </summary>
		public bool			ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {
            // read defaults

			bool result = true;
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category != null) {
				CyConfigOption co = category.Options["TexTransform"];
				if (co != null && co.Value != null) {
					Matrix4		m = (Matrix4) co.Value;
					texTransform.Matrix = m;
				}
				else {
					texTransform.Matrix = Matrix4.identityMatrix;
				}

				lineProps.ReadDefaults(eventArgs);
				((FillProperties)fillProps).ReadDefaults(eventArgs);

				AECMaterial	 userDefFloorMat = AECManager.UserMaterials[this.UniqueTypeDescription, 0, 0];
				
				if(userDefFloorMat == null) {
					userDefFloorMat = AECManager.MaterialDatabase.CreateMaterial( AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainElementTerrace"),  false,  true );
				}

				if(userDefFloorMat != null) {
					this.materials.Add( userDefFloorMat );
				}
			}
			else {
				result = false;
			}
			if (materials.Count == 0){
				this.CreateDefaultMaterials();
			}
			return result;
		}

		/// <summary>
		/// Requires at least one material, since materials[0] is stored as the user material for
		/// this type. The result is that of persisting the configuration, or false without a
		/// category.
		/// </summary>
		public bool			WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null) return(false);

			CyConfigOption co = category.Options["TexTransform", true];
			if (co != null) co.Value = texTransform.Matrix;

			lineProps.WriteDefaults(eventArgs);
			((FillProperties)fillProps).WriteDefaults(eventArgs);

			AECManager.UserMaterials.Add( 
											new AECMaterialContainerElement( 
												this.UniqueTypeDescription,
												0,
												0,
												this.materials[0] as AECMaterial
											)
											);
			AECManager.UserMaterials.Write();

			return category.Configuration.PersistChanges();
		}

		#endregion

		#region ICyDialogPreviewProvider Member

		public Transform3D	TextureTransform {
			get { return texTransform; }
		}

		/// <summary>
		/// The first material, or AECMaterial.Default when the list is empty.
		/// </summary>
		public IAECMaterial	Material {
			get {
				if (this.Materials.Count > 0) {
					return this.Materials[0];
				}
				return AECMaterial.Default;
			}
		}

		/// <summary>
		/// Clears the scene and shows a freshly created visualization of the preview element.
		/// </summary>
		public void			CreatePreviewObject() {
			if (preview != null) {
				if (previewObject == null) {
					previewObject = new TerrainElementTerrace(this);
				}
				preview.Scene.ClearScene();
				preview.Scene.AddObject(previewObject.CreateVisualizationObject());
				preview.ShowAll();
			}
		}

		/// <summary>
		/// An existing preview element takes the changed data through ApplyDataToObject; the scene
		/// is rebuilt and the control refreshed only for ValueApplied, so other change reasons
		/// update the element without redrawing.
		/// </summary>
		public void			UpdatePreviewObject(CyDialogChangeEventArgs eventArgs) {
			if (preview != null) {
				if (previewObject == null) {
					previewObject = new TerrainElementTerrace(this);
				}
				else {
					((BaseObject)previewObject).ApplyDataToObject(this, eventArgs);
				}

				if (eventArgs.Reason == DialogChangeReason.ValueApplied) {
					preview.Scene.ClearScene();
					preview.Scene.AddObject(previewObject.GetVisualizationObject());
					preview.ShowAll();
					((Control)preview).Refresh();
				}
			}
		}

		#endregion
		
		#region Saving and Loading block
	
		public override object	Clone() {
			return new TerrainElementTerraceProperties(this);
		}

		public override void	GetObjectData(SerializationInfo info, StreamingContext context) {
			// Set before the base call so that the current version is the one written along with
			// the base data.
			base.DataVersion = currentVersion;
			base.GetObjectData(info, context);

			info.AddValue("Poly", poly);
			info.AddValue("LineProps", lineProps);
			info.AddValue("FillProps", fillProps);
			info.AddValue("TexTransform", texTransform);

			info.AddValue("Height", Height);
			info.AddValue("HeightBelowGround", HeightBelowGround);
		}

		public Poly3 Poly {
			get { return poly; }
			// Stores the given reference; no copy is made.
			set { poly = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strLineProps", AssignablePropertyType.Rendering)]
		public LineProperties LineProps {
			get { return lineProps; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strFilling", AssignablePropertyType.Rendering)]
		public HatchFillProperties FillProps {
			get { return fillProps; }
		}

		public bool EditInDialog {
			get { return editInDialog; }
			set { editInDialog = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strTextureTransform", AssignablePropertyType.Rendering)]
		public override Torvolio.CyMath.Collections.Transform3DList TextureTransformList {
			get { return textureTransformList; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strExcavationDepth", AssignablePropertyType.BoundaryRepresentation)]
		public double HeightBelowGround {
			get { return heightBelowGround; }
			set { heightBelowGround = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strHeightAboveTerrain", AssignablePropertyType.BoundaryRepresentation)]
		public double Height {
			get { return height; }
			set { height = value; }
		}

		#endregion

		/// <summary>
		/// Existing materials release their visualization resources before the list is cleared. Two
		/// materials are then created from the same default name, first floor and then top, and a
		/// null result is skipped, so the list ends with zero to two entries.
		/// </summary>
		public override void	CreateDefaultMaterials() {
			if (materials.Count > 0) {
				materials.DisposeVisuMaterials();
				materials.Clear();
			}

			AECMaterial		floorMat = AECManager.MaterialDatabase.CreateMaterial( AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainElementTerrace"),  false,  true );
			if( floorMat != null ) {
				materials.Add(floorMat);
			}

			AECMaterial		topMat = AECManager.MaterialDatabase.CreateMaterial( AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainElementTerrace"),  false,  true );
			if( topMat != null ) {
				materials.Add(topMat);
			}

		}
	}
}
