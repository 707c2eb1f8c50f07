/*
 * Holds the editable settings of a BaseFoundation (level, thickness, foundation type, cone flag,
 * footprint line style, texture transform and texture vectors, plus its material list) and moves
 * them between dialog copies, binary serialization, configuration defaults and a 3D preview. Both
 * copy paths end in CopyFoundationValuesTo, which writes into the destination's existing line and
 * transform objects, so every constructor creates those objects before any copy runs. The
 * serialization constructor and GetObjectData share key names, and ReadDefaults and WriteDefaults
 * share configuration keys plus one user material slot. The preview methods build a BaseFoundation
 * from these settings and redraw it in the attached preview scene.
 */
using System;
using System.Runtime.Serialization;
using Brivelin.CyAEC.Commands;
using Brivelin.CyAEC.Elements.Layer;
using Brivelin.CyAEC.Geometry;
using Brivelin.CyAEC.Materials;
using Brivelin.CyAEC.Resources;
using Brivelin.CyCatalog;
using Brivelin.CyCore;
using Brivelin.CyCore.Data;
using Brivelin.CyCore.Interfaces;
using Brivelin.CyCore.UndoRedo;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.Position;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyPlugIn;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.Configuration;
using Brivelin.PrilaZo.IO;
using Brivelin.Preview;

namespace Brivelin.CyAEC.Elements.Foundation
{
	#region BaseFoundationProperties class
	/// <summary>
	/// Represents a holder class for the properties of a <see cref="BaseFoundation"/>.
	/// </summary>
	[ClassVersion(10)]
	[Serializable()]
	public class BaseFoundationProperties : 
		AECProperties, 
		ICyDialogPageProvider, 
		ICyDialogDefaultsProvider, 
		ICyDialogPreviewProvider
	{
		/// <summary>
		/// Each constructor adds mTextureTransform to this list, so TextureTransformList exposes
		/// the same instance the texture settings edit; assigning a new object to mTextureTransform
		/// without adding it here would leave the list holding the old one.
		/// </summary>
		private readonly Transform3DList mTexTransformList = new Transform3DList(1);
        #region Protected serialization for .NET 2.0
        /// <summary> 
        /// Serialization constructor.
        /// </summary>           
        /// <param name="info">The Serialization information.</param>
        /// <param name="context">The Streaming context.</param>
        protected BaseFoundationProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // SerializationInfo getters throw when a key is absent, so the empty catch ends
            // reading at the first missing entry; every field after it keeps its default (0, false
            // or null), and the null checks below repair the two reference fields.
            try
            {
                mLevel          = (Double)info.GetValue("Level", typeof(Double));
                mThickness      = (Double)info.GetValue("Thickness", typeof(Double));
                mFoundationType = (FoundationType)info.GetInt32("FoundationType");

                mLineProps       = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
                mTextureTransform = (Transform3D)info.GetValue("TexTransform", typeof(Transform3D));
                // The read transform is registered here; if reading stops before this point, the
                // fallback below creates and registers one instead.
                mTexTransformList.Add(mTextureTransform);

                mUseMaterialFillProperties = info.GetBoolean("UseMaterialFillProps");
                
                Vector3 texMat0 = (Vector3)info.GetValue("texMat0", typeof(Vector3));
                Vector3 texMat1 = (Vector3)info.GetValue("texMat1", typeof(Vector3));
                // The vectors are kept only as a pair; GetObjectData writes null for both when
                // mTexMat is unset, and mTexMat then stays null.
                if (texMat0 != null && texMat1 != null)
                    mTexMat = new Vector3[2] { texMat0, texMat1 };
                mIsConus        = info.GetBoolean("isConus");

            }
            catch { }

            // Same defaults as the main constructor: a default line style with a solid pen.
            if (mLineProps == null)
            {
                mLineProps = new LineProperties(LineProperties.Default);
                mLineProps.PenStyle = PenStyle.Solid;
            }
            if (mTextureTransform == null)
            {
                mTextureTransform = new Transform3D();
                mTexTransformList.Add(mTextureTransform);
            }
        }
        #endregion
		#region Constructors

