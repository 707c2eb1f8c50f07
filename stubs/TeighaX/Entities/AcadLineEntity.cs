// Stand-in for the DWG/DXF COM server: a LINE read from a DXF file.
using TeighaX;

namespace TeighaXServer
{
    public class AcadLineEntity : AcadEntityBase, IAcadLine
    {
        internal AcadLineEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbLine"; } }

        public object StartPoint { get { return data.Point(10); } }

        public object EndPoint { get { return data.Point(11); } }
    }
}
