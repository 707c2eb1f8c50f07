/*
 * Holds the editable settings of a water terrain element: outline polygon, style, width, line and
 * hatch fill styles, texture transform, height above terrain, depth below ground and materials.
 * The copy constructor, CopyValuesTo and Clone carry these values between instances, and
 * GetObjectData writes them by key while the deserialization constructor fills fallbacks for older
 * stream versions. ReadDefaults and WriteDefaults move the width, texture matrix, line and fill
 * defaults and the first material to and from a configuration category and the user material
 * store. For the dialog preview, a TerrainElementWater built from this object is shown in a
 * TorvolioPreview, but only after Preview3D has been set.
 */
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;

//-----------------------------------------------------------------------------------------------------------------------
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;

using Torvolio.CaltaRa.Materials;
using static Torvolio.CaltaRa.Model.BTerrain;
//-----------------------------------------------------------------------------------------------------------------------
namespace Torvolio.CaltaRa.Elements.Terrain
{
	// class 'TerrainElementWaterProperties'
	[Serializable]
	[ClassVersion(12)]
	public class TerrainElementWaterProperties : AECProperties, ICyDialogPageProvider, ICyDialogPreviewProvider
	{
		#region --- data members ---
		/// <summary>
		/// Outline of the water area; the setter of Poly stores the given reference without copying
		/// it.
		/// </summary>
		private Poly3							poly				= new Poly3();
		private TerrainElementWater.Style		style				= TerrainElementWater.Style.Lake;
		private double							width				= 1.0;
		/// <summary>
		/// Preview host assigned from outside through Preview3D; while it is null both preview
		/// methods do nothing.
		/// </summary>
		private Preview.TorvolioPreview				preview3D			= null;
		/// <summary>
		/// Built lazily from these properties by the preview methods; the copy constructor and
		/// Clone leave it null in the copy.
		/// </summary>
		private TerrainElementWater				previewObj			= null;
		private LineProperties					lineProps			= new LineProperties( LineProperties.Default);
		private HatchFillProperties				fillProps			= new HatchFillProperties( HatchFillProperties.Empty);
		private bool							editInDialog		= false;
		/// <summary>
		/// The same instance is the single entry of texTransformList, so TextureTransformList and
		/// TextureTransform expose one object, which CopyValuesTo updates in place.
		/// </summary>
		private Transform3D						texTransform		= new Transform3D();
		private Transform3DList					texTransformList	= new Transform3DList();
		/// <summary>
		/// New objects start at 0.0 and 0.1, while streams older than version 12 are read back as
		/// 0.01 and 0.04.
		/// </summary>
		private double							height				= 0.0;
		private double							heightBelowGround	= 0.1;
		//---------------------------------------------------------------------------------------------------------
		private const int dataVersion = 12;
		//---------------------------------------------------------------------------------------------------------
		#endregion // data members

		#region --- constructor / destructor ---
		/// <summary>
		/// default constructor
		/// </summary>
		public TerrainElementWaterProperties() : this( false)
		{
			// Default outline is a 2 by 3 rectangle centred on the origin at z 0, with corners
			// (-1, 1.5), (1, 1.5), (1, -1.5) and (-1, -1.5).
			poly.Points.Add( new Vector3( -1.0f, +1.5f, 0.0f));
			poly.Points.Add( new Vector3( 1.0f, +1.5f, 0.0f));
			poly.Points.Add( new Vector3( 1.0f, -1.5f, 0.0f));
			poly.Points.Add( new Vector3( -1.0f, -1.5f, 0.0f));
		}

		/// <summary>
		/// Also runs first for the parameterless constructor; with false, no default materials are
		/// created here, so they come later from CreateDefaultMaterials or ReadDefaults.
		/// </summary>
		public TerrainElementWaterProperties( bool createDefaultMaterials) : base( typeof(TerrainElementWater), 0)
		{
			texTransformList.Add( texTransform);

			if( createDefaultMaterials)
				CreateDefaultMaterials();
		}

