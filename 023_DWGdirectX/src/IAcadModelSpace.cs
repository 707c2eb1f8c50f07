/*
 * COM view of a drawing's model space. It adds block inserts, hatches, polylines, points and
 * paragraph texts to the drawing, and each call returns the new entity's interface.
 */
namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The model space block of a drawing.
    /// </summary>
    [ComImport]
    [Guid("24590B2D-4C68-55A4-B6F7-AC2B3CBBA417")]
    public interface IAcadModelSpace : IAcadBlock
    {
        IAcadBlockReference InsertBlock(object InsertionPoint, string Name, double Xscale, double Yscale, double Zscale, double Rotation, object Password);

        /// <summary>
        /// The hatch is created without loops; they are added afterwards with AppendOuterLoop and
        /// AppendInnerLoop.
        /// </summary>
        IAcadHatch AddHatch(int PatternType, string PatternName, bool Associativity, object HatchObjectType);

        IAcadPolyline AddPolyline(object VerticesList);

        IAcadPoint AddPoint(object Point);

        IAcadMText AddMText(object InsertionPoint, double Width, string Text);
    }
}
