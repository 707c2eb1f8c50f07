using System;
using System.Collections.Generic;
using System.Security.Permissions;
using Brivelin.CyAEC.Materials;
using Brivelin.CyCore;
using Brivelin.CyCore.Attributes;
using Brivelin.CyCore.DialogControls;
using Brivelin.CyCore.Styles;
using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.Configuration;
using Brivelin.CyAEC.Elements.Generic;
using Brivelin.CyAEC.Elements.Slab;
using System.Runtime.Serialization;
using Brivelin.CyAEC.Elements.Term;
using Brivelin.CyAEC.Collections;
using Brivelin.CyGUI.Base;
using Brivelin.CyAEC.Attributes;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyutilWin32;
using Brivelin.CyAEC.Elements.Wall;
using Brivelin.CyMath.Toolset;
using Brivelin.CyMath.Collections;
using Brivelin.CyAEC.Settings;
using System.Linq;
using Brivelin.CyCore.NamedViews;

namespace Brivelin.CyAEC.Elements.Surfaces
{
    /// <summary>
    /// Provides properties using for surfaces.
    /// </summary>
    [Serializable]
    [ClassVersion(10)]
    public class BaseSurfaceProperties : AECProperties
    {
        /// <summary>
        /// The texture transform is the only entry of transformList; every place that replaces it
        /// must clear the list and add it again.
        /// </summary>
        private Transform3D texTransform = new Transform3D();
        private Vector3 dimensions;
        /// <summary>
        /// Readonly, so the list is only cleared and refilled, never replaced.
        /// </summary>
        private readonly Transform3DList transformList = new Transform3DList(1);

        /// <summary>
        /// Offset from the main reference position.
        /// </summary>
        private Double offset;
        private readonly String defaultMaterial;
        private readonly LineProperties lineProperties = new LineProperties();
        /// <summary>
        /// Data version 10 is the first that stores contours; it is written in GetObjectData and
        /// checked on load.
        /// </summary>
        private const Int32 VERSION = 10;
        protected Boolean ignoreMaterials;
	    protected List<SurfaceContour> contours;

        /// <summary>
		/// Initializes a new instance of the <see cref="BaseSurfaceProperties"/> class.
		/// </summary>
        /// <param name="type">Type to create properties for.</param>
        /// <param name="subType">Sub type of the object.</param>
        /// <param name="material">Default material.</param>
        /// <param name="ignoreMaterials">Use the default material or not.</param>
        public BaseSurfaceProperties(Type type, int subType, String material, Boolean ignoreMaterials = false) : base(type, subType)
		{
			defaultMaterial = material;
            this.ignoreMaterials = ignoreMaterials;
            if (ignoreMaterials == false)
            {
                CreateDefaultMaterials();
            }
            else
            {
                transformList.Add(this.texTransform);
            }
			// A default thickness of 0.01 with zero width and height.
			dimensions = new Vector3(0, 0, 0.01);

			// New properties start with no contours, so MainContour would throw until a contour is
			// added.
			this.contours = new List<SurfaceContour>();
		}

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseSurfaceProperties"/> class from passed parameters.
        /// </summary>
        /// <param name="source"><see cref="BaseSurfaceProperties"/> object to copy values from.</param>
        public BaseSurfaceProperties(BaseSurfaceProperties source) : base(source)
        {
            // Copy may only use texTransform and lineProperties after the field initializers have
            // created them.
            defaultMaterial = source.defaultMaterial;
            source.Copy(this);
            transformList.Add(this.texTransform);
        }

        /// <summary>
        /// Deserialisation constructor.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
		protected BaseSurfaceProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			dimensions = (Vector3)info.GetValue("Dimensions", typeof(Vector3));
			texTransform = (Transform3D)info.GetValue("TexTransform", typeof(Transform3D));
			// The loaded transform is registered as the list entry so TextureTransformList sees
			// the loaded value.
			transformList.Add(this.texTransform);
			// Older data has no Offset and LineProps. If Offset is missing, LineProps is skipped
			// too and keeps the default line properties from the initializer.
			try
			{
				this.offset = (Double)info.GetValue("Offset", typeof(Double));
				this.lineProperties = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
			}
			catch
			{
				// in case we are loading from an older version
				offset = 0;
			}

		    // Contours are read only from data at version 10 or later; a failed read is logged and
		    // treated as missing.
		    if (this.DataVersion > VERSION - 1)
		    {
                try
                {
                    this.contours = (List<SurfaceContour>)info.GetValue("Contours", typeof(List<SurfaceContour>));
                }
                catch(Exception ex)
                {
                    Logging.Log(this, ex.Message);
                }
            }

