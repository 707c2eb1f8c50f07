namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A circle; points are double[3].
    /// </summary>
    [ComImport]
    [Guid("31F9392B-435D-5F67-A04F-BE5EA120C317")]
    public interface IAcadCircle : IAcadEntity
    {
        object Center { get; }

        double Radius { get; }

        object Normal { get; }
    }
}
