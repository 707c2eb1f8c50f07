using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    /// <summary>
    /// Choose object tool constraint for the trim wall tool.
    /// </summary>
    public class ToolConstraintTrimWall : ToolConstraintChooseObject
    {
        public ToolConstraintTrimWall()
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
            TrimWallTool trimTool = tool as TrimWallTool;
            // Unlike the split and extend constraints, this applies whatever the trim tool has
            // already chosen.
            return (point != null) && (trimTool != null) && base.ConstrainPoint(tool, ref point);
        }
    }
}
