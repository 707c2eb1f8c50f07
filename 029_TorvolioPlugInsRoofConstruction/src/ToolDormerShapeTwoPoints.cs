using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.PlugIns.RoofConstruction
{
  /// <summary>
  /// Tool that places a dormer by two points on a roof section: the dormer starts at the first point
  /// and ends at the second, measured along the section's reference edge, so its width is their
  /// distance along that edge.
  /// </summary>
  public class ToolDormerShapeTwoPoints : ToolDormerShapeOnePoint
  {
    /// <summary>The first point, null until it is given.</summary>
    private Vector3 firstPoint;

    public ToolDormerShapeTwoPoints(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode,
      eDormerTypes dormerType
      )
      : base(doc, foil, undoText, cursor, exclusiveMode, dormerType)
    {
    }

    protected override Result TransferPoint(Vector3 point)
    {
      if (mCurrentSection == null)
        return Result.GoOn;
      if (firstPoint == null)
      {
        firstPoint = new Vector3(point);
        return Result.GoOn;
      }

      // Both points in section-local coordinates (U along the reference edge), as the one-point
      // tool takes its point.
      Line3 sectionLine = mCurrentSection.ReferenceEdge;
      Vector3 secDirVect = sectionLine.p2 - sectionLine.p1;
      Matrix34 mat = Matrix34.Translation(-sectionLine.p1.x, -sectionLine.p1.y, -sectionLine.p1.z) *
                     Matrix34.RotationZ(Util.Atan2(secDirVect.y, secDirVect.x));
      Vector2 first = mat.MultPointUV(firstPoint.x, firstPoint.y, 0.0);
      Vector2 second = mat.MultPointUV(point.x, point.y, 0.0);

      // The dormer's local position is its start along the edge, so the point nearer the edge's
      // start is handed on.
      Vector3 start = first.x <= second.x ? firstPoint : point;
      DormerProps.Width = Util.Abs(second.x - first.x);
      firstPoint = null;
      return base.TransferPoint(start);
    }
  }
}
