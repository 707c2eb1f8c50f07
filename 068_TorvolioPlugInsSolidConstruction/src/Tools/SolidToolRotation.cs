/*
 * Builds a solid of revolution from a profile polygon received from another tool and an axis the
 * user draws with two points. OnDataReceived stores the profile and the plane from its Tag, and
 * the second click makes TransferPoint call Create. Create moves profile and axis into the profile
 * plane's local coordinates, puts the axis start at the origin, turns by the axis angle and
 * projects the profile to 2D. It then fixes the profile's edges or winding, writes it into the
 * rotation node of the shared properties and transforms the new solid back to the profile's place.
 */
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.CySolid.Csg;

using Torvolio.CaltaRa.Elements.SolidConstruction;
using System.Windows.Forms;


namespace Torvolio.PlugIns.SolidConstruction.Tools
{
  public class SolidToolRotation : Torvolio.CyCore.Tools.ToolTwoPoints
  {
    private readonly BasePropertiesCollList propsList;
    private Torvolio.CyMath.Plane referencePlane;
    /// <summary>
    /// Profile polygon supplied through OnDataReceived; Create does nothing until it is set.
    /// </summary>
    private Torvolio.CyMath.Geo3D.Poly3 profileMarkerResult;

    public SolidToolRotation (Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil)
      : base (doc, foil, SolidConstruction.GetString (PrimitiveType.Rotation), null,
              Torvolio.CyCore.Tools.Tool.ExclusiveMode.NoExclusivity, false)
    {
      this.restrictToWorkingPlane = false;

      // Größentauchkörper entreißen oder ggf. erzeugen.
      this.propsList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList (
        typeof (Torvolio.CaltaRa.Elements.BaseSolidConstruction), (int) PrimitiveType.Rotation);

      if (0 == this.propsList.Count)
        this.propsList.Add (new SolidConstructionProperties (PrimitiveType.Rotation));

      // An existing standard cursor from the base is switched to a line cursor instead of being
      // replaced.
      CursorStandard cs = base.cursor as CursorStandard;
      if (null == cs)
      {
        base.cursor = new CursorStandard (this, CursorStandard.CursorType.LineCenter);
      }
      else
      {
        cs.TypeOfCursor = CursorStandard.CursorType.LineCenter;
      }
    }

    public Plane ReferencePlane
    {
      get { return this.referencePlane; }
    }

    public override BasePropertiesCollList Properties
    {
      get { return this.propsList; }
    }

    protected override Tool.Result TransferPoint (Vector3 point)
    {
      if (ToolStack.Kind(Tool.Result.Finished) == ToolStack.Kind(base.TransferPoint (point)))
      {
        this.Create ();
        return Tool.Result.Finished;
      }

      return Tool.Result.ProcessMouse;
    }

    public override void OnDataReceived (Tool.Result result)
    {
      if (resultingObject is Poly3)
      {
        this.profileMarkerResult = resultingObject as Poly3;
        if (null != this.profileMarkerResult)
        {
          this.referencePlane = this.profileMarkerResult.Tag as Plane;
        }
      }

      base.OnDataReceived (result);
    }

    public override void SetStatusbarText ()
    {
      Torvolio.CyCore.Application.StatusbarText =
        string.Format ("{0}: {1}", this.undoText, ResourceHelper.GetString ("strStatusTextRotation"));
    }

