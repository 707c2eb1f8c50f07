// Stand-in for the DWG/DXF COM server: the blocks of a DXF file, model space first.
using TeighaX;

namespace TeighaXServer
{
    public class DxfBlocks : DxfCollection<DxfBlock>, AcadBlocks
    {
        internal DxfBlocks(DxfDocument document) : base(document, "AcDbBlockTable") { }
    }
}
