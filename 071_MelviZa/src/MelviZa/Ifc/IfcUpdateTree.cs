/*
 * Subclass of devDept.WorkUnit that adds only an empty parameterless constructor.
 */
namespace MelviZa.Ifc
{
    public class IfcUpdateTree : devDept.WorkUnit
    {
        public IfcUpdateTree()
        {
        }
    }
}
