using System;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using static Torvolio.CyMath.Util;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

using GridItemAttrib = Torvolio.PrilaZo.Attributes.AssignablePropertyAttribute;
using GridItemAttribType = Torvolio.PrilaZo.Attributes.AssignablePropertyType;

namespace Torvolio.CaltaRa.Elements.TimberConstruction
{
    /// <summary>
    /// This class holds properties of the class <see cref="BaseWoodenBeam" />.
    /// </summary>
    [Serializable]
    public class BaseWoodenBeamProperties : AECProperties, ICyDialogPageProvider
    {
        #region Fields

        private bool autoHeight;
        private double width;
        private double depth;
        private double height;
        /// <summary>
        /// Fixed at construction; also passed to the base as the subtype, so a beam's subtype and
        /// part type never differ.
        /// </summary>
        private readonly TimberFramePartType timberFramePartType;
        private bool disposed;
        /// <summary>
        /// Null for every part type except Stud unless set by copying or loading, so readers of
        /// TextureTransformList must allow null.
        /// </summary>
        private readonly Transform3DList texTransform;
        /// <summary>
        /// Cut solids belong to this object: copies clone them, and Dispose disposes them.
        /// </summary>
        private SolidCollList rightAngleCut;
        private SolidCollList leftAngleCut;
        private TopPlateClipInstruction topPlateClipInstruction;

