// Stand-in for the DWG/DXF COM server: a aligned DIMENSION (type 1 of group 70) read from a DXF file.
using TeighaX;

namespace TeighaXServer
{
    public class AcadDimAlignedEntity : AcadDimensionEntity, IAcadDimAligned
    {
        internal AcadDimAlignedEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbAlignedDimension"; } }
    }
}
