namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A spline; its control points are x,y,z triples in one double[].
    /// </summary>
    [ComImport]
    [Guid("41BBC955-4762-57B4-AF6B-37A3E31ECFE9")]
    public interface IAcadSpline : IAcadEntity
    {
        object ControlPoints { get; }

        bool Closed { get; }
    }
}
