// Stand-in for the DWG/DXF COM server: a rotated DIMENSION (type 0 of group 70) read from a DXF file.
using TeighaX;

namespace TeighaXServer
{
    public class AcadDimRotatedEntity : AcadDimensionEntity, IAcadDimRotated
    {
        internal AcadDimRotatedEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbRotatedDimension"; } }
    }
}
