// Stand-in for the DWG/DXF COM server: the layer table of a DXF file.
using TeighaX;

namespace TeighaXServer
{
    public class DxfLayers : DxfCollection<DxfLayer>, AcadLayers
    {
        internal DxfLayers(DxfDocument document) : base(document, "AcDbLayerTable") { }
    }
}
