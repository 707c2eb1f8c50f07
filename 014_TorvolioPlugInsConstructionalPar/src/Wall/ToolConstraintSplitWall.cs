using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    /// <summary>
    /// Choose object tool constraint for the split wall tool.
    /// </summary>
    public class ToolConstraintSplitWall : ToolConstraintChooseObject
    {
        public ToolConstraintSplitWall()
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
            SplitWallTool splitTool = tool as SplitWallTool;
            // Points snap to walls only until a wall is chosen; after that, the pick is projected
            // onto that wall.
            return (point != null) && (splitTool != null) && splitTool.CurrentWall == null && base.ConstrainPoint(tool, ref point);
        }
    }
}
