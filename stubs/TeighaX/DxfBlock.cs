// Stand-in for the DWG/DXF COM server: a block of a DXF file (model space, paper space or a BLOCK of the BLOCKS
// section) with its entities.
using System.Collections;
using System.Collections.Generic;
using TeighaX;

namespace TeighaXServer
{
    public class DxfBlock : AcadObjectBase, AcadBlock
    {
        internal readonly List<AcadEntityBase> entities = new List<AcadEntityBase>();

        internal DxfBlock(DxfDocument document, DxfData data) : base(document, data, 0) { }

        public override string ObjectName { get { return "AcDbBlockTableRecord"; } }

        public string Name { get { return data.String(2, string.Empty); } }

        public object Origin { get { return data.Point(10); } }

        public int Count { get { return entities.Count; } }

        public IEnumerator GetEnumerator()
        {
            return entities.GetEnumerator();
        }
    }
}