    private void Create ()
    {
      if (null == this.profileMarkerResult)
        return;

      // If the profile's own normal differs from the reference plane normal, its point order is
      // reversed so both face the same way; without a reference plane, the profile's plane becomes
      // the reference.
      if (null != this.referencePlane)
      {
        Plane profilePlane = this.profileMarkerResult.GetPolygonPlane ();
        if (false == this.referencePlane.Normal.NearEqual (profilePlane.Normal))
          this.profileMarkerResult.Revert ();
      }
      else
        this.referencePlane = this.profileMarkerResult.GetPolygonPlane ();

      // Entreiße Eigenschaft
      SolidConstructionProperties props =
        this.propsList.GetTypedObject (typeof (SolidConstructionProperties))
        as SolidConstructionProperties;

      if (null == props)
        return;

      CsgNodeRotation csgNodeRotation = props.SolidTree.Root as CsgNodeRotation;
      if (null == csgNodeRotation)
        return;

      // Das ProfilPolygon wird erzeugt. Die Rotation erfolgt nun um die Y-Achse.
      // Das Profil wird so transformiert, daß die Verbindungslinie von Startpunkt
      // und Endpunkt (je in der Profilebene) den Winkel zur X-Achse bzw. zur X-Y Ebene
      // bilden.

      if (false == this.currentViewMap is Torvolio.CyCore.ViewMap2D)
        return;

      // Matrix taking world coordinates into the profile plane's local frame, applied to both
      // profile and axis line so they share one frame.
      Matrix4 matInverseOriginalProfile = this.referencePlane.CreateInverseMatrix ();

      Poly3 polyTransformed = new Poly3 (this.profileMarkerResult);
      polyTransformed.Transform (matInverseOriginalProfile);

      Line3 lineMarker = new Line3 (this.startPoint, this.currentPoint);
      lineMarker.Transform (matInverseOriginalProfile);

      // Shifting by the axis start and rotating about Z by the axis angle places the profile
      // relative to the axis; the solid matrix later undoes both steps.
      polyTransformed.Translate (-lineMarker.p1.x, -lineMarker.p1.y, 0);
      polyTransformed.Rotate (Vector3.zeroVector, Vector3.unitZ, lineMarker.Angle);

      Poly2 polyTransformedProj =
        new Poly2 (polyTransformed, Util.AxisType.ZX);

      polyTransformedProj.RemoveUnnecessaryPoints ();

      // The box's y values measure the profile against the axis. For example, max.y 2 and min.y -1
      // lie on both sides and the user is asked; max.y 2 and min.y 0 lead to DoPolyFix; max.y 3
      // and min.y 1 only set counter-clockwise winding.
      BBox2 BBProfile = polyTransformedProj.GetBBox ();
      if (false == Util.NearZero (BBProfile.max.y) &&
           0 < BBProfile.max.y &&
           false == Util.NearZero (BBProfile.min.y) &&
           0 > BBProfile.min.y)
      {
        if (DialogResult.Cancel ==
             MessageBox.Show (ResourceHelper.GetString ("msgRotationWithPolyAxisIntersection"),
                              this.undoText,
                              MessageBoxButtons.OKCancel,
                              MessageBoxIcon.Question))
        {
          // Cancel leaves the document unchanged.
          return;
        }
      }

      if (Util.NearZero (BBProfile.max.y) || Util.NearZero (BBProfile.min.y))
        DoPolyFix (polyTransformedProj);
      else
      {
        // Schleifenorientierung nicht bestimmbar, da das Profil die Drehachse schneidet.
        polyTransformedProj.Winding = Util.WindingRule.CounterClockwise;
      }

      csgNodeRotation.Poly.CopyValuesFrom (polyTransformedProj);


      // Rotations-Matrix erzeugen und um einen Wert auf der Achse verschieben,
      // der dem Maximum der y-Koordinate der Begrenzungsbox der transformierten Polylinie entspricht.

      Matrix4 matRotation = Matrix4.RotationZ (-lineMarker.Angle);
      matRotation.PostTranslate (new Vector3 (lineMarker.p1.x, lineMarker.p1.y, BBProfile.max.y));

      // Concatenating the inverse of the plane-local matrix returns the solid from the profile
      // frame to world coordinates.
      matRotation.PostConcat (matInverseOriginalProfile.Inverse ());

      // Neuen Körper im aktuellen Dokument erzeugen.

      Torvolio.CaltaRa.Elements.BaseSolidConstruction sckObject = new Torvolio.CaltaRa.Elements.BaseSolidConstruction (
        this.document, this.propsList, false);

      sckObject.Transform (matRotation, false);
      sckObject.ConstructSolidGeometry ();
      this.document.Insert (sckObject, this.foil, this.undoText);
    }

    /// <summary>
    /// Removes the first edge with both ends on y = 0, rebuilds polygons from the remaining edges
    /// with the same winding and keeps the first result. With no such edge, or when nothing can be
    /// rebuilt, the polygon stays as it was.
    /// </summary>
    private static void DoPolyFix (Poly2 poly)
    {
      Line2 LineParallelToY = null;
      Line2List listLines = poly.GetEdges ();
      foreach (Line2 line in listLines)
      {
        // Die Linie, die auf der Achse (y = 0) liegt, wird entfernt.
        if (Util.NearZero (line.p1.y) && Util.NearZero (line.p2.y))
        {
          LineParallelToY = line;
          break;
        }
      }

      if (null != LineParallelToY)
      {
        listLines.Remove (LineParallelToY);
        Poly2List poly2List = listLines.CreatePolygons (false, poly.Winding);
        if (null != poly2List && 0 < poly2List.Count)
          poly.CopyValuesFrom (poly2List[0]);
      }
    }
  }
}
