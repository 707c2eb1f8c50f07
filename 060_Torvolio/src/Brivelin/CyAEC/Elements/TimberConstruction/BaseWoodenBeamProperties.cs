using System;
using System.Security.Permissions;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.CyCore;
using Brivelin.CyutilWin32;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyCore.DialogControls;
using Brivelin.CyCore.UI;
using Brivelin.CyAEC.Elements.Generic;
using System.Runtime.Serialization;
using Brivelin.CyCore.Attributes;
using Brivelin.CyAEC.Materials;
using Brivelin.CyCore.Styles;
using Brivelin.CyGUI.Base;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Attributes;
using Brivelin.CySolid.Collections;
using Brivelin.CySolid;
using Brivelin.CyCore.NamedViews;
using Brivelin.CyMath.Util;

namespace Brivelin.CyAEC.Elements.TimberConstruction
{
    /// <summary>
    /// Provides properties of a wooden beam.
    /// </summary>
    [Serializable]
    public class BaseWoodenBeamProperties : AECProperties, ICyDialogPageProvider
    {
        /// <summary>
        /// Properties of one wooden beam. The frame part type fixes the subtype, and studs get a
        /// texture rotation.
        /// </summary>
        private bool autoHeight;
        private double depth;
        private double height;
        private double width;
        /// <summary>
        /// Fixed at construction, and used as the subtype in the base constructor.
        /// </summary>
        private readonly TimberFramePartType timberFramePartType;
        private bool disposed = false;
        private readonly Transform3DList transformList;
        /// <summary>
        /// The cut solid lists are owned by this instance: they are deep-cloned on copy and
        /// disposed in Dispose.
        /// </summary>
        private SolidCollList rightAngleCut;
        private SolidCollList leftAngleCut;
        private TopPlateClipInstruction topPlateClipInstruction;

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseWoodenBeamProperties"/> class.
        /// </summary>
        /// <param name="framePartType">Type containing the parts of the timber frame collection that is to be generated.</param>
        /// <param name="createDefaultMaterials">Creates default materials if true.</param>
        public BaseWoodenBeamProperties(TimberFramePartType framePartType, bool createDefaultMaterials)
             : this(typeof(BaseWoodenBeam), framePartType, createDefaultMaterials)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseWoodenBeamProperties"/> class.
        /// </summary>
        /// <param name="type">Type of the object the properties are used for.</param>
        /// <param name="framePartType">Type containing the parts of the timber frame collection that is to be generated.</param>
        /// <param name="createDefaultMaterials">Creates default materials if true.</param>
        public BaseWoodenBeamProperties(Type type, TimberFramePartType framePartType, bool createDefaultMaterials)
            : base(type, (int)framePartType)
        {
            this.timberFramePartType = framePartType;

            // Only studs get a texture transform list; for every other part type
            // TextureTransformList returns null.
            this.transformList = null;
            if (this.timberFramePartType == TimberFramePartType.Stud)
            {
                this.transformList = new Transform3DList();
                Transform3D parentTransformation = new Transform3D();
                // Turns the stud texture by a quarter turn (PI / 2).
                parentTransformation.Rotate(Math.PI / 2);
                this.transformList.Add(parentTransformation);
            }

            if (createDefaultMaterials)
            {
                this.CreateDefaultMaterials();
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseWoodenBeamProperties"/> class from passed parameters.
        /// </summary>
        /// <param name="source"><see cref="BaseWoodenBeamProperties"/> object to copy from.</param>
        public BaseWoodenBeamProperties(BaseWoodenBeamProperties source) : base(source)
        {
            this.autoHeight = source.AutoHeight;
            this.width = source.Width;
            // The field is read directly here while the other values go through their properties;
            // for the primitive values read here the result is the same.
            this.depth = source.depth;
            this.height = source.Height;
            this.timberFramePartType = source.TimberFramePartType;

            // The solids are cloned so that disposing one instance does not dispose the other's
            // cuts.
            if (source.rightAngleCut != null)
            {
                this.rightAngleCut = new SolidCollList();
                foreach (Solid solid in source.rightAngleCut)
                {
                    this.rightAngleCut.Add(solid.Clone() as Solid);
                }
            }

            if (source.leftAngleCut != null)
            {
                this.leftAngleCut = new SolidCollList();
                foreach (Solid solid in source.leftAngleCut)
                {
                    this.leftAngleCut.Add(solid.Clone() as Solid);
                }
            }

            if (source.transformList != null)
            {
                this.transformList = new Transform3DList();
                foreach (Transform3D transform in source.transformList)
                {
                    this.transformList.Add(new Transform3D(transform));
                }
            }

            // Copied into a new instance so later edits to the source instruction do not reach
            // this one.
            if (source.TopPlateClipInstruction != null)
            {
                this.topPlateClipInstruction = new TopPlateClipInstruction(source.TopPlateClipInstruction);
            }
        }

        /// <summary>
        /// Deserialization constructor.
        /// </summary>
        /// <param name="info">Serialization information.</param>
        /// <param name="context">Streaming context.</param>
        public BaseWoodenBeamProperties(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            this.autoHeight = info.GetBoolean("autoHeight");
            this.width = info.GetDouble("width");
            this.depth = info.GetDouble("depth");
            this.height = info.GetDouble("height");
            this.timberFramePartType = (TimberFramePartType)info.GetValue("timberFramePartType", typeof(TimberFramePartType));
            // The texture transform list is stored under the key "TexTransform"; the key must
            // match GetObjectData.
            this.transformList = (Transform3DList)info.GetValue("TexTransform", typeof(Transform3DList));

            // Files without a clip instruction leave it null. The angle cut lists are never
            // serialized, so they are null after loading.
            try
            {
                this.topPlateClipInstruction = (TopPlateClipInstruction)info.GetValue("TopPlateClipInstruction", typeof(TopPlateClipInstruction));
            }
            catch
            {
                this.topPlateClipInstruction = null;
            }
        }

        /// <inheritdoc/>
        public override object Clone()
        {
            return new BaseWoodenBeamProperties(this);
        }

        /// <inheritdoc/>
        protected override void Dispose(bool disposing)
        {
            try
            {
                // Guards against a second disposal of the cut solids. Base Dispose still runs
                // every time because it sits in the finally block.
                if (!disposed)
                {
                    if (disposing)
                    {
                        if (this.rightAngleCut != null)
                        {
                            this.rightAngleCut.ClearAndDispose();
                        }

                        if (this.leftAngleCut != null)
                        {
                            this.leftAngleCut.ClearAndDispose();
                        }
                    }
                }
                disposed = true;
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        #region properties

        /// <summary>
        /// Gets the TimberFramePartType used after its initialization in the constructor.
        /// </summary>
        public TimberFramePartType TimberFramePartType
        {
            get { return this.timberFramePartType; }
        }

        /// <summary>
        /// Gets and sets the auto height value for the base wooden beam during creation.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strAutoHeight", AssignablePropertyType.Default)]
        public bool AutoHeight
        {
            get
            {
                return this.autoHeight;
            }
            set
            {
                this.autoHeight = value;
            }
        }

        /// <summary>
        /// Gets or sets the width of the wooden beam.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strWidth", AssignablePropertyType.Default)]
        public double Width
        {
            get
            {
                return this.width;
            }
            set
            {
                this.width = value;
            }
        }

        /// <summary>
        /// Gets and sets the depth of the wooden beam.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strDepth", AssignablePropertyType.Default)]
        public double Depth
        {
            get
            {
                return this.depth;
            }
            set
            {
                this.depth = value;
            }
        }

        /// <summary>
        /// Gets or sets the height of the wooden beam.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strHeight", AssignablePropertyType.Default)]
        public double Height
        {
            get
            {
                return this.height;
            }
            set
            {
                this.height = value;
            }
        }

        /// <summary>
        /// Gets the material of the wooden beam.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strMaterial", AssignablePropertyType.Style)]
        public IAECMaterial Material
        {
            get
            {
                // With no materials the shared default material is returned, never null.
                if (this.Materials.Count > 0)
                {
                    return this.Materials[0] as IAECMaterial;
                }
                return AECMaterial.Default;
            }
        }

        /// <inheritdoc/>
        public override Transform3DList TextureTransformList
        {
            get { return this.transformList; }
        }

        /// <summary>
        /// Gets and sets a list of cuts
        /// </summary>
        public SolidCollList RightAngleCut
        {
            get { return this.rightAngleCut; }
            set { this.rightAngleCut = value; }
        }

        /// <summary>
        /// Gets and sets a list of cuts
        /// </summary>
        public SolidCollList LeftAngleCut
        {
            get { return this.leftAngleCut; }
            set { this.leftAngleCut = value; }
        }

        /// <summary>
        /// Gets and sets topp plate cut instruction
        /// </summary>
        public TopPlateClipInstruction TopPlateClipInstruction
        {
            get { return this.topPlateClipInstruction; }
            set { this.topPlateClipInstruction = value; }
        }

        #endregion properties

        /// <inheritdoc/>
        public override void CreateDefaultMaterials()
        {
            // Visual materials are released before the list is cleared so that materials replaced
            // here do not leave their visual data behind.
            if (this.materials.Count > 0)
            {
                materials.DisposeVisuMaterials();
                this.materials.Clear();
            }

            // Beams take the default material registered for the roof rafter key.
            String materialName = AECManager.MaterialDatabase.GetDefaultMaterialName(@"aecMatRoofRafter");
            AECMaterial material = AECManager.MaterialDatabase.CreateMaterial(materialName, false, true);
            if (material != null)
            {
                // The material is flagged so it gets no 2D dialog page.
                material.MaterialFlags |= MaterialFlags.NoDialogPage2D;
                this.materials.Add(material);
            }
        }

        /// <inheritdoc/>
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.SerializationFormatter)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("autoHeight", this.autoHeight);
            info.AddValue("width", this.width);
            info.AddValue("depth", this.depth);
            info.AddValue("height", this.height);
            info.AddValue("timberFramePartType", this.timberFramePartType);
            info.AddValue("TexTransform", this.transformList);
            info.AddValue("TopPlateClipInstruction", this.topPlateClipInstruction);
        }

        /// <inheritdoc/>
        public virtual bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
            this.FireAddingDialogPages(eventArgs);

            this.FireAddedDialogPages(eventArgs);

            return true;
        }
    }

    /// <summary>
    /// Top plate clip instruction
    /// </summary>
    [Serializable]
    public class TopPlateClipInstruction
    {
        /// <summary>
        /// Instruction for clipping a beam at a top plate: an index, the side of a vector, and
        /// whether the beam is the higher one. It is marked serializable, as it is stored in
        /// GetObjectData.
        /// </summary>
        public TopPlateClipInstruction(int index, VectorSide vectorSide, bool isHigher)
        {
            this.Index = index;
            this.VectorSide = vectorSide;
            this.IsHigher = isHigher;
        }

        /// <summary>
        /// Copy constructor; the source must not be null.
        /// </summary>
        public TopPlateClipInstruction(TopPlateClipInstruction topPlateClipInstruction)
        {
            this.Index = topPlateClipInstruction.Index;
            this.VectorSide = topPlateClipInstruction.VectorSide;
            this.IsHigher = topPlateClipInstruction.IsHigher;
        }

        public VectorSide VectorSide { get; set; }

        public bool IsHigher { get; set; }

        public Int32 Index { get; set; }
    }
}
