/*
 * Reads a hatch over COM: its pattern name and angle, loop count, whether it is a plain or
 * gradient hatch, and its island style.
 */
namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A hatch.
    /// </summary>
    [ComImport]
    [Guid("A0F05ACD-7878-5CA9-BEC1-F1C7EE8E393D")]
    public interface IAcadHatch : IAcadEntity
    {
        string PatternName { get; }

        double PatternAngle { get; }

        int NumberOfLoops { get; }

        AcHatchObjectType HatchObjectType { get; }

        AcHatchStyle HatchStyle { get; }
    }
}
