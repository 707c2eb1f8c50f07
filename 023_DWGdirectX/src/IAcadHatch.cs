namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A hatch; its loops are given as closed entities.
    /// </summary>
    [ComImport]
    [Guid("46A9CB7B-9A47-5E15-A905-C30B332B3BC9")]
    public interface IAcadHatch : IAcadEntity
    {
        string PatternName { get; }

        double PatternAngle { get; set; }

        double PatternScale { get; set; }

        void AppendOuterLoop(object ObjectArray);

        void AppendInnerLoop(object ObjectArray);
    }
}
