// Stand-in for the DWG/DXF COM server: a CIRCLE read from a DXF file (centre given in its object coordinate system).
using TeighaX;

namespace TeighaXServer
{
    public class AcadCircleEntity : AcadEntityBase, IAcadCircle
    {
        internal AcadCircleEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbCircle"; } }

        public object Center { get { return World(10); } }

        public double Radius { get { return data.Double(40, 0.0); } }

        public object Normal { get { return data.Normal; } }
    }
}
