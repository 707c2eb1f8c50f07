// Stand-in for the DWG/DXF COM server: a TEXT read from a DXF file: string (1), insertion (10) and alignment (11) points,
// height (40), width factor (41), rotation in degrees (50), justification (72, 73).
using System;
using TeighaX;

namespace TeighaXServer
{
    public class AcadTextEntity : AcadEntityBase, IAcadText
    {
        internal AcadTextEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbText"; } }

        public string TextString { get { return data.String(1, string.Empty); } }

        public object InsertionPoint { get { return World(10); } }

        public object TextAlignmentPoint { get { return World(11); } }

        public double Height { get { return data.Double(40, 0.0); } }

        public double ScaleFactor { get { return data.Double(41, 1.0); } }

        public double Rotation { get { return data.Double(50, 0.0) * Math.PI / 180.0; } }

        /// <summary>
        /// Base line justifications 0..5 as they are; vertical top, middle, bottom (73 = 3, 2, 1)
        /// with left, center, right.
        /// </summary>
        public AcAlignment Alignment
        {
            get
            {
                int h = data.Int(72, 0);
                int v = data.Int(73, 0);
                if (v == 0 || h > 2)
                {
                    return (AcAlignment)h;
                }
                return (AcAlignment)((3 - v) * 3 + 6 + h);
            }
        }
    }
}
