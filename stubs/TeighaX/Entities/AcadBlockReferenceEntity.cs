// Stand-in for the DWG/DXF COM server: an INSERT read from a DXF file: block name (2), insertion point (10), scales (41..43),
// rotation in degrees (50).
using System;
using TeighaX;

namespace TeighaXServer
{
    public class AcadBlockReferenceEntity : AcadEntityBase, IAcadBlockReference
    {
        internal AcadBlockReferenceEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbBlockReference"; } }

        public object InsertionPoint { get { return World(10); } }

        public string Name { get { return data.String(2, string.Empty); } }

        public double Rotation { get { return data.Double(50, 0.0) * Math.PI / 180.0; } }

        public double XScaleFactor { get { return data.Double(41, 1.0); } }

        public double YScaleFactor { get { return data.Double(42, 1.0); } }

        public double ZScaleFactor { get { return data.Double(43, 1.0); } }
    }
}
