namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A circular arc; points are double[3].
    /// </summary>
    [ComImport]
    [Guid("135746FA-BA63-5ECA-91AB-E6B55FBABBC7")]
    public interface IAcadArc : IAcadEntity
    {
        object Center { get; }

        double Radius { get; }

        object StartPoint { get; }

        object EndPoint { get; }

        object Normal { get; }
    }
}