            // Loaded data always ends up with at least one contour, so MainContour can be used.
            // The placeholder references an empty Guid.
            if (this.contours == null)
            {
                this.contours = new List<SurfaceContour>();
                this.contours.Add(new SurfaceContour(new Guid()));
            }

        }

        /// <summary>
        /// Copies values from data object to destination.
        /// </summary>
        /// <param name="destination">Destination of the values.</param>
		[SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.SerializationFormatter)]
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this)
			{
				return;
			}
			// A direct cast throws for a wrong type before the null check below can act.
			BaseSurfaceProperties typedDestination = (BaseSurfaceProperties)destination;
			if (typedDestination == null)
			{
                throw new BaseArgumentException("Parameter has not type 'BaseSurfaceProperties'.", "destination");
			}
            // When materials are ignored the base copy is skipped entirely, so base values such as
            // materials are not copied either.
            if (this.ignoreMaterials == false)
            {
                base.CopyValuesTo(typedDestination);
            }
            Copy(typedDestination);
		}

        /// <inheritdoc/>
		public override object Clone()
		{
			return new BaseSurfaceProperties(this);
		}

        /// <inheritdoc/>
		[SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.SerializationFormatter)]
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
            // The version is set before the base writes it, so newly saved data is always read
            // back with contours.
            this.DataVersion = VERSION;
			base.GetObjectData(info, context);
			info.AddValue("Dimensions", dimensions);
			info.AddValue("TexTransform", texTransform);
		    info.AddValue("Contours", this.contours);
			info.AddValue("Offset", offset);
			info.AddValue("LineProps", lineProperties);
		}
        
        private void Copy(BaseSurfaceProperties typedDestination)
		{
			// A null dimensions value is replaced with a zero vector before copying.
			if (dimensions == null)
			{
				dimensions = new Vector3();
			}
			typedDestination.dimensions = new Vector3(dimensions.x, dimensions.y, dimensions.z);
			typedDestination.offset = offset;
		    // Contours are copied one by one so the destination shares no contour objects with
		    // this instance.
		    typedDestination.contours = new List<SurfaceContour>();
		    foreach (SurfaceContour contour in this.contours)
		    {
		        typedDestination.contours.Add(new SurfaceContour(contour));
            }
			// Values are copied into the destination's existing objects, so its transformList
			// entry stays valid.
			texTransform.CopyValuesTo(typedDestination.texTransform);
			lineProperties.CopyValuesTo(typedDestination.lineProperties);
		}

        /// <summary>
        /// Reads the default values from the configuration.
        /// </summary>
        /// <param name="eventArgs">Arguments providing the configuration category.</param>
        /// <returns>True if the defaults have been read from a configuration category.</returns>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
            {
                // Without a configuration category only the materials are reset to their defaults,
                // and false is returned.
                CreateDefaultMaterials();
                return false;
            }

            CyConfigOption option = category.Options["Thickness"];
            if (option != null && option.Value != null)
            {
                // The casts throw if a stored option holds a type other than the one expected.
                dimensions.z = (double)option.Value;
            }

            option = category.Options["Offset"];
            if (option != null && option.Value != null)
            {
                offset = (double)option.Value;
            }

            option = category.Options["TexTransform"];
            if (option != null && option.Value != null)
            {
                texTransform.Matrix = (Matrix4)option.Value;
            }
            else
            {
                // A missing texture option resets the transform to identity rather than keeping
                // the current one.
                texTransform.Matrix = Matrix4.identityMatrix;
            }
            return true;
        }

        /// <summary>
        /// Writes the current values as defaults to the configuration.
        /// </summary>
        /// <param name="eventArgs">Arguments providing the configuration category.</param>
        /// <returns>True if the changes have been persisted.</returns>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
            {
                return false;
            }

            // The true argument has the options created when they are missing.
            CyConfigOption option = category.Options["Thickness", true];
            if (option != null)
            {
                option.Value = dimensions.z;
            }

            option = category.Options["Offset", true];
            if (option != null)
            {
                option.Value = offset;
            }

            option = category.Options["TexTransform", true];
            if (option != null)
            {
                option.Value = texTransform.Matrix;
            }

            // Only the first material is stored, as a user material for this type.
            if (materials.Count > 0)
            {
                AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, 0, 0, materials[0] as AECMaterial));
                AECManager.UserMaterials.Write();
            }
            return category.Configuration.PersistChanges();
        }

        /// <inheritdoc/>
		public override void CreateDefaultMaterials()
		{
			if (materials.Count > 0)
            {
                materials.DisposeVisuMaterials();
				materials.Clear();
			}
            // The transform list is always cleared so the new transform is its only entry.
            transformList.Clear();
			AECMaterial mat = AECManager.MaterialDatabase.CreateMaterial(defaultMaterial, false, true);
		    // The new transform replaces the old one, so any transform reference held elsewhere no
		    // longer follows this instance.
		    texTransform = new Transform3D();
			if (mat != null)
			{
				materials.Add(mat);
                mat.LoadVisuMaterial();

                // The transform is scaled to the texture's physical size only when both sizes are
                // above 1e-05. Example: a width of 0.5 and a height of 0.25 give scale factors of
                // 2 and 4.
                if (mat.VisuMaterial != null && mat.VisuMaterial.BaseTexture != null
                    && Math.Abs(mat.VisuMaterial.BaseTexture.PhysicalWidth) > 1e-05
                    && Math.Abs(mat.VisuMaterial.BaseTexture.PhysicalHeight) > 1e-05)
                {
                    texTransform.Scale(1d / mat.VisuMaterial.BaseTexture.PhysicalWidth, 1d / mat.VisuMaterial.BaseTexture.PhysicalHeight);
                }
			}

            transformList.Add(this.texTransform);
		}

        /// <inheritdoc/>
        public override Transform3DList TextureTransformList
        {
            get { return transformList; }
        }

        /// <summary>
		/// Gets or sets the thickness of the slab.
		/// </summary>
		public double Thickness
		{
			get
			{
				return dimensions.z;
			}
			set
			{
				dimensions.z = value;
			}
		}

        /// <summary>
        /// Gets or sets the width of the slab.
        /// </summary>
		public double Width
		{
			get
			{
				return dimensions.x;
			}
			set
			{
				dimensions.x = value;
			}
		}

        /// <summary>
        /// Gets or sets the height of the slab.
        /// </summary>
		public double Height
		{
			get
			{
				return dimensions.y;
			}
			set
			{
				dimensions.y = value;
			}
		}

        /// <summary>
		/// Gets or sets the offset of the slab.
		/// </summary>
		/// <value>The offset of the slab.</value>
		public double Offset
		{
			get
			{
				return offset;
			}
			set
			{
				offset = value;
			}
		}

        /// <summary>
		/// Gets or sets the material of the slab.
		/// </summary>
		/// <value>The material of the slab.</value>
		public IAECMaterial Material
		{
			get
			{
                if (materials.Count > 0)
                {
                    return materials[0] as IAECMaterial;
                }
                else{
                    return null;
                }
			}
            set
            {
                // If the list is missing it is created; an empty list gets the value added;
                // otherwise the first material is replaced.
                if (this.materials == null)
                {
                    this.materials = new AECMaterialList() { value };
                }
                else if (materials.Count == 0)
                {  
                    this.materials.Add(value);
                }
                else
                {
                    this.materials[0] = value;
                }
            }
		}

        /// <summary>
        /// Gets the contours of the surface.
        /// </summary>
		public List<SurfaceContour> Contours
        {
            get
            {
                return this.contours;
            }
        }

        /// <summary>
        /// Gets the first contour of the surface.
        /// </summary>
        public SurfaceContour MainContour
        {
            get
            {
                // Throws when there are no contours, which can happen for newly constructed
                // properties.
                return this.contours[0];
            }
        }

        /// <summary>
        /// Gets the line properties of the contour.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strContourLineProps", AssignablePropertyType.Line)]
        public LineProperties LineProps
        {
            get
            {
                return this.lineProperties;
            }
        }

        public Boolean IgnoreMaterials
        {
            get
            {
                return this.ignoreMaterials;
            }
            set
            {
                this.ignoreMaterials = value;
            }
        }
	}

	/// <summary>
	/// Border offsets and flags for one contour of a surface, tied to the referenced object by
	/// RefGuid.
	/// </summary>
	[Serializable]
	public class SurfaceContour : ICloneable, ISerializable
	{
	    private double leftBorder;
	    private double rightBorder;
	    private double upperBorder;
	    private double lowerBorder;
	    private bool uniformContour;
	    private Guid guid;
	    private bool createContour;
	    private bool inverted;
	    private bool innerContour;

        /// <summary>
        /// Initializes a new instance of the <see cref="SurfaceContour"/> class.
        /// </summary>
        /// <param name="refGuid">Guid of the referred surface.</param>
	    public SurfaceContour(Guid refGuid)
        {
            // New contours are created enabled, with all borders at zero.
            this.createContour = true;
            this.guid = refGuid;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SurfaceContour"/> class from passed parameters.
        /// </summary>
        /// <param name="source"><see cref="SurfaceContour"/> object to copy values from.</param>
        public SurfaceContour(SurfaceContour source)
        {
            this.createContour = source.createContour;
            this.leftBorder = source.leftBorder;
            this.rightBorder = source.rightBorder;
            this.upperBorder = source.upperBorder;
            this.lowerBorder = source.lowerBorder;
            this.guid = source.guid;
            this.uniformContour = source.uniformContour;
            this.innerContour = source.innerContour;
            this.inverted = source.inverted;

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SurfaceContour"/> class from passed parameters.
        /// </summary>
        /// <param name="info">Serialization information.</param>
        /// <param name="context">Streaming context.</param>
        public SurfaceContour(SerializationInfo info, StreamingContext context)
        {
            this.leftBorder = info.GetDouble("LeftBorder");
            this.rightBorder = info.GetDouble("RightBorder");
            this.upperBorder = info.GetDouble("UpperBorder");
            this.lowerBorder = info.GetDouble("LowerBorder");
            // Only IsUniformBorder is optional on load; the other keys must be present or
            // deserialization throws.
            try
            {
                this.uniformContour = info.GetBoolean("IsUniformBorder");
            }
            catch
            {
                this.uniformContour = false;
            }

            this.innerContour = info.GetBoolean("InnerContour");
            this.inverted = info.GetBoolean("Inverted");

            this.createContour = info.GetBoolean("Create");
            this.guid = (Guid)info.GetValue("RefGuid", typeof(Guid));
        }

        /// <summary>
        /// Clones from <see cref="SurfaceContour"/> object.
        /// </summary>
        /// <returns>Returns new cloned <see cref="SurfaceContour"/> object.</returns>
        public object Clone()
        {
            return new SurfaceContour(this);
        }

        /// <summary>
        /// Gets the object data of <see cref="SurfaceContour"/> object.
        /// </summary>
        /// <param name="info">Serialization information.</param>
        /// <param name="context">Streaming context.</param>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("LeftBorder", this.leftBorder);
            info.AddValue("RightBorder", this.rightBorder);
            info.AddValue("UpperBorder", this.upperBorder);
            info.AddValue("LowerBorder", this.lowerBorder);
            info.AddValue("Create", this.createContour);
            info.AddValue("RefGuid", this.guid);
            info.AddValue("InnerContour", this.innerContour);
            info.AddValue("Inverted", this.inverted);
            info.AddValue("IsUniformBorder", this.uniformContour);
        }

        /// <summary>
        /// Gets and sets the distance from left border of the contour to the reference object's contour border.
        /// </summary>
        public double LeftBorder { get { return this.leftBorder; } set { this.leftBorder = value; } }
        
        /// <summary>
        /// Gets and sets the distance from right border of the contour to the reference object's contour border.
        /// </summary>
        public double RightBorder { get { return this.rightBorder; } set { this.rightBorder = value; } }

        /// <summary>
        /// Gets and sets the distance from upper border of the contour to the reference object's contour border.
        /// </summary>
        public double UpperBorder { get { return this.upperBorder; } set { this.upperBorder = value; } }

        /// <summary>
        /// Gets and sets the distance from lower border of the contour to the reference object's contour border.
        /// </summary>
        public double LowerBorder { get { return this.lowerBorder; } set { this.lowerBorder = value; } }

        /// <summary>
        /// Gets and sets whether or not use different inverted contour.
        /// </summary>
        public bool Inverted { get { return this.inverted; } set { this.inverted = value; } }

        /// <summary>
        /// Gets and sets whether or not create contour.
        /// </summary>
        public bool Create { get { return this.createContour; } set { this.createContour = value; } }

        /// <summary>
        /// Gets and sets the referred object.
        /// </summary>
        public Guid RefGuid { get { return this.guid; } set { this.guid = value; } }

        /// <summary>
        /// Gets and sets whether or not use the same border parameters for all sides.
        /// </summary>
        public Boolean IsUniformBorder { get { return this.uniformContour; } set { this.uniformContour = value; } }

        /// <summary>
        /// Gets and sets whether or not the contour is an outer or an inner one.
        /// </summary>
	    public bool InnerContour { get {return this.innerContour;} set { this.innerContour = value; } }
	}
}
