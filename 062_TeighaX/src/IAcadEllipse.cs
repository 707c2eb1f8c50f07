/*
 * Reads an ellipse or elliptical arc over COM: centre and end points as arrays, both radii, and
 * the arc's ends both as points and as angles.
 */
namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// An ellipse or elliptical arc; points are double[3].
    /// </summary>
    [ComImport]
    [Guid("D8CE9CEE-1A97-5AD8-B35E-150DA0B16477")]
    public interface IAcadEllipse : IAcadEntity
    {
        object Center { get; }

        object StartPoint { get; }

        object EndPoint { get; }

        object Normal { get; }

        double MajorRadius { get; }

        double MinorRadius { get; }

        double StartAngle { get; }

        double EndAngle { get; }
    }
}
