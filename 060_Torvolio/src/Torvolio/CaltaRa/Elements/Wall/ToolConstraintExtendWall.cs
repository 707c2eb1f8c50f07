using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.Wall
{
    /// <summary>
    /// Tool constraint for chossing a wall after activating the extend wall tool
    /// </summary>
    public class ToolConstraintExtendWall : ToolConstraintChooseObject
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public ToolConstraintExtendWall()
            : base()
        {
        }

        /// <summary>
        /// Constrains the point; only allowed while the extend wall tool has no wall chosen.
        /// </summary>
        /// <param name="tool">Tool</param>
        /// <param name="point">Point to be constrained</param>
        public override bool ConstrainPoint(Tool tool, ref Vector3 point)
        {
            ExtendWallTool wallTool = tool as ExtendWallTool;

            // The base constraint applies only before a wall is chosen, and a null point is always
            // rejected.
            return (point != null && wallTool != null && wallTool.Wall == null &&
                    base.ConstrainPoint(tool, ref point));
        }
    }
}
