// Stand-in for the DWG/DXF COM server: a SOLID read from a DXF file: its four corners (10..13) in file order as x,y,z triples.
using TeighaX;

namespace TeighaXServer
{
    public class AcadSolidEntity : AcadEntityBase, IAcadSolid
    {
        internal AcadSolidEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDbSolid"; } }

        public object Coordinates
        {
            get
            {
                double[] result = new double[12];
                for (int i = 0; i < 4; i++)
                {
                    // A triangle repeats its third corner as the fourth.
                    double[] p = World(data.Has(10 + i) ? 10 + i : 12);
                    result[3 * i] = p[0];
                    result[3 * i + 1] = p[1];
                    result[3 * i + 2] = p[2];
                }
                return result;
            }
        }
    }
}
