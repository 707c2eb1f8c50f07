/*
 * Holds the editable settings of a surface element: thickness, width and height packed in one
 * vector, an offset, contour line settings, a list of contours and a texture transform derived
 * from its material. The material name given at construction drives CreateDefaultMaterials, which
 * fills the inherited materials list and rebuilds the single-entry texture transform list, unless
 * ignoreMaterials is set. Copies go through the public CopyValuesTo, which copies base data only
 * when materials are not ignored and then hands over to the private overload for this class's own
 * fields. GetObjectData writes version 10, and the serialization constructor reads the same keys
 * while tolerating streams that lack the offset, line properties or contours. ReadDefaults and
 * WriteDefaults exchange thickness, offset and texture matrix with a configuration category.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Surfaces
{
	[Serializable()]
	[ClassVersion( 10 )]
	public class BaseSurfaceProperties : AECProperties
	{
		// Members
		private Transform3D _TexTransform = new Transform3D();
        /// <summary>
        /// Exposed through TextureTransformList. Each constructor path leaves _TexTransform as its
        /// only entry, so code that replaces _TexTransform must refresh this list as well.
        /// </summary>
        private Transform3DList _TextureTransformList = new Transform3DList(1);
        /// <summary>
        /// x is Width, y is Height and z is Thickness; the first constructor starts them at 0, 0
        /// and 0.01.
        /// </summary>
        private Vector3 _Dimensions;
		private double _Offset;
        private readonly string _Material;
	    private LineProperties _LineProps = new LineProperties ();
		private const int kClassVersion = 10;

        /// <summary>
        /// When true, the first constructor skips material creation and the public CopyValuesTo
        /// skips the base-class copy.
        /// </summary>
        protected bool ignoreMaterials;
        /// <summary>
        /// MainContour reads index 0, so this list needs at least one entry before that property is
        /// used. The serialization constructor guarantees that entry; the first constructor leaves
        /// the list empty.
        /// </summary>
        protected List<SurfaceContour> contours;

        public BaseSurfaceProperties( Type type, int subType, string material, bool ignoreMaterials = false ) : base( type, subType )
		{
            // Texture data
            this._Material = material;
            this.ignoreMaterials = ignoreMaterials;

            // Material creation also fills _TextureTransformList. The else branch adds the freshly
            // constructed transform, so the list still gets its one entry.
            if (!ignoreMaterials)
                CreateDefaultMaterials();
            else
                _TextureTransformList.Add( _TexTransform );

            this._Dimensions = new Vector3(0.0, 0.0, 0.01);

            this.contours = new List<SurfaceContour>();
        }

		public BaseSurfaceProperties( BaseSurfaceProperties source ) : base( source )
        {
			this._Material = source._Material;
			// Runs the public CopyValuesTo with the new object as destination. Base data is copied
			// only if the source does not ignore materials, and the source's texture values land
			// in this object's own _TexTransform before it is added to the list.
			source.CopyValuesTo( this );
            _TextureTransformList.Add( _TexTransform );
        }

		protected BaseSurfaceProperties( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context ) : base( info, context )
        {
            this._Dimensions = (Vector3)info.GetValue("Dimensions", typeof( Vector3 ) );
            this._TexTransform = (Transform3D)info.GetValue("TexTransform", typeof( Transform3D ) );
            // The deserialized transform object becomes the single list entry;
            // CreateDefaultMaterials is not called on this path.
            _TextureTransformList.Add(_TexTransform);

            // Streams without Offset fall back to 0.0. Because LineProps is read after Offset in
            // the same block, it then keeps the instance from the field initializer.
            try
            {
                this._Offset = info.GetDouble( "Offset" );
                this._LineProps = (LineProperties)info.GetValue( "LineProps", typeof( LineProperties ) );
            }
            catch
            {
                this._Offset = 0.0;
            }

            // Contours are stored only from version 10 on, so older data skips this read. A failed
            // read is logged and leaves contours null for the step below.
            if (DataVersion > 9)
            {
                try
                {
                    contours = (List<SurfaceContour>)info.GetValue("Contours", typeof(List<SurfaceContour>));
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex.Message);
                }
            }

            // Ensures at least one contour, so MainContour can return index 0 for data written
            // without contours.
            if (contours == null)
            {
                contours = new List<SurfaceContour>();
                contours.Add(new SurfaceContour(new Guid()));
            }
        }

		public override void CopyValuesTo( CyDialogData destination )
		{
			if( destination == null )
				throw new BaseArgumentNullException( "destination" );
			if( destination == this )
				return;
			BaseSurfaceProperties sProps = destination as BaseSurfaceProperties;
			if( sProps == null )
				throw new BaseArgumentException( "Parameter has not type '" + "BaseSurfaceProperties" + "'.", "destination" );

            // Copy values from base class
           if(!ignoreMaterials)
               base.CopyValuesTo( sProps );
           // Overload resolution picks the private CopyValuesTo(BaseSurfaceProperties) here, so
           // this is not a recursive call.
           CopyValuesTo(sProps);
        }

        public override object Clone()
        {
            return new BaseSurfaceProperties(this);
        }

	    /// <summary>
	    /// Rebuilds the materials from _Material. Old visual materials are disposed and the list
	    /// cleared, the database material is added, and its texture's physical size sets the scale.
	    /// Example: a texture 0.5 wide and 0.25 high gives a scale of 2 by 4, so texture
	    /// coordinates are divided by the physical size. Sizes at or below 0.00001 leave the
	    /// transform unscaled, which avoids dividing by nearly zero. A null material leaves the
	    /// materials list empty and the transform unscaled.
	    /// </summary>
	    public override void CreateDefaultMaterials()
	    {
            
            if (materials.Count > 0)
            {
                materials.DisposeVisuMaterials();
                materials.Clear();
            }
            _TextureTransformList.Clear();
            AECMaterial mat = AECManager.MaterialDatabase.CreateMaterial(this._Material, false, true);
            _TexTransform = new Transform3D();
            if (mat != null)
            {
                materials.Add(mat);
                mat.LoadVisuMaterial();
                if (mat.VisuMaterial != null && mat.VisuMaterial.BaseTexture != null
                    && Math.Abs(mat.VisuMaterial.BaseTexture.PhysicalWidth) > 0.00001 &&
                    Math.Abs(mat.VisuMaterial.BaseTexture.PhysicalHeight) > 0.00001)
                    _TexTransform.Scale(1.0 / mat.VisuMaterial.BaseTexture.PhysicalWidth,
                                        1.0 / mat.VisuMaterial.BaseTexture.PhysicalHeight);
            }

            // Added whether or not a material was found, so the list holds exactly one entry after
            // the Clear above.
            _TextureTransformList.Add(_TexTransform);
        }

        public override Transform3DList TextureTransformList
        {
            get
            {
                return _TextureTransformList;
            }
        }


        // Class members
        public double Thickness
		{
			get
			{
				return _Dimensions.z;
			}
			set
			{
				_Dimensions.z = value;
			}
		}
		
		public double Width
		{
			get
			{
				return _Dimensions.x;
			}
			set
			{
				_Dimensions.x = value;
			}
		}
		
		public double Height
		{
			get
			{
				return _Dimensions.y;
			}
			set
			{
				_Dimensions.y = value;
			}
		}
		
		public double Offset
		{
			get
			{
				return _Offset;
			}
			set
			{
				_Offset = value;
			}
		}
		
		/// <summary>
		/// Always means the first entry of the inherited materials list. The setter creates the
		/// list if it is null, appends when the list is empty, and otherwise replaces entry 0.
		/// </summary>
		public IAECMaterial Material
		{
			get
			{
				if( this.materials.Count > 0)
                    return materials[ 0 ];
				return null;
			}
			set
			{
                if( this.materials == null )
                    this.materials = new AECMaterialList { value };
                else
                {
                    if( this.materials.Count == 0 )
                        this.materials.Add( value );
                    else
                        this.materials[ 0 ] = value;
                }
			}
		}

        public List<SurfaceContour> Contours
        {
            get
            {
                return this.contours;
            }
        }

        /// <summary>
        /// Throws when contours is empty, for example on an object from the first constructor
        /// before any contour is added.
        /// </summary>
        public SurfaceContour MainContour
        {
            get
            {
                return this.contours[ 0 ];
            }
        }

        /// <summary>
        /// Has no setter: callers change line settings in place, and CopyValuesTo copies into the
        /// destination's existing instance.
        /// </summary>
        [AssignableProperty( typeof( ResourceHelper ), "strContourLineProps" )]
	    public LineProperties LineProps
	    {
            get{ return _LineProps; }
	    }

        public bool IgnoreMaterials
        {
            get
            {
                return ignoreMaterials;
            }
            set
            {
                ignoreMaterials = value;
            }
        }

        // ISerializable Members
		public override void GetObjectData( System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context )
		{
			//Set the class version
			base.DataVersion = kClassVersion;
			
			//Store the members
			base.GetObjectData( info, context );
			info.AddValue( "Dimensions", _Dimensions );
			info.AddValue( "TexTransform", _TexTransform );
            info.AddValue("Contours", contours);
            info.AddValue("Offset", _Offset);
			info.AddValue( "LineProps", _LineProps );
        }

		private void CopyValuesTo( BaseSurfaceProperties sProps )
		{
            // A null _Dimensions on the source is replaced with a new vector first, so the
            // destination always gets its own vector built from three components.
            if (_Dimensions == null)
                _Dimensions = new Vector3();

			//Copy the members
			sProps._Dimensions = new Vector3( _Dimensions.x, _Dimensions.y, _Dimensions.z );
            sProps._Offset = _Offset;

			// Each contour goes through the SurfaceContour copy constructor, so source and
			// destination do not share contour objects.
			sProps.contours = new List<SurfaceContour>();
			foreach( SurfaceContour contour in this.contours )
			{
                sProps.contours.Add(new SurfaceContour(contour));
			}

            // Copies into the destination's existing transform object, the instance its texture
            // transform list holds, so that list stays in step.
            _TexTransform.CopyValuesTo( sProps._TexTransform );
		    this._LineProps.CopyValuesTo( sProps._LineProps );
		}

		// IDialogDefaultsProvider Members
		public virtual bool ReadDefaults( CyDialogDefaultsEventArgs eventArgs )
		{
			//IDialogDefaultsProvider.ReadDefaults
			CyConfigCategory configCat = eventArgs.ConfigCategory;
			// Without a configuration category, the materials are rebuilt from _Material and false
			// is returned; dimensions and offset stay unchanged.
			if( configCat == null )
			{
				CreateDefaultMaterials();
				return false;
			}
			
			CyConfigOption configOpt = configCat.Options[ "Thickness" ];
			if( configOpt != null && configOpt.Value != null )
				_Dimensions.z = (double)configOpt.Value;

            configOpt = configCat.Options[ "Offset" ];
			if( configOpt != null && configOpt.Value != null )
				    _Offset = (double)configOpt.Value;
			
			// A missing texture matrix resets the transform to the identity matrix, replacing any
			// material-derived scale.
			configOpt = configCat.Options[ "TexTransform" ];
			if( configOpt != null && configOpt.Value != null )
			{
				Matrix4 tm = (Matrix4)configOpt.Value;
				_TexTransform.Matrix = tm;
			}
			else
				_TexTransform.Matrix = Matrix4.identityMatrix;
			
			return true;
		}

		public virtual bool WriteDefaults( CyDialogDefaultsEventArgs eventArgs )
		{
			//IDialogDefaultsProvider.WriteDefaults
			
			//Get the configuration category
			CyConfigCategory configCat = eventArgs.ConfigCategory;
			if( configCat == null )
				return false;
			
			CyConfigOption configOpt = configCat.Options[ "Thickness", true ];
			if( configOpt != null )
				configOpt.Value = _Dimensions.z;

            configOpt = configCat.Options["Offset", true];
            if (configOpt != null)
                configOpt.Value = _Offset;

            configOpt = configCat.Options["TexTransform", true];
			if( configOpt != null )
				configOpt.Value = _TexTransform.Matrix;

            // The first material is also stored among the user materials under this element's type
            // description, and that collection is written before the configuration is persisted.
            if (this.materials.Count > 0)
            {
                AECManager.UserMaterials.Add(
                    new AECMaterialContainerElement(
                        this.UniqueTypeDescription, 0, 0, this.materials[ 0 ] as AECMaterial
                    )
                );
                AECManager.UserMaterials.Write();
            }


            // Make the changes persistent
            return configCat.Configuration.PersistChanges();
		}
	}
}
