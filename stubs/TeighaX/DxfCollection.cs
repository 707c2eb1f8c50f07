// Stand-in for the DWG/DXF COM server: the layers or the blocks of a DXF file as one collection object.
using System.Collections;
using System.Collections.Generic;
using TeighaX;

namespace TeighaXServer
{
    public abstract class DxfCollection<T> : AcadObjectBase
    {
        internal readonly List<T> items = new List<T>();
        private readonly string objectName;

        internal DxfCollection(DxfDocument document, string objectName) : base(document, new DxfData(), 0)
        {
            this.objectName = objectName;
        }

        public override string ObjectName { get { return objectName; } }

        public int Count { get { return items.Count; } }

        public IEnumerator GetEnumerator()
        {
            return items.GetEnumerator();
        }
    }
}
