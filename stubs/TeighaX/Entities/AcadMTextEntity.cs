// Stand-in for the DWG/DXF COM server: an MTEXT read from a DXF file: the text of its 3 groups followed by its 1 group,
// insertion point (10), height (40), rotation (50, radians), attachment point (71).
using System.Text;
using TeighaX;

namespace TeighaXServer
{
    public class AcadMTextEntity : AcadEntityBase, IAcadMText
    {
        internal AcadMTextEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbMText"; } }

        public string TextString
        {
            get
            {
                StringBuilder sb = new StringBuilder();
                foreach (DxfGroup g in data.Groups)
                {
                    if (g.Code == 3)
                    {
                        sb.Append(g.Value);
                    }
                }
                sb.Append(data.String(1, string.Empty));
                return sb.ToString();
            }
        }

        public object InsertionPoint { get { return data.Point(10); } }

        public double Height { get { return data.Double(40, 0.0); } }

        public double Rotation { get { return data.Double(50, 0.0); } }

        public AcAttachmentPoint AttachmentPoint { get { return (AcAttachmentPoint)data.Int(71, 1); } }
    }
}
