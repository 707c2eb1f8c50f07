using System;
using System.Drawing;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Static math helpers: tolerant comparisons, rounding, trigonometry and the enums shared by the
  /// geometry classes.
  /// </summary>
  public static class Util
  {
    #region ENUMS

    /// <summary>
    /// Coordinate axis or axis plane.
    /// </summary>
    public enum AxisType
    {
      None = -1,
      X = 0,
      Y = 1,
      Z = 2,
      XY = 3,
      XZ = 4,
      YZ = 5,
      // The Poly2/Poly3.GetPointMin/GetPointMax (073 Geo2D/Poly2.cs, Geo3D/Poly3.cs) know only
      // XAxis, YAxis, ZAxis ("an unknown axis ... returns null"), and its callers read the point they return for
      // X, Y, Z (060 Brivelin/CyAEC/Elements/BaseSurfaceArea.cs:654-665 GetPointMin(Util.AxisType.Z).z, 014
      // Openings/SillPropertiesPage.cs:312 GetPointMax(AxisType.Y).y): the names are the same axes.
      XAxis = X,
      YAxis = Y,
      ZAxis = Z,
      // named by the building tools, grids, roofs, panels, terrain, DXF import and solar grid; each has its
      // own value and projects as its callers use the result (Vector2(Vector3, AxisType))
      eZ = 6,
      axisZ = 7,
      xy = 8,
      X_Z = 9,
      AxisYZ = 10,
      eXY = 11,
      Front = 12,
      XYZ = 13,
      XYPlane = 14,
      // 060 Torvolio/CaltaRa/Elements/Grids/BaseGridProperties.cs measures its contours' box with GetPointMin/Max(YZPlane).y
      // and (XZPlane).x where its twin 060 Brivelin/CyAEC/Elements/Grids/BaseGridProperties.cs reads (Oy).y and (Ox).x.
      YZPlane = Y,
      XZPlane = X,
      AxisXY = 17,
      z = 18,
      ZX = 19,
      /// <summary>003 MDIParent.ToolClickCommands.cs rotates the selection about AXIS_X, AXIS_Y, AXIS_Z where its twin 002 MDIParent.Events.cs uses X, Y, Z, case for case.</summary>
      AXIS_X = X,
      AXIS_Y = Y,
      AXIS_Z = Z,
      /// <summary>060 OpeningConstruction/Elements.cs CreateOutlinePoly3 raises the outline with AxisTypeY into the XZ plane, "where it is swept along Y".</summary>
      AxisTypeY = Y,
    }

    /// <summary>
    /// Orientation of a polygon, or the rule a tessellator uses to fill it.
    /// </summary>
    public enum WindingRule
    {
      None = 0,
      Clockwise = 1,
      CounterClockwise = 2,
      Odd = 3,
      NonZero = 4,
      Positive = 5,
      Negative = 6,
      AbsGeqTwo = 7,
      // CCW and CW: the twin copies of BaseRoofPanel (060 Brivelin/CyAEC/Elements/BaseRoofPanel.cs:481, 748 and
      // Torvolio/CaltaRa/Elements/BaseRoofPanel.cs:527, 770) set CounterClockwise/Clockwise where the other sets CCW/CW.
      CCW = CounterClockwise,
      CW = Clockwise,
      // named by the surface editor
      UpDown = 8,
      DownUp = 9,
      Undefined = 10,
      // the twin BaseGridRowElement copies pass Undefined (060 Brivelin/CyAEC/Elements/BaseGridRowElement.Properties.cs:140)
      // where the other passes AntiClockwise (Torvolio/CaltaRa/Elements/BaseGridRowElement.cs:144) to ProfileH.GetPoly3
      AntiClockwise = Undefined,
      // the twin BaseGridProperties copies set CW (060 Brivelin/CyAEC/Elements/Grids/BaseGridProperties.cs:500, 536)
      // where the other sets Reverse (Torvolio/CaltaRa/Elements/Grids/BaseGridProperties.cs:772, 817)
      Reverse = Clockwise,
      // named by the facade grid's column and row elements (060 Torvolio/CaltaRa/Elements/Wall/FacadeGrid)
      AllWindingRules = 11,
      // named by the roofs, roof window and 3D cursor; each has its own value
      RuleNonzero = 12,
      NONZERO = 13,
      RuleOdd = 14,
      Invalid = 15,
      // named by the floors, opening bars and terrain, which set it on an outline before they sweep
      // it; each has its own value, and Poly2/Poly3.Winding turn the outline for it as before (see there)
      Right = 16,
      Left = 17,
      Counterclockwise = 18,
      FillNonZero = 19,
      MicrosoftOpenXml = 20,
      // 036 Elements/Roof/BaseRoofShape.cs:94-96 reverses "a clockwise outline" when it reads Clock, and :2286-2288
      // sets the outline "back to counter-clockwise" with CounterClock ("must be counterclock wise"); 060
      // Elements/BaseDoor.cs:1149-1151 sets ClockWise as the "Clockwise winding ... required by CutLeftOverLine".
      Clock = Clockwise,
      CounterClock = CounterClockwise,
      ClockWise = Clockwise,
      // The Poly2.Winding (073 Geo2D/Poly2.cs getWindingRule) reads CounterClockwise for a positive
      // area and Clockwise otherwise: 036 Tools/VisualSurfaceDectetion/VisibleSurface.cs:83-84, 90, 108 part the
      // outlines by it into POSITIVE ones and HOLEs, and 060 Terrain/Fence2.cs:519 tells ClockwiseOrNegative from
      // the other orientation ("for both orientations").
      POSITIVE = CounterClockwise,
      HOLE = Clockwise,
      ClockwiseOrNegative = Clockwise,
      // 057 StartWizard/NewRoofPage.cs:1191-1192: the outer faces "use positive winding", the inner "negative winding".
      GLU_TESS_WINDING_POSITIVE = Positive,
      GLU_TESS_WINDING_NEGATIVE = Negative,
      // named by the drag cursor (056 Cursors/CursorDragging.cs); its own value
      GL_WINDING_ODD = 21,
      /// <summary>060 OpeningConstruction/Elements.cs sets WindingRuleClockwise as the "Clockwise winding" of the outline.</summary>
      WindingRuleClockwise = Clockwise,
      /// <summary>028 SolarPlants.cs MakePolyFit calls the contour it tests for ToTheLeft "counter-clockwise (ToTheLeft)".</summary>
      ToTheLeft = CounterClockwise,
      // named by the fence handrail (060 Terrain/Fence2.cs); its own value
      Opposite = 22,
    }

    /// <summary>
    /// Plane a 3D polygon is flattened into.
    /// </summary>
    public enum PlaneType
    {
      PlaneSelf = 0,
      PlaneXY = 1,
      PlaneXZ = 2,
      PlaneYZ = 3,
      // 014 Openings/HoleToolPolygon.cs:182-189 flattens "to xy plane" with Flatten(Util.PlaneType.XY), which only
      // the PlaneXY case of Poly3.Flatten (073 Geo3D/Poly3.cs) does.
      XY = PlaneXY,
      XZ = 4,
      YZ = 5,
    }

    /// <summary>
    /// Side of a plane a point lies on (inside = against the normal, positive = the side the normal points to).
    /// </summary>
    public enum PlaneSide
    {
      On = 0,
      Inside = 1,
      Positive = 2,
      // Plane.GetPlaneSide answers the side the normal points to both to 014 Openings/HoleToolUtil.cs:41, which
      // tests Above, and to 022 Solid.cs:590, which tests Positive; one answer can only be both under one value.
      Above = Positive,
    }

    /// <summary>
    /// Side of a directed line a point lies on.
    /// </summary>
    public enum VectorSide
    {
      // 0: the twin RoofMountingResult copies test GetLocation(..) != 0 (060 Brivelin/CyAEC/Elements/RoofPanels/
      // RoofMountingResult.cs:1234) where the other tests != Util.VectorSide.On (Torvolio/CaltaRa/.../RoofMountingResult.cs:867)
      On = 0,
      Left = 1,
      Right = 2,
      // on the line, as Line2.GetLocation(Vector2) tells its caller (060 BaseWall.SegmentsAndLayerSolids.cs:861)
      None = 3,
    }

    #endregion // ENUMS

    #region CONSTANTS

    /// <summary>
    /// Default tolerance of NearEqual/NearZero.
    /// </summary>
    public const double Epsilon = 1E-06;
    public const double Epsilon6 = 1E-06;
    public const double Epsilon8 = 1E-08;
    public const double fEps = 1E-06;

    public const double PI = Math.PI;
    public const double PI_HALF = 0.5 * Math.PI;
    public const double PI_Half = PI_HALF;
    public const double HalfPi = PI_HALF;
    public const double QuarterPi = 0.25 * Math.PI;
    public const double Two_PI = 2.0 * Math.PI;
    public const double RadiansPerDegree = Math.PI / 180.0;
    public const double DegreesPerRadian = 180.0 / Math.PI;
    public const double DEGREES_TO_RADIANS = RadiansPerDegree;

    #endregion // CONSTANTS

    #region Comparisons

    public static bool NearZero(double value)
    {
      return Math.Abs(value) < Epsilon;
    }

    public static bool NearZero(double value, double tolerance)
    {
      return Math.Abs(value) < tolerance;
    }

    public static bool NearEqual(double a, double b)
    {
      return Math.Abs(a - b) < Epsilon;
    }

    public static bool NearEqual(double a, double b, double tolerance)
    {
      return Math.Abs(a - b) < tolerance;
    }

    /// <summary>
    /// True when width and height are near equal.
    /// </summary>
    public static bool NearEqual(SizeF a, SizeF b)
    {
      return NearEqual(a.Width, b.Width) && NearEqual(a.Height, b.Height);
    }

    public static double Abs(double value) { return Math.Abs(value); }
    public static int Abs(int value) { return Math.Abs(value); }
    public static double Min(double a, double b) { return Math.Min(a, b); }
    public static int Min(int a, int b) { return Math.Min(a, b); }
    public static float Min(float a, float b) { return Math.Min(a, b); }
    public static double Min(double a, double b, double c) { return Math.Min(a, Math.Min(b, c)); }
    public static double Max(double a, double b) { return Math.Max(a, b); }
    public static int Max(int a, int b) { return Math.Max(a, b); }
    public static float Max(float a, float b) { return Math.Max(a, b); }
    public static double Max(double a, double b, double c) { return Math.Max(a, Math.Max(b, c)); }

    #endregion // Comparisons

    #region Rounding

    public static double Round(double value)
    {
      return Math.Round(value);
    }

    /// <summary>
    /// A single precision value (as read from a file) as the double of its decimal digits: 0.3f gives 0.3, not
    /// 0.30000001192092896.
    /// </summary>
    public static double Round(float value)
    {
      return (double)(decimal)value;
    }

    public static double Round(double value, int digits)
    {
      return Math.Round(value, digits);
    }

    public static int RoundToInt(double value)
    {
      return (int)Math.Round(value);
    }

    /// <summary>
    /// Rounds up to the next whole number.
    /// </summary>
    public static double RoundUp(double value)
    {
      return Math.Ceiling(value);
    }

    /// <summary>
    /// Rounds up to the given number of decimal digits.
    /// </summary>
    public static double RoundUp(double value, int digits)
    {
      double f = Math.Pow(10.0, digits);
      return Math.Ceiling(value * f) / f;
    }

    #endregion // Rounding

    #region Trigonometry

    public static double Sqrt(double value) { return Math.Sqrt(value); }
    public static double Sqr(double value) { return value * value; }
    public static double Sin(double angle) { return Math.Sin(angle); }
    public static double Cos(double angle) { return Math.Cos(angle); }
    public static double Tan(double angle) { return Math.Tan(angle); }
    public static double ASin(double value) { return Math.Asin(Math.Max(-1.0, Math.Min(1.0, value))); }
    public static double ACos(double value) { return Math.Acos(Math.Max(-1.0, Math.Min(1.0, value))); }
    public static double Atan(double value) { return Math.Atan(value); }
    public static double Atan2(double y, double x) { return Math.Atan2(y, x); }

    public static double DegreesToRadians(double degrees) { return degrees * RadiansPerDegree; }
    public static double RadiansToDegrees(double radians) { return radians * DegreesPerRadian; }

    /// <summary>
    /// Brings an angle into [0, 2*PI).
    /// </summary>
    public static double NormalizeAngle(double angle)
    {
      angle %= Two_PI;
      if (angle < 0.0)
        angle += Two_PI;
      if (angle >= Two_PI)
        angle -= Two_PI;
      return angle;
    }

    /// <summary>
    /// Wraps an index into [0, count).
    /// </summary>
    public static int NormalizeIndex(int index, int count)
    {
      if (count <= 0)
        return 0;
      index %= count;
      if (index < 0)
        index += count;
      return index;
    }

    #endregion // Trigonometry
  }
}
