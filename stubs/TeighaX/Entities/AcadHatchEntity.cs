// Stand-in for the DWG/DXF COM server: a HATCH read from a DXF file: pattern name (2), pattern angle in degrees (52), number
// of boundary loops (91), island style (75), gradient flag (450).
using System;
using TeighaX;

namespace TeighaXServer
{
    public class AcadHatchEntity : AcadEntityBase, IAcadHatch
    {
        internal AcadHatchEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbHatch"; } }

        public string PatternName { get { return data.String(2, string.Empty); } }

        public double PatternAngle { get { return data.Double(52, 0.0) * Math.PI / 180.0; } }

        public int NumberOfLoops { get { return data.Int(91, 0); } }

        public AcHatchObjectType HatchObjectType { get { return data.Int(450, 0) != 0 ? AcHatchObjectType.acGradientObject : AcHatchObjectType.acHatchObject; } }

        public AcHatchStyle HatchStyle { get { return (AcHatchStyle)data.Int(75, 0); } }
    }
}
