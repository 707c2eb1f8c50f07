// Stand-in for the DWG/DXF COM server: what every entity read from a DXF file answers as IAcadEntity.
using TeighaX;

namespace TeighaXServer
{
    public abstract class AcadEntityBase : AcadObjectBase, AcadEntity
    {
        internal AcadEntityBase(DxfDocument document, DxfData data, long ownerId)
            : base(document, data, ownerId)
        {
        }

        /// <summary>
        /// Its true colour (420), else its colour index (62); by layer (256 or none) the layer's
        /// colour, by block (0) white.
        /// </summary>
        public IAcadAcCmColor TrueColor
        {
            get
            {
                if (data.Has(420))
                {
                    return AcCmColor.FromTrueColor(data.Int(420, 0));
                }
                int aci = data.Int(62, 256);
                if (aci == 256)
                {
                    return document.LayerColor(Layer);
                }
                return AcCmColor.FromIndex(aci == 0 ? 7 : aci);
            }
        }

        public string Layer
        {
            get { return data.String(8, "0"); }
        }

        public bool Visible
        {
            get { return data.Int(60, 0) == 0; }
        }

        internal double[] World(int xCode)
        {
            return Ocs.ToWorld(data.Normal, data.Point(xCode));
        }
    }
}
