// Stand-in for the DWG/DXF COM server: a POINT read from a DXF file.
using TeighaX;

namespace TeighaXServer
{
    public class AcadPointEntity : AcadEntityBase, IAcadPoint
    {
        internal AcadPointEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbPoint"; } }

        public object Coordinates { get { return data.Point(10); } }
    }
}
