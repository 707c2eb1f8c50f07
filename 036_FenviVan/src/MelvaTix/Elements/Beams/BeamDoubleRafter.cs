/*
 * Models a rafter beam that takes its geometry, properties and serialization from BeamRafter and
 * differs only in the drawing type it reports and in the name set by one constructor. Clone and
 * CloneUndo both copy through the copy constructor, but only Clone assigns a new identity.
 */
using System;
using System.Windows.Forms;

using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyVisu;
using Torvolio.CyNcStruct;
using System.Runtime.Serialization;

namespace FenviVan.MelvaTix.Elements.Beams
{
    [Serializable()]
    public class BeamDoubleRafter : BeamRafter, Torvolio.CyCore.Text.IItemTextProvider
	{

        public BeamDoubleRafter(Document doc, BaseNcBeamProperties properties)
            : base(doc, properties) { }

        public BeamDoubleRafter(Document doc, BaseNcBeamProperties properties, bool cloneVisuMat)
            : base(doc, properties, cloneVisuMat) { }

        public BeamDoubleRafter(Document doc, Matrix34 globalMatrix, double axisLen, BaseNcBeamProperties properties)
            : base(doc, globalMatrix, axisLen, properties)
        {
            // Only this constructor replaces the name, after the base constructor has run.
            BeamProperties.Name = ResourceHelper.GetString("strDoubleRafter");
        }

        public BeamDoubleRafter(BeamDoubleRafter src)
            : base((BeamRafter)src) { }

        public BeamDoubleRafter(SerializationInfo info, StreamingContext context)
            : base(info, context)
        { }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The class adds no fields, so the base data is all that gets stored.
            base.GetObjectData(info, context);
        }

        public override System.Object Clone()
        {
            BeamDoubleRafter b = new BeamDoubleRafter(this);
            // A fresh Guid keeps the clone apart from its source; CloneUndo leaves the identity
            // unchanged.
            b.objectGuid = Guid.NewGuid();
            return b;
        }

        public override System.Object CloneUndo()
        {
            return new BeamDoubleRafter(this);
        }

        public override eBeamDrawingType BeamDrawingType
        {
            get { return eBeamDrawingType.eBeamDoubleRafter; }
        }		
	}
}