		/// <summary>
		/// Constructor.
		/// </summary>
        /// <param name="type">The foundation type.</param>
		/// <param name="createDefaultMaterials">
		/// If <b>true</b>, default material items are created. Otherwise no material items are created. The default value passed to the argument is <b>true</b>.
		/// It may be necessary to set the value to <b>false</b> when a instance of a subclass is created to prevent double creation of materials.
		/// </param>
        public BaseFoundationProperties(FoundationType type, Boolean createDefaultMaterials)
            : base(typeof(BaseFoundation), (Int32)type)
        {
            // Matches the version GetObjectData sets before serializing.
            this.DataVersion = 10;

            mFoundationType = type;
			mLevel     = 0.0;

			// BasePlate starts at 0.4; Foundation and BucketFoundation both start at 0.8 through
			// thicknessFoundation.
			if (mFoundationType == FoundationType.BasePlate)
				mThickness = thicknessBasePlate;
			else
				mThickness = thicknessFoundation;

			mLineProps           = new LineProperties(LineProperties.Default);
			mLineProps.PenStyle  = PenStyle.Solid;

			mTextureTransform    = new Transform3D();
			mTexTransformList.Add(mTextureTransform);

			mUseMaterialFillProperties = false;

			// Passing false leaves the material list empty; FillProps and Material then return
			// their defaults.
			if (createDefaultMaterials)
				CreateDefaultMaterials();
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">Reference to a <see cref="BaseFoundationProperties"/> object.</param>
		/// <exception cref="BaseArgumentNullException">
		/// If the argument <i>source</i> is <b>null</b>.
		/// <p><b>Type:</b> <see cref="BaseArgumentNullException"/>.</p>
		/// </exception>
		public BaseFoundationProperties(BaseFoundationProperties source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source", "Trying to initialize a 'BaseFoundationProperties' object using a null reference.");

			// CopyFoundationValuesTo copies into the destination's existing line and transform
			// objects, so both must exist first; the new transform is also registered so
			// TextureTransformList holds it.
			mLineProps           = new LineProperties();
			mTextureTransform    = new Transform3D();
			mTexTransformList.Add(mTextureTransform);

			// Copies only the foundation fields; everything else comes from base(source).
			source.CopyFoundationValuesTo(this);
		}
		#endregion

		#region Methods

		#region Cloning, Copy

		/// <summary>
		/// Writes the property values of this instance to the <i>destination</i> object.
		/// </summary>
		/// <param name="destination">The destination object that receives the property values.</param>
		/// <exception cref="BaseArgumentNullException">
		/// If the argument <i>destination</i> is <b>null</b>.
		/// <p><b>Type:</b> <see cref="BaseArgumentNullException"/>.</p>
		/// </exception>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			// Copying onto itself is a no-op, which also avoids copying the line and transform
			// objects into themselves.
			if (destination == this)
				return;

			BaseFoundationProperties fOther = (BaseFoundationProperties)destination;
			if (fOther == null)
				throw new BaseArgumentException("Parameter has not type 'BaseFoundationProperties'.", "destination");

			// Base values are written first, then the foundation fields.
			base.CopyValuesTo(destination);
			
			CopyFoundationValuesTo(fOther);
		}

		/// <summary>
		/// Writes the property values of the contained in the <i>source</i> object to this instance.
		/// </summary>
		/// <param name="source">The source object that contains the property values.</param>
		/// <exception cref="BaseArgumentNullException">
		/// If the argument <i>source</i> is <b>null</b>.
		/// <p><b>Type:</b> <see cref="BaseArgumentNullException"/>.</p>
		/// </exception>
		public override void CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
			if (source == this)
				return;

			BaseFoundationProperties fOther = (BaseFoundationProperties)source;
			if (fOther == null)
				throw new BaseArgumentException("Parameter has not type 'BaseFoundationProperties'.", "source");