		/// <summary>
		/// copy constructor
		/// </summary>
		/// <param name="source">the source object</param>
		public TerrainElementWaterProperties( TerrainElementWaterProperties source) : base( source)
		{
			if( source == null)
				throw new BaseArgumentNullException( "source" , "Trying to initialize a 'TerrainElementWaterProperties' object using a null reference.");

			// The polygon is cloned and the line, fill and texture objects are rebuilt through
			// their copy constructors, so editing the copy does not change the source.
			poly				= (Poly3)source.poly.Clone();
			style				= source.style;
			width				= source.width;
			lineProps			= new LineProperties( source.lineProps);
			fillProps			= new HatchFillProperties( source.fillProps);
			editInDialog		= source.editInDialog;
			texTransform		= new Transform3D( source.texTransform);
			height				= source.height;
			heightBelowGround	= source.heightBelowGround;

			// The copy's own new transform, not the source's, becomes the list entry.
			texTransformList.Add( texTransform);
		}

		/// <summary>
		/// Poly, Style, Width, LineProps and TexTransform are read without a fallback, so
		/// SerializationInfo throws here if a stream lacks one of them.
		/// </summary>
		protected TerrainElementWaterProperties(SerializationInfo b, StreamingContext c) : base( b, c)
		{
			poly = (Poly3)b.GetValue( "Poly", typeof( Poly3));
			style = (TerrainElementWater.Style)b.GetValue( "Style", typeof( TerrainElementWater.Style));
			width = (double)b.GetValue( "Width", typeof(double));
			lineProps = (LineProperties)b.GetValue( "LineProps", typeof(LineProperties));
			texTransform = (Transform3D)b.GetValue( "TexTransform", typeof(Transform3D));
			// The deserialized transform replaces the field initializer's instance before it is
			// listed, keeping the field and the list entry the same object.
			texTransformList.Add( texTransform);

			try
			{
				// Streams before version 11 stored the fill as plain FillProperties, which is
				// wrapped in a HatchFillProperties; from version 11 on it is stored as
				// HatchFillProperties directly.
				if( this.DataVersion < 11)
					fillProps = new HatchFillProperties( (FillProperties)b.GetValue( "FillProps", typeof( FillProperties)));
				else
					fillProps = (HatchFillProperties)b.GetValue( "FillProps", typeof( HatchFillProperties));
			}
			catch( Exception ex)
			{
				// A fill that cannot be read is logged and replaced by an empty
				// HatchFillProperties instead of failing the whole object.
				Logging.Log( this, ex);
				fillProps = new HatchFillProperties();
			}

			// Only version 12 and later streams contain the two heights; a missing key there, or
			// any older stream, falls back to 0.01 and 0.04.
			if( this.DataVersion > 11)
			{
				try
				{
					height = b.GetDouble( "Height");
					heightBelowGround = b.GetDouble( "HeightBelowGround");
				}
				catch
				{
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
		//---------------------------------------------------------------------------------------------------------
		#endregion // constructor / destructor

		#region --- methods ---
		/// <summary>
		/// Copies all values from this object to the destination object.
		/// </summary>
		/// <param name="destination">The object that gets the new values of this object.</param>
		public override void CopyValuesTo( CyDialogData destination)
		{
			if( destination == null)
				throw new BaseArgumentNullException( "destination");

			// Copying onto itself would only replace the polygon with a clone of itself, so it
			// returns early.
			if( destination == this)
				return;

			TerrainElementWaterProperties obj = destination as TerrainElementWaterProperties;
			if( obj == null)
				throw new BaseArgumentException( "Parameter has not type 'TerrainElementWaterProperties'." , "destination");

			// Line, fill and texture values are copied into the destination's existing instances,
			// keeping references to them valid, while the polygon is replaced by a fresh clone.
			base.CopyValuesTo( destination);
			obj.poly = (Poly3)this.poly.Clone();
			obj.style = this.style;
			obj.width = this.width;
			(this.lineProps as CyDialogData).CopyValuesTo( obj.lineProps);
			(this.fillProps as CyDialogData).CopyValuesTo( obj.fillProps);
			obj.editInDialog = this.editInDialog;
			this.texTransform.CopyValuesTo( obj.texTransform);
			obj.height = this.height;
			obj.heightBelowGround = this.heightBelowGround;
			obj.ObjectName = this.ObjectName;
		}

		/// <summary>
		/// Adds one dialog page (part) to the property dialog.
		/// </summary>
		/// <param name="args">The arguments of the call that provides the parameters to collect the properties.</param>
		/// <returns>Returns true in case of success, otherwise false is returned.</returns>
		public bool AddDialogPages( CyDialogPageArgs args)
		{
			// This class adds no pages itself; both events receive the same args object, and the
			// result is true in every case.
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs( args);
			FireAddingDialogPages( eventArgs);

			FireAddedDialogPages( eventArgs);

			return true;
		}

		/// <summary>
		/// Reads all user defined default values from the registry. 
		/// </summary>
		/// <returns>True in case of success, otherwise false is returned.</returns>
		public bool ReadDefaults( CyDialogDefaultsEventArgs eventArgs)
		{
			// res becomes false only when no configuration category is given; the material list is
			// still filled in that case.
			bool res = true;

			CyConfigCategory cyCategory = eventArgs.ConfigCategory;
			if( cyCategory != null)
			{
				// texture transformation
				CyConfigOption opt = cyCategory.Options["TexTransform"];
				// A missing or null option resets the matrix to identity and the width to 1.0; a
				// stored value of another type makes the cast throw.
				if( opt != null && opt.Value != null)
				{
					Matrix4 matrix = (Matrix4)opt.Value;
					texTransform.Matrix = matrix;
				}
				else
					texTransform.Matrix = Matrix4.identityMatrix;

				opt = cyCategory.Options["Width"];
				if( opt != null && opt.Value != null)
					width = (double)opt.Value;
				else
					width = 1.0f;

				lineProps.ReadDefaults( eventArgs);
				((FillProperties)fillProps).ReadDefaults( eventArgs);

				// A user-saved material is preferred over the database default; the material
				// replaces whatever is already in the list.
				AECMaterial defMat = AECManager.UserMaterials[this.UniqueTypeDescription , 0 , 0] as AECMaterial;
				// A material the user saved for this type is preferred; the database default for
				// water is created only when none is stored.
				if( defMat == null)
					defMat = AECManager.MaterialDatabase.CreateMaterial( AECManager.MaterialDatabase.GetDefaultMaterialName( "aecMatTerrainElementWater"), false, true);

				// Existing materials are disposed and cleared first, so after this the list holds
				// exactly the one chosen material.
				if( defMat != null)
				{
					if( materials.Count > 0)
					{
						this.materials.DisposeVisuMaterials();
						this.materials.Clear();
					}
					this.materials.Add( defMat);
				}
			}
			else
				res = false;

			// Covers a missing category and both lookups returning null; the list stays empty only
			// if the database also returns no material.
			if( materials.Count == 0)
				CreateDefaultMaterials();

			return( res);
		}

		/// <summary>
		/// Writes all user defined default values to the registry.
		/// </summary>
		/// <returns>True in case of success, otherwise false is returned.</returns>
		public bool WriteDefaults( CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory cyCategory = eventArgs.ConfigCategory;
			if( cyCategory == null)
				return( false);

			// texture transformation
			CyConfigOption opt = cyCategory.Options["TexTransform" , true];
			if( opt != null)
				opt.Value = this.texTransform.Matrix;

			opt = cyCategory.Options["Width" , true];
			if( opt != null)
				opt.Value = this.width;

			lineProps.WriteDefaults( eventArgs);
			((FillProperties)fillProps).WriteDefaults( eventArgs);

			// materials
			AECManager.UserMaterials.Add( new AECMaterialContainerElement( this.UniqueTypeDescription , 0 , 0 , this.materials[0] as AECMaterial));
			AECManager.UserMaterials.Write();

			// The result reflects only PersistChanges, not the material write.
			return( cyCategory.Configuration.PersistChanges());
		}

		public TorvolioPreview Preview3D
		{
			get { return( preview3D); }
			set { preview3D = value; }
		}

		public object PreviewObject
		{
			get { return( previewObj); }
		}

		public Transform3D TextureTransform
		{
			get { return( texTransform); }
		}

		/// <summary>
		/// Returns the first material, or AECMaterial.Default while the list is empty.
		/// </summary>
		public IAECMaterial Material
		{
			get
			{
				if( this.Materials.Count > 0)
					return( this.Materials[0]);
				else
					return( AECMaterial.Default);
			}
		}

		/// <summary>
		/// Rebuilds the preview scene from scratch and frames it; an existing preview object is
		/// reused without applying the current data to it.
		/// </summary>
		public void CreatePreviewObject()
		{
			if( preview3D != null)
			{
				if( previewObj == null)
					previewObj = new TerrainElementWater( this);

				preview3D.Scene.ClearScene();
				preview3D.Scene.AddObject( previewObj.CreateVisualizationObject());
				preview3D.ShowAll();
			}
		}

		/// <summary>
		/// An existing preview object is updated through ApplyDataToObject; the scene is rebuilt
		/// and refreshed only for DataApplied, while other reasons only update the object.
		/// </summary>
		public void UpdatePreviewObject( CyDialogChangeEventArgs eventArgs)
		{
			if( preview3D != null)
			{
				if( previewObj == null)
					previewObj = new TerrainElementWater( this);
				else
					previewObj.ApplyDataToObject( this , eventArgs);

				if( eventArgs.Reason == DialogChangeReason.DataApplied)
				{
					preview3D.Scene.ClearScene();
					preview3D.Scene.AddObject( previewObj.GetVisualizationObject());
					preview3D.ShowAll();
					preview3D.Refresh();
				}
			}
		}

		/// <summary>
		/// Returns a clone of this object.
		/// </summary>
		/// <returns>deep clone of the object</returns>
		public override object Clone()
		{
			return new TerrainElementWaterProperties( this);
		}

		/// <summary>
		/// see base class
		/// </summary>
		public override void GetObjectData( SerializationInfo info , StreamingContext context)
		{
			// DataVersion is set to the current version before the base data are written, and the
			// reading constructor branches on that value.
			this.DataVersion = dataVersion;

			base.GetObjectData( info, context);
			info.AddValue( "Poly" , poly);
			info.AddValue( "Style" , style);
			info.AddValue( "Width" , width);
			info.AddValue( "LineProps" , lineProps);
			info.AddValue( "FillProps" , fillProps);
			info.AddValue( "TexTransform" , texTransform);

			// Written last; readers look for them only when DataVersion is above 11.
			info.AddValue( "Height" , height);
			info.AddValue( "HeightBelowGround" , heightBelowGround);
		}
		//---------------------------------------------------------------------------------------------------------
		#endregion // methods

		#region --- properties ---
		public Poly3 Poly
		{
			get { return( poly); }
			set { poly = value; }
		}

		public TerrainElementWater.Style Style
		{
			get { return( style); }
			set { style = value; }
		}

		public double Width
		{
			get { return( width); }
			set { width = value; }
		}

		[AssignablePropertyAttribute( typeof(ResourceHelper) , "strLineProps" , AssignablePropertyType.ConfigVisibility)]
		public LineProperties LineProps
		{
			get { return( lineProps); }
		}

		[AssignablePropertyAttribute( typeof(ResourceHelper) , "strFilling" , AssignablePropertyType.ConfigVisibility)]
		public HatchFillProperties FillProps
		{
			get { return( fillProps); }
		}

		public bool EditInDialog
		{
			get { return( editInDialog); }
			set { editInDialog = value; }
		}

		[AssignableProperty( typeof(ResourceHelper) , "strTextureTransform" , AssignablePropertyType.ConfigVisibility)]
		public override Transform3DList TextureTransformList
		{
			get { return( texTransformList); }
		}

		[AssignableProperty( typeof(ResourceHelper) , "strExcavationDepth" , AssignablePropertyType.PropertyViewVisibility)]
		public double HeightBelowGround
		{
			get { return( heightBelowGround); }
			set { heightBelowGround = value; }
		}

		[AssignableProperty( typeof(ResourceHelper) , "strHeightAboveTerrain" , AssignablePropertyType.PropertyViewVisibility)]
		public double Height
		{
			get { return( height); }
			set { height = value; }
		}
		//---------------------------------------------------------------------------------------------------------
		#endregion // properties

		#region --- implementations ---

		/// <summary>
		/// creates a member in the 'materials' array according to the requested material for the element
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			// Disposes and clears any existing materials, then adds the database default for
			// water; if the database returns null the list stays empty and Material falls back to
			// AECMaterial.Default.
			if( materials.Count > 0)
			{
				this.materials.DisposeVisuMaterials();
				this.materials.Clear();
			}

			// element material
			AECMaterial mat = AECManager.MaterialDatabase.CreateMaterial( AECManager.MaterialDatabase.GetDefaultMaterialName( "aecMatTerrainElementWater") , false , true);
			if( mat != null)
				materials.Add( mat);
		}
		#endregion //implementations
	}
}
