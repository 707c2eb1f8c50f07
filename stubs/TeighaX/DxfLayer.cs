// Stand-in for the DWG/DXF COM server: a LAYER table entry of a DXF file: name (2) and colour index (62, negative when
// the layer is off).
using System;
using TeighaX;

namespace TeighaXServer
{
    public class DxfLayer : AcadObjectBase, AcadLayer
    {
        internal DxfLayer(DxfDocument document, DxfData data) : base(document, data, 0) { }

        public override string ObjectName { get { return "AcDbLayerTableRecord"; } }

        public string Name { get { return data.String(2, string.Empty); } }

        internal AcCmColor Color
        {
            get { return data.Has(420) ? AcCmColor.FromTrueColor(data.Int(420, 0)) : AcCmColor.FromIndex(Math.Abs(data.Int(62, 7))); }
        }
    }
}
