/*
 * Places round foundations from circle input. Once the required number of points is collected, the
 * circle they describe is discretized into a closed polygon and inserted as a BaseFoundation built
 * from the foundation property list. The constructor prepares that list, adding defaults when it
 * is empty, and sets the foundation type. It also raises the working plane and installs a
 * FoundationDesignCursor for the preview. TransferPoint drives the cycle and clears the points
 * after each insertion so the next circle can start.
 */
using System;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using static Torvolio.CyMath.Util;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.ConstructionalParts.FoundationCursors;

namespace Torvolio.PlugIns.ConstructionalParts.Foundation
{
  public class FoundationToolCircle : ToolCircle
  {
    /// <summary>
    /// Property list registered for BaseFoundation with id 0, handed to every foundation this tool
    /// creates.
    /// </summary>
    BasePropertiesCollList list;
    
    public FoundationToolCircle(Document doc,
                                  BFoil foil,
                                  string undoText,
                                  Cursor cursor,
                                  Tool.ExclusiveMode exclusiveMode,
                                  int nPoints,
                                  CircleType circleType,
                                  bool bDiameter,
                                  FoundationType type, 
                                  bool isConus = false)
      : base (doc, foil, undoText, cursor, exclusiveMode, nPoints, circleType, bDiameter)
    {
      list = Application.BaseProps.FindBasePropertiesList(typeof(BaseFoundation), 0);

      // An empty list gets default foundation and layout properties so a foundation can still be
      // built.
      if (list.Count == 0)
      {
        Logging.Log(this, "FoundationToolRectangle", "No base properties registered!", LoggingType.WARNING);
        list.Add(new BaseFoundationProperties(type, true));
        list.Add(new BaseLayoutProperties(typeof(BaseFoundation), 0, true));
      }
      
      // InitType is skipped when the list holds no BaseFoundationProperties, and the working-plane
      // offset below then stays unset.
      BaseFoundationProperties foundationProps = list.GetTypedObject(typeof(BaseFoundationProperties)) as BaseFoundationProperties;

      if (foundationProps != null)
      {
        foundationProps.InitType(type, isConus);
      }

     
      foreach (BaseProperties prop in list)
      {
        (prop as AECProperties)?.Materials.InstantiateVisuMaterials(true);
      }
      
      // Lifts the working plane to the storey height less the foundation thickness, so picked
      // points sit where the footing's underside lies, as with the polygon tool.
      BStory story = AECManager.GetStoryFromFoil(document, this.foil);

      if (story != null && foundationProps != null)
      {
        workingPlaneOffset = story.Height - foundationProps.Thickness;
      }

      // Replaces the cursor that was handed to the base constructor.
      this.cursor = new FoundationDesignCursor(this);
    }

    /// <summary>
    /// Inserts only when the current view manager is a ViewMan2D; for any other view it returns
    /// without creating a foundation.
    /// </summary>
    void DrawBase()
    {
      // init view for instantiation
      UpdateAllViews(ViewUpdateReason.CYUPDATE_2DALL);

      ViewMan2D vm = currentViewMap.ViewMan as ViewMan2D;
      if (vm == null) 
        return;
      
      switch (Type)
      {
        // Two-point radius: the first point is the center and the distance to the second is the
        // radius, so (0,0) and (4,0) give radius 4.
        case CircleType.CIRCLE_2P_RADIUS:
        case CircleType.Radius2Points:
          {
            double radius = Points[0].GetDistanceTo(Points[1]);
            Circle3 circle = new Circle3(Points[0], radius, vm.Transform.ZAxis);
            // The circle, lying in the plane normal to the view's Z axis, is discretized into a
            // closed XY polygon that forms the foundation outline.
            Poly2 poly = new Poly2(circle.Discretize(), AxisType.XY);
            poly.Closed = true;
            BaseFoundation foundation = new BaseFoundation(document, foil, poly, list);
            document.Insert(foundation, foil, undoText);
            break;
          }
        // Two-point diameter: the center is the midpoint, so (0,0) and (4,0) give center (2,0) and
        // radius 2.
        case CircleType.CIRCLE_2P_DIAMETER:
        case CircleType.Diameter2Points:
          {
            Vector3 center = Points[0].MidPoint(Points[1]);
            double radius = center.GetDistanceTo(Points[1]);
            Circle3 circle = new Circle3(center, radius, vm.Transform.ZAxis);
            Poly2 poly = new Poly2(circle.Discretize(), AxisType.XY);
            poly.Closed = true;
            BaseFoundation foundation = new BaseFoundation(document, foil, poly, list);
            document.Insert(foundation, foil, undoText);
            break;
          }
        // The three points are taken into view-manager coordinates to find the center of the
        // circle through them; when no center is returned, nothing is inserted.
        case CircleType.CIRCLE_3P:
        case CircleType.Radius3Points:
          {
            Vector2 pt1 = new Vector2(vm.WCtoViewManC(Points[0]));
            Vector2 pt2 = new Vector2(vm.WCtoViewManC(Points[1]));
            Vector2 pt3 = new Vector2(vm.WCtoViewManC(Points[2]));
  
            Vector2 center = GetCenterFromThreePoints(pt1, pt2, pt3);
            if (center != null)
            {
              double radius = center.GetDistanceTo(pt1);
              Circle3 circle = new Circle3(vm.ViewManCtoWC(new Vector3(center)), radius, vm.Transform.ZAxis);
              Poly2 poly = new Poly2(circle.Discretize(), AxisType.XY);
              poly.Closed = true;
              BaseFoundation foundation = new BaseFoundation(document, foil, poly, list);
              document.Insert(foundation, foil, undoText);
            }
            break;
          }
      }
    }

    /// <summary>
    /// The base stores the point; once NumberOfPoints are held, the foundation is inserted and
    /// Points and Count reset, and CONTINUE keeps the tool active for the next circle.
    /// </summary>
    protected override Tool.Result TransferPoint(Vector3 point)
    {
      base.TransferPoint(point);

      if (Count >= NumberOfPoints)
      {
        DrawBase();

        Points.Clear();
        Count = 0;
      }

      return Tool.Result.CONTINUE;
    }
  }
}