        #endregion  // Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseWoodenBeamProperties"/> class.
        /// </summary>
        /// <param name="type">The type used for base-properties</param>
        /// <param name="framePartType">Type of the frame part.</param>
        /// <param name="createDefaultMaterials">if set to <c>true</c> [create default materials].</param>
        public BaseWoodenBeamProperties(Type type, TimberFramePartType framePartType, bool createDefaultMaterials)
            : base(type, (int)framePartType)
        {
            timberFramePartType = framePartType;
            texTransform = null;
            
            // Only studs get a texture transform, a quarter turn (PI/2), so their texture runs
            // turned relative to other frame parts.
            if (timberFramePartType == TimberFramePartType.Stud)
            {
                texTransform = new Transform3DList();
                Transform3D transform = new Transform3D();
                transform.Rotate(+Math.PI / 2);
                texTransform.Add(transform);
            }

            // When false the material list is left as the base created it, which the Material
            // property handles by falling back to AECMaterial.Default.
            if (createDefaultMaterials)
            {
                CreateDefaultMaterials();
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseWoodenBeamProperties"/> class.
        /// </summary>
        /// <param name="framePartType">Type of the frame part.</param>
        /// <param name="createDefaultMaterials">if set to <c>true</c> [create default materials].</param>
        public BaseWoodenBeamProperties(TimberFramePartType framePartType, bool createDefaultMaterials)
            : this(typeof(BaseWoodenBeam), framePartType, createDefaultMaterials)
        {
        }

        /// <summary>
        /// Copy Constructor
        /// </summary>
        /// <param name="source">The source.</param>
        public BaseWoodenBeamProperties(BaseWoodenBeamProperties source) : base(source)
        {
            autoHeight = source.AutoHeight;
            width = source.Width;
            depth = source.depth;
            height = source.Height;
            timberFramePartType = source.TimberFramePartType;
            // Each cut solid is cloned so the copy can be disposed without disposing the source's
            // solids.
            if (source.rightAngleCut != null)
            {
                rightAngleCut = new SolidCollList();
                foreach (Solid solid in source.rightAngleCut)
                {
                    rightAngleCut.Add(solid.Clone() as Solid);
                }
            }

            if (source.leftAngleCut != null)
            {
                leftAngleCut = new SolidCollList();
                foreach (Solid solid in source.leftAngleCut)
                {
                    leftAngleCut.Add(solid.Clone() as Solid);
                }
            }

            // Each transform is copied, so changing the copy's texture turn leaves the source
            // unchanged.
            if (source.texTransform != null)
            {
                texTransform = new Transform3DList();
                foreach (Transform3D transform3D in source.texTransform)
                {
                    texTransform.Add(new Transform3D(transform3D));
                }
            }

            // Left null when the source has none.
            if (source.TopPlateClipInstruction != null)
            {
                topPlateClipInstruction = new TopPlateClipInstruction(source.TopPlateClipInstruction);
            }
        }

        /// <summary>
        /// BinaryFormatter Special deserialization constructor
        /// </summary>
        /// <param name="info">The <see cref="SerializationInfo"/>, which holds all <em>name-value</em> pairs of instance values to serialize.</param>
        /// <param name="context">The <see cref="StreamingContext"/>, which provides the related streaming context.</param>
        public BaseWoodenBeamProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
            autoHeight = info.GetBoolean("autoHeight");
            width = info.GetDouble("width");
            depth = info.GetDouble("depth");
            height = info.GetDouble("height");
            // Read back into a readonly field, which is only allowed in a constructor.
            timberFramePartType = (TimberFramePartType)info.GetValue("timberFramePartType", typeof(TimberFramePartType));
            // Unlike the clip instruction, "TexTransform" is read without a guard, so data lacking
            // it fails to load.
            texTransform = (Transform3DList)info.GetValue("TexTransform", typeof(Transform3DList));
            // Older data without this entry loads with no clip instruction instead of failing. The
            // angle cuts are not stored, so loaded beams have none.
            try { topPlateClipInstruction = (TopPlateClipInstruction)info.GetValue("TopPlateClipInstruction", typeof(TopPlateClipInstruction)); }
            catch { topPlateClipInstruction = null; }
        }

        #endregion // Constructors

        #region Methods

        /// <summary>
        /// Creates a completely new <see cref="BaseWoodenBeamProperties" /> object as a copy of
        /// the current instance (Deep copy).
        /// </summary>
        /// <returns>A new <see cref="BaseWoodenBeamProperties"/> object that is a copy of the current instance.</returns>
        public override object Clone()
        {
            return new BaseWoodenBeamProperties(this);
        }

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="BaseWoodenBeamProperties" /> is reclaimed by garbage collection.
        /// </summary>
        /// <param name="disposing"><em>false</em> to release only unmanaged resources, <em>true</em> to
        /// release managed and unmanaged resources.</param>
        /// <remarks>
        /// <para>
        /// Do not call Dispose from internal class methods or code in the area of finalization.
        /// </para>
        /// </remarks>
        protected override void Dispose(bool disposing)
        {
            try
            {
                // The disposed flag ensures the cut solids are disposed only once even if Dispose
                // is called again.
                if (!disposed)
                {
                    // Solids are only released on an explicit Dispose, not from the finalizer,
                    // where they may already be collected.
                    if (disposing)
                    {
                        if (rightAngleCut != null)
                        {
                            rightAngleCut.ClearAndDispose();
                        }
                        if (leftAngleCut != null)
                        {
                            leftAngleCut.ClearAndDispose();
                        }
                    }
                }

                disposed = true;
            }
            finally
            {
                // The base is always disposed, even if disposing the cuts throws.
                base.Dispose(disposing);
            }
        }

        #region Properties

        /// <summary>
        /// Gets the type of the frame part.
        /// </summary>
        /// <value>The type of the frame part.</value>
        public TimberFramePartType TimberFramePartType
        {
            get
            {
                return timberFramePartType;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the size of the building is kept constant <br/>
        /// when the size can be changed (Stud only)
        /// </summary>
        /// <value>
        ///   <c>true</c> if [keep constant size]; otherwise, <c>false</c>.
        /// </value>
        [GridItemAttrib(typeof(ResourceHelper), "strAutoHeight", GridItemAttribType.Table)]
        public bool AutoHeight
        {
            get
            {
                return autoHeight;
            }

            set
            {
                autoHeight = value;
            }
        }

        /// <summary>
        /// Get or Sets the beam width.
        /// </summary>
        [GridItemAttrib(typeof(ResourceHelper), "strWidth", GridItemAttribType.Table)]
        public double Width
        {
            get
            {
                return width;
            }

            set
            {
                width = value;
            }
        }

        /// <summary>
        /// Get or Sets the beam depth.
        /// </summary>
        [GridItemAttrib(typeof(ResourceHelper), "strDepth", GridItemAttribType.Table)]
        public double Depth
        {
            get
            {
                return depth;
            }
            set
            {
                depth = value;
            }
        }

        /// <summary>
        /// Get or Sets the beam height.
        /// </summary>
        [GridItemAttrib(typeof(ResourceHelper), "strHeight", GridItemAttribType.Table)]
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

        /// <summary>
        /// Gets the Material of the Beam.
        /// </summary>
        /// <value>The Material</value>
        [GridItemAttrib(typeof(ResourceHelper), "strMaterial", GridItemAttribType.Material)]
        public IAECMaterial Material
        {
            get
            {
                // The first material is the beam material; with an empty list the shared default
                // is returned rather than null.
                if (Materials.Count > 0)
                    return Materials[0];
                else
                    return AECMaterial.Default;
            }
        }

        /// <summary>
        /// Gets TextureTransformList
        /// </summary>
        public override Transform3DList TextureTransformList
        {
            get
            {
                return texTransform;
            }
        }

        /// <summary>
        /// Gets or sets the right angle cut.
        /// </summary>
        /// <value>The right angle cut.</value>
        public SolidCollList RightAngleCut
        {
            get
            {
                return rightAngleCut;
            }

            // Sets the reference with no copy, so the caller and this object share the list, and
            // Dispose will dispose whatever list it holds.
            set 
            { 
                rightAngleCut = value; 
            }
        }

        /// <summary>
        /// Gets or sets the left angle cut.
        /// </summary>
        /// <value>The left angle cut.</value>
        public SolidCollList LeftAngleCut
        {
            get
            {
                return leftAngleCut;
            }

            set
            {
                leftAngleCut = value;
            }
        }

        /// <summary>
        /// Gets or sets the top plate clip instruction.
        /// </summary>
        /// <value>The top plate clip instruction.</value>
        public TopPlateClipInstruction TopPlateClipInstruction
        {
            get
            {
                return topPlateClipInstruction;
            }

            set
            {
                topPlateClipInstruction = value;
            }
        }

        #endregion // Properties

        #region CommonMaterialSetting

        /// <summary>
        /// Createds the default materials.
        /// </summary>
        public override void CreateDefaultMaterials()
        { 
            // Existing materials are disposed and removed first, so repeated calls never pile up
            // materials.
            if (materials.Count > 0)
            {
                materials.DisposeVisuMaterials();
                materials.Clear();
            }

            AECMaterial material = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRoofRafter"), false, true);
            // The database may return null; the list then stays empty and Material falls back to
            // AECMaterial.Default.
            if (material != null) {
                // This flag is set on every default beam material.
                material.MaterialFlags |= MaterialFlags.NoDialogPage2D;
                materials.Add(material);
            }
        }

        #endregion // CommonMaterialSetting

        #region ISerializable methods

        /// <summary>
        /// Computes a <see cref="SerializationInfo"/> containing all <em>name-value</em> pairs of instance values to serialize. Implements <see cref="ISerializable"/>.
        /// </summary>
        /// <param name="info">The <see cref="SerializationInfo"/> to populate with data.</param>
        /// <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext" />) for this serialization.</param>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("autoHeight", autoHeight, typeof(bool));
            info.AddValue("width", width, typeof(double));
            info.AddValue("depth", depth, typeof(double));
            info.AddValue("height", height, typeof(double));
            info.AddValue("timberFramePartType", timberFramePartType, typeof(TimberFramePartType));
            // Angle cuts are not written, so they do not survive serialization.
            info.AddValue("TexTransform", this.texTransform, typeof(Transform3DList));
            // May write null, which the reader's catch also maps back to null.
            info.AddValue("TopPlateClipInstruction", this.topPlateClipInstruction, typeof(TopPlateClipInstruction));
        }

        #endregion // ISerializable methods

        #region ICyDialogPageProvider methods

        /// <summary>
        /// Fired, when dialog pages are added. The <see cref="PropertyPageForm" /> is used to add
        /// <see cref="Torvolio.CyGUI.BaseDialogPage"/>'s, if the form exists.
        /// </summary>
        /// <param name="args">The <see cref="CyDialogPageArgs"/> instance containing the event data.</param>
        /// <returns>true if execution is successful</returns>
        public virtual bool AddDialogPages(CyDialogPageArgs args)
        {
            // Fires adding and then added; pages come only from event listeners. Declared virtual
            // so subclasses can add their own pages.
            AddDialogPagesEventArgs cpArgs = new AddDialogPagesEventArgs(args);
            FireAddingDialogPages(cpArgs);
            FireAddedDialogPages(cpArgs);
            return true;
        }
        #endregion // ICyDialogPageProvider methods

        #endregion // Methods
    }

    /// <summary>
    /// This defines a closing of the Top Plate by which the size of the roof structure is changed.  
    /// </summary>
    [Serializable]
    public class TopPlateClipInstruction
    {
        /// <summary>
        /// Initializes a new instance of the TopPlateClipInstruction class.
        /// </summary>
        /// <param name="index">Index of this stud.</param>
        /// <param name="vectorSide">Side on which the clip instruction is located.</param>
        /// <param name="isHigher"><see langword="true"/>, if childs of this beam can be higher than the beam at this side <br/>
        /// <see langword="false"/>, if childs of this beam can be not higher than the beam at this side</param>
        public TopPlateClipInstruction(int index, VectorSide vectorSide, bool isHigher)
        {
            this.Index = index;
            this.VectorSide = vectorSide;
            this.IsHigher = isHigher;
        }

        /// <summary>
        /// Initializes a new instance of the TopPlateClipInstruction class with a copy of an existing TopPlateClipInstruction object.
        /// </summary>
        /// <param name="topPlateClipInstruction">The TopPlateClipInstruction object to copy.</param>
        public TopPlateClipInstruction(TopPlateClipInstruction topPlateClipInstruction)
        {
            // Copies all three values; the argument must not be null.
            this.Index = topPlateClipInstruction.Index;
            this.VectorSide = topPlateClipInstruction.VectorSide;
            this.IsHigher = topPlateClipInstruction.IsHigher;
        }

        /// <summary>
        /// Gets or sets the vector side.
        /// </summary>
        /// <value>The vector side.</value>
        public VectorSide VectorSide { get; set; }

        /// <summary>
        /// Set distinction if the child may be higher or not
        /// </summary>
        public bool IsHigher { get; set; }

        /// <summary>
        /// Gets or sets the index of childs of this beam.
        /// </summary>
        /// <value>The index of childs of this beam.</value>
        public int Index { get; set; }
    }
}
