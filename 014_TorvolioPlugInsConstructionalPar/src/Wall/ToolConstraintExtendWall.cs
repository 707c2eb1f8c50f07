using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    /// <summary>
    /// Choose object tool constraint for the extend wall tool.
    /// </summary>
    public class ToolConstraintExtendWall : ToolConstraintChooseObject
    {
        public ToolConstraintExtendWall()
            : base()
        {
        }
        /// <summary>
        /// Constrains a point.
        /// </summary>
        /// <param name="tool"> The tool using the constraint.</param>
        /// <param name="point"> The point to constrain.</param>
        /// <returns> Wheter the point is constrained or not.</returns>
        public override bool ConstrainPoint(Tool tool, ref Vector3 point)
        {
            ExtendWallTool extTool = tool as ExtendWallTool;
            // The constraint only applies to an extend tool that has no wall chosen yet; after a
            // wall is chosen, points pass through unconstrained.
            return (point != null) && (extTool != null) && extTool.Wall == null && base.ConstrainPoint(tool, ref point);
        }
    }
}
