// Stand-in for the DWG/DXF COM server: an entity of a kind the interop interfaces do not describe (read and enumerated as a
// plain entity).
namespace TeighaXServer
{
    public class AcadOtherEntity : AcadEntityBase
    {
        internal AcadOtherEntity(DxfDocument document, DxfData data, long ownerId) : base(document, data, ownerId) { }

        public override string ObjectName { get { return "AcDb" + data.Type; } }
    }
}
