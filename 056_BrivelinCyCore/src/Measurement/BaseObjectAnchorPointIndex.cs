/*
 * Pairs a BaseObject with an integer index; the object can be reassigned later, while the index is
 * fixed at construction.
 */
namespace Torvolio.CyCore.Measurement
{
    public class BaseObjectAnchorPointIndex
    {
        BaseObject anchorObject;

        int anchorIndex;

        public BaseObjectAnchorPointIndex(BaseObject obj, int index)
        {
            anchorObject = obj;
            anchorIndex = index;
        }

        public BaseObject Obj { get => anchorObject; set => anchorObject = value; }

        public int Index => anchorIndex;
    }
}
