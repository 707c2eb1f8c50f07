/*
 * Reads an entity's true colour over COM as three separate integer channels: red, green, blue.
 */
namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A true colour.
    /// </summary>
    [ComImport]
    [Guid("3D2FF0B0-F1BA-59F6-BF08-BBAB5D0AD5D5")]
    public interface IAcadAcCmColor
    {
        int Red { get; }

        int Green { get; }

        int Blue { get; }
    }
}
