using System;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Serialization;

using System.Runtime.Serialization;

namespace FenviVan.MelvaTix.Elements.Beams
{
    /// <summary>
    /// Standard Bauteil: Beam joint
    /// </summary>
    [Serializable()]
    public class BeamCouplingPurlin : BaseNcBeam
    {
        /// <summary>
        /// Constructor used by NewBeamJointTool.
        /// </summary>
        /// <param name="doc">The document instance</param>
        /// <param name="properties"></param>
        public
        BeamCouplingPurlin(Document doc, BaseNcBeamProperties properties)
            : base(doc, properties, true)
        {
            // Only this constructor builds the solid geometry at once; the other constructors
            // leave it to the base class.
            ConstructSolidGeometry();
        }

        /// <summary>
        /// Constructor with global matrix and axis length.
        /// </summary>
        /// <param name="globalMatrix"></param>
        /// <param name="axisLen"></param>
        /// <param name="properties"></param>
        public
        BeamCouplingPurlin(Document doc, Torvolio.CyMath.Matrix34 globalMatrix, double axisLen, BaseNcBeamProperties properties)
            : base(doc, globalMatrix, axisLen, properties)
        {
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="src"></param>
        public
        BeamCouplingPurlin(BeamCouplingPurlin src)
            : base(src)
        {
        }



        #region Serialization

        /// <summary>
        /// This constructor gets object data from deserialization.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public
        BeamCouplingPurlin(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Write the object data to the serialization
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        /// <returns></returns>
        public override void
        GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }
        #endregion Serialization


        #region ICloneable Members

        /// <summary>
        /// Returns a copy of the object with a new guid.
        /// </summary>
        /// <returns></returns>
        public override Object
        Clone()
        {
            BeamCouplingPurlin bs = new BeamCouplingPurlin(this);
            // A plain clone gets a new guid so it can live beside the original as a separate
            // object.
            bs.objectGuid = Guid.NewGuid();
            return bs;
        }

        /// <summary>
        /// Returns a copy of the object for undo.
        /// </summary>
        /// <returns></returns>
        public override object
        CloneUndo()
        {
            // The undo copy keeps the same guid so restoring it replaces the original object.
            return new BeamCouplingPurlin(this);
        }

        #endregion ICloneable Members



        /// <summary>
        /// Gets the type name in the form of a human-readable string.
        /// </summary>
        /// <param name="nameCase">lowerCase or UpperCase</param>
        /// <returns>the type name</returns>
        public override String
        GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                case TypeNameCase.up:
                    return ResourceHelper.GetString("strBeamCouplingPurlin");
                case TypeNameCase.up_m:
                    return ResourceHelper.GetString("strBeamCouplingPurlins");
                case TypeNameCase.low:
                // Lower case uses the same resource string as upper case.
                default:
                    return ResourceHelper.GetString("strBeamCouplingPurlin");
            }
        }



        // ------------------
        // IBeam
        // ------------------
        /// <summary>
        /// Get the TypeOfBeam.
        /// </summary>
        public override eBeamDrawingType BeamDrawingType { get { return eBeamDrawingType.eBeamPurlin; } }

        /// <summary>
        /// Gets the beam height.
        /// </summary>
        public override double CrossSectionHeight { get { return BeamProperties.Height; } }

        /// <summary>
        /// Gets the beam width.
        /// </summary>
        public override double CrossSectionWidth { get { return BeamProperties.Width; } }

        /// <summary>
        /// Returns how to texture the AECgraphicGroup textured containing the drawing of the beam.
        /// </summary>
        public override Transform3D TextureTransform { get { return this.BeamProperties.TextureTransform; } }
    }
}
