/*
 * Snaps tool points to the intersections of the first raster grid found on a construction view.
 * The constructor precomputes every intersection as running sums of the X and Y field sizes.
 * ConstrainPoint then moves a point onto the nearest precomputed one.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Brivelin.PlugIns.OpeningConstruction.Objects;

namespace Brivelin.PlugIns.OpeningConstruction.Tools;

/// <summary>
/// Summary description for ConstructionRasterToolConstraint.
/// </summary>
public class ConstructionRasterToolConstraint : ToolConstraint {
  /// <summary>
  /// Stays null when the view holds no raster object, in which case ConstrainPoint leaves every
  /// point unchanged.
  /// </summary>
  readonly Vector3List _soundPoints;

  /// <summary>
  /// Builds the snap points from the first grid object only; objects that are not grids
  /// are skipped.
  /// </summary>
  public ConstructionRasterToolConstraint (BViewConstruction viewFoil) {
    if (viewFoil == null)
      throw new BaseArgumentNullException ("viewFoil");
    foreach (IBaseObject obj in viewFoil.BaseObjectList) {
      if (obj is not RasterObject rasterObject)
        continue;
      int countX = rasterObject.RasterReference.FieldsX.Count;
      int countY = rasterObject.RasterReference.FieldsY.Count;
      // Capacity is one point per intersection. With X fields {2,3} and Y fields {4}: the origin,
      // border points (2,0), (5,0), (0,4), and inner points (2,4), (5,4), giving (2+1)*(1+1) = 6.
      _soundPoints = new (((countX + 1) * (countY + 1)));
      _soundPoints.Add (new (0, 0, 0));
      double d1 = 0, d2 = 0;
      for (int i = 0; i < countX; i++) {  // border points
        d1 += rasterObject.RasterReference.FieldsX[i];
        _soundPoints.Add (new (d1, 0, 0));
      }
      for (int j = 0; j < countY; j++) {  // border points
        d2 += rasterObject.RasterReference.FieldsY[j];
        _soundPoints.Add (new (0, d2, 0));
      }

      d1 = 0;
      for (int i = 0; i < countX; i++) {  // inner points
        d1 += rasterObject.RasterReference.FieldsX[i];
        d2 = 0;
        for (int j = 0; j < countY; j++) {
          d2 += rasterObject.RasterReference.FieldsY[j];
          _soundPoints.Add (new (d1, d2, 0));
        }
      }
      break;
    }
  }

  public override bool ConstrainPoint (Tool tool, ref Vector3 point) {
    if (point != null && _soundPoints != null && _soundPoints.Count > 0) {
      Vector3 nearest = _soundPoints.GetNearestPoint (point);
      if (nearest != null) {
        // Copies values into the existing vector instead of reassigning it, so the caller's point
        // object is itself changed.
        point.CopyValuesFrom (nearest);
        return true;
      }
    }
    return false;
  }
}