			// Delegates to the source's CopyValuesTo so both directions run the same
			// base-then-foundation sequence.
			fOther.CopyValuesTo(this);
		}
		#endregion

		#region ICyDialogPageProvider Members
        /// <summary>
        /// Adds no pages of its own; it raises the adding and the added notification with the same
        /// event args so handlers can contribute pages, and returns true unconditionally.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
            FireAddingDialogPages(e);
            FireAddedDialogPages(e);
            return true;
        }
		#endregion

		#region ICyDialogDefaultsProvider Members
		/// <summary>
		/// Loads level, thickness, texture matrix, fill flag and line style when a configuration
		/// category exists, then makes sure a material is present: first the user material stored
		/// for this type description at slot 0, 0 (the one WriteDefaults saves), else the built-in
		/// default. The material step runs even without a category; the result only reports whether
		/// a category was present.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory cat = eventArgs.ConfigCategory;

			if (cat != null)
			{
				mLevel           = (Double)cat.GetValue("Level", 0.0);
				// The fallback is the default thickness for this instance's type, as in the constructor.
				mThickness       = (Double)cat.GetValue("Thickness", mFoundationType == FoundationType.BasePlate ? thicknessBasePlate : thicknessFoundation);

				// Only the matrix of the existing transform is replaced, so the instance held in
				// mTexTransformList stays valid.
				mTextureTransform.Matrix = (Matrix4)cat.GetValue<Matrix4>("TexTransform", Matrix4.identityMatrix);
				mUseMaterialFillProperties = (Boolean)cat.GetValue<Boolean>("UseMaterialFillProps", false);
				
				mLineProps.ReadDefaults(eventArgs);
            }

            if (materials.Count == 0)
            {
                AECMaterial def = AECManager.UserMaterials[UniqueTypeDescription, 0, 0];
                if (def != null)
                    materials.Add(def);
            }

            // Reached when no user material was stored; CreateDefaultMaterials can still leave the
            // list empty if the database returns null.
            if (materials.Count == 0)
                CreateDefaultMaterials();

            return cat != null;
		}

        /// <summary>
        /// Stores the keys ReadDefaults reads and saves the current material as the user material
        /// for this type description at slot 0, 0. Returns false without a category, otherwise
        /// whatever PersistChanges reports.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory cat = eventArgs.ConfigCategory;

			if (cat == null)
				return false;

			if (cat != null)
			{
                cat.SetValue("Level", mLevel);
				cat.SetValue("Thickness", mThickness);

                // The texture transform and the fill flag are stored as well.
                cat.SetValue("TexTransform", mTextureTransform.Matrix);
                cat.SetValue("UseMaterialFillProps", mUseMaterialFillProperties);

				// Material yields the first list entry, or AECMaterial.Default when the list is
				// empty, and is passed through an as-cast before storing.
				AECManager.UserMaterials.Add(new AECMaterialContainerElement(this.UniqueTypeDescription, 0, 0, Material as AECMaterial));
				AECManager.UserMaterials.Write();
            }

            return (cat.Configuration.PersistChanges());
		}
		#endregion

		#region ICyDialogPreviewProvider Members
		public BrivelinPreview Preview3D
		{
			get { return mPreview3D; }
			set { mPreview3D = value; }
		}

		public object PreviewObject
		{
			get { return mPreviewObject; }
		}

		/// <summary>
		/// Builds the preview foundation once, from a clone of the parent's contour so preview
		/// edits leave the parent's outline untouched, or with a null contour when the parent is
		/// not a BaseFoundation. An existing preview object is reused as is. Does nothing until
		/// Preview3D is set.
		/// </summary>
		public void CreatePreviewObject()
		{
			if (mPreview3D == null)
				return;

			if (mPreviewObject == null)
			{
				BaseFoundation parent = this.Parent as BaseFoundation;

				if (parent != null)
					mPreviewObject = new BaseFoundation((Poly2)parent.Contour.Clone(), DialogDataObjects);
				else
					mPreviewObject = new BaseFoundation((Poly2)null, DialogDataObjects);
			}

			mPreview3D.Scene.ClearScene();
			mPreview3D.Scene.AddObject(mPreviewObject.CreateVisualizationObject());
			mPreview3D.ShowAll();
		}

		/// <summary>
		/// Same lazy creation as CreatePreviewObject, but an existing preview object is first
		/// updated from these settings through ApplyDataToObject with the change args; the scene
		/// then receives its current visualization object and is refreshed instead of ShowAll being
		/// called.
		/// </summary>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (mPreview3D == null)
				return;

			if (mPreviewObject == null)
			{
				BaseFoundation parent = this.Parent as BaseFoundation;

				if (parent != null)
					mPreviewObject = new BaseFoundation((Poly2)parent.Contour.Clone(), DialogDataObjects);
				else
					mPreviewObject = new BaseFoundation((Poly2)null, DialogDataObjects);
			}
			else
			{
				mPreviewObject.ApplyDataToObject(this, eventArgs);
			}

			mPreview3D.Scene.ClearScene();
			mPreview3D.Scene.AddObject(mPreviewObject.GetVisualizationObject());
			mPreview3D.Refresh();
		}
		#endregion

		#region BaseProperties Overrides
		/// <summary>
		/// Create default <see cref="AECMaterial"/> objects for this instance.
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			// Visualization materials of the old entries are disposed before the entries are
			// removed from the list.
			if (materials.Count > 0)
			{
				this.materials.DisposeVisuMaterials();
				this.materials.Clear();
			}

            // If the database returns null the list stays empty, and FillProps and Material fall
            // back to their defaults; otherwise the new material gets a solid fill.
            AECMaterial def = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFoundationCommon"), false, true);
            if (def != null) def.FillStyle.FillStyle = Brivelin.CyGUI.Drawing.FillStyle.Solid;
			if (def != null) this.materials.Add(def);
		}

		public override Transform3DList TextureTransformList
		{
			get { return mTexTransformList; }
		}
		#endregion

		#region ICloneable Members
		public override Object Clone()
		{
			return new BaseFoundationProperties(this);
		}
		#endregion

		#region ISerializable Members
		/// <summary>
		/// Writes the keys the serialization constructor reads; lookup is by name, so the order
		/// here need not match the reading order. mTexMat is written as two separate vectors, or
		/// two nulls when it is unset.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
            DataVersion = 10;

            base.GetObjectData(info, context);

			info.AddValue("Level", mLevel);
			info.AddValue("Thickness", mThickness);

			info.AddValue("LineProps", mLineProps);

			info.AddValue("TexTransform", mTextureTransform);
            info.AddValue("UseMaterialFillProps", mUseMaterialFillProperties);

            info.AddValue("texMat0", mTexMat == null ? null : mTexMat[0]);
            info.AddValue("texMat1", mTexMat == null ? null : mTexMat[1]);

            info.AddValue("FoundationType", mFoundationType);
            info.AddValue("isConus", IsConus);
		}
		#endregion

		#region Public methodes
		public void OnThicknessChanged(ThicknessChangedEventArgs e)
		{
			Thickness = e.Thickness;
			FireUpdateDialog(null);
		}

		/// <summary>
		/// Sets type and cone flag together; thickness is reset only for BasePlate (0.4) and
		/// BucketFoundation (0.8), so switching to Foundation keeps the current thickness.
		/// </summary>
		public void InitType(FoundationType fType, Boolean isConus)
		{
            mIsConus = isConus;
            mFoundationType = fType;

            switch (fType)
            {
                case FoundationType.BasePlate:       mThickness = thicknessBasePlate;       break;
                case FoundationType.BucketFoundation:mThickness = thicknessBucketFoundation;break;
			}
		}

		/// <summary>
		/// Any type other than BasePlate and Foundation yields the bucket foundation name.
		/// </summary>
		public string GetTypeName()
		{
			if (mFoundationType == FoundationType.BasePlate)
				return Strings.strBasePlateSingular;
			else if (mFoundationType == FoundationType.Foundation)
				return Strings.strFoundationSingular;
			else
				return Strings.strBucketFoundationSingular;
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Floor level.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strLevel", AssignablePropertyType.UserQueryable)]
		public Double Level
		{
			get { return mLevel; }
			set { mLevel = value; }
		}

		/// <summary>
		/// Foundation thickness.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strThickness", AssignablePropertyType.UserQueryable)]
		public Double Thickness
		{
			get { return mThickness; }
			set { mThickness = value; }
		}

		/// <summary>
		/// Foundation type.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strFoundationType", AssignablePropertyType.UserQueryable)]
		public FoundationType FoundationType
		{
			get { return mFoundationType; }
			set { mFoundationType = value; }
		}

		/// <summary>
		/// Style parameters for the footprint line.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strContourLineProps", AssignablePropertyType.Cosmetic)]
		public LineProperties LineProps
		{
			get { return mLineProps; }
		}

        /// <summary>
		/// Fill style parameters of the first material.
		/// </summary>
		public CyCore.Hatchures.HatchFillProperties FillProps
		{
			// Reads the fill of the first material only; with no materials a default fill is
			// returned.
			get { return materials.Count == 0? CyCore.Hatchures.HatchFillProperties.Default : materials[0].FillStyle; }
        }

        /// <summary>
		/// Texture Transform parameters of the foundation.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strTextureTransform", AssignablePropertyType.Model)]
		public Transform3D TextureTransform
		{
			get { return mTextureTransform; }
		}

		/// <summary>
		/// Whether the fill properties of the material are used.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strUseMaterialFillProps", AssignablePropertyType.UserQueryable)]
		public Boolean UseMaterialFillProps
		{
			get { return mUseMaterialFillProperties; }
			set { mUseMaterialFillProperties = value; }
		}
        /// <summary>
        /// The AEC material to be associated with the foundation.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strMaterial", AssignablePropertyType.Model)]
        public IAECMaterial Material
        {
            get { return Materials.Count == 0 ? AECMaterial.Default : Materials[0]; }
        }

        /// <summary>
        /// Either null or a two-element array; CopyFoundationValuesTo and GetObjectData read
        /// indices 0 and 1 whenever it is non-null.
        /// </summary>
        public Vector3[] TexMat
        {
            get { return mTexMat; }
            set { mTexMat = value; }
        }

        /// <summary>
        /// Read-only; changed only by InitType, deserialization and copying.
        /// </summary>
        public Boolean IsConus
        {
            get { return mIsConus; }
        }
		#endregion

		#region Private Methodes
		/// <summary>
		/// Copies the foundation specific property values of this instance to the <i>destination</i> object.
		/// </summary>
		/// <param name="destination">The <see cref="BaseFoundationProperties"/> object.</param>
		private void CopyFoundationValuesTo(BaseFoundationProperties destination)
		{
			destination.mLevel = mLevel;
			destination.mThickness = mThickness;
			mLineProps.CopyValuesTo(destination.mLineProps);
			mTextureTransform.CopyValuesTo(destination.mTextureTransform);
            destination.mUseMaterialFillProperties = mUseMaterialFillProperties;
            // Vectors are copied into new Vector3 instances so the two objects share none; when
            // the source has no vectors, the destination keeps its own.
            if (mTexMat != null)
            {
                if (destination.mTexMat == null) destination.mTexMat = new Vector3[2];
                destination.mTexMat[0] = new Vector3(mTexMat[0]);
                destination.mTexMat[1] = new Vector3(mTexMat[1]);
            }
            // The type is copied as a plain field, without the thickness reset that InitType
            // applies.
            destination.mFoundationType = mFoundationType;
            destination.mIsConus = IsConus;
		}
		#endregion

		#endregion

		#region Private members

		private Double mLevel;
		private Double mThickness;
		private FoundationType mFoundationType;

		/// <summary>
		/// Never replaced after construction; copies write into this instance through CopyValuesTo.
		/// </summary>
		private readonly LineProperties mLineProps;

        private Boolean mUseMaterialFillProperties;

		/// <summary>
		/// Preview system parts.
		/// </summary>
		private BrivelinPreview mPreview3D;
		/// <summary>
		/// Created lazily by the preview methods and kept for later updates.
		/// </summary>
		private BaseFoundation mPreviewObject;

        private Transform3D mTextureTransform;
        private Vector3[] mTexMat;

        private Boolean mIsConus;
		#endregion

		#region Constants
		private const int version = 10;
		/// <summary>
		/// Default thicknesses applied per type by the constructor and InitType.
		/// </summary>
		private const double thicknessFoundation = 0.8;
		private const double thicknessBasePlate = 0.4;
		private const double thicknessBucketFoundation = 0.8;
		#endregion
	}
	#endregion
}
