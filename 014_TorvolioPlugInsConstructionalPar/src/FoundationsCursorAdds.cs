/*
 * Cursor subclasses for the circle, polygon and rectangle foundation tools that raise the 3D
 * preview by the height of the current story before the base cursor draws it. Each reads that
 * story from the AECManager environment of the tool's document and leaves z unchanged when there
 * is no current building or story. The rectangle cursor also flattens the restricted polygon onto
 * the story top.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa.Elements;
using Torvolio.PlugIns.ConstructionalParts.Foundation;

namespace Torvolio.PlugIns.ConstructionalParts
{
  namespace FoundationCursors
  {

    class FoundationDesignCursor : CursorCircle
    {
      public FoundationDesignCursor(Tool Tool)
        : base(Tool)
    { }


      #region draw3D
      /// <summary>
      /// Adds the story height to the z of the point passed in, only when the tool is a
      /// FoundationToolCircle.
      /// </summary>
      public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
      {
        // adjust z by active story height
        FoundationToolCircle ftr = this.tool as FoundationToolCircle;
        if (ftr != null)
        {
          BEnvironment environment = AECManager.GetEnvironment(ftr.Document);
          if (environment.CurrentBuilding != null)
          {
            if (environment.CurrentBuilding.CurrentStory != null)
              point.z += environment.CurrentBuilding.CurrentStory.Height;
          }

        }

        base.Draw3D(viewMap, point);
      }
      #endregion

    }

    class FoundationCursor : CursorPolygon
    {
      public FoundationCursor(Tool tool)
        : base(tool)
      { }

      public FoundationCursor(Tool tool, bool show3D)
        : base(tool, show3D)
      { }

      /// <summary>
      /// Adds the story height to z and, once the tool holds points, sets every polygon vertex to
      /// that z so the preview polygon lies flat at cursor height.
      /// </summary>
      public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
      {

        FoundationToolPolygon ftr = this.tool as FoundationToolPolygon;

        if (ftr != null)
        {
          BEnvironment environment = AECManager.GetEnvironment(ftr.Document);
          if (environment.CurrentBuilding != null)
          {
            if (environment.CurrentBuilding.CurrentStory != null)
            {
              point.z += environment.CurrentBuilding.CurrentStory.Height;

              if (ftr.Count > 0)
              {
                foreach (Vector3 pt in ftr.Poly.Points)
                {
                  pt.z = point.z;
                }
              }

            }
          }
        }

        base.Draw3D(viewMap, point);
      }
    }


    class FoundationCursorRectangle : CursorRectangle
    {
      public FoundationCursorRectangle(Tool tool, bool show3D)
        : base(tool, show3D)
      { }

      /// <summary>
      /// Raises a new Vector3 built from point by the story height and draws with that one.
      /// </summary>
      public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
      {
        Vector3 adaptedPoint = new Vector3(point);

        FoundationToolRectangle ftr = this.tool as FoundationToolRectangle;

        if (ftr != null)
        {
          BEnvironment environment = AECManager.GetEnvironment(ftr.Document);
          if (environment.CurrentBuilding != null)
          {
            if (environment.CurrentBuilding.CurrentStory != null)
              adaptedPoint.z += environment.CurrentBuilding.CurrentStory.Height;
          }

        }

        base.Draw3D(viewMap, adaptedPoint);
      }

      /// <summary>
      /// Runs the base restriction first, then overwrites z: every point is set to the current
      /// story's Level plus Height, its top.
      /// </summary>
      protected override void RestrictPoly(Poly3 poly, Tool theTool)
      {
        BEnvironment environment = AECManager.GetEnvironment(theTool.Document);

        // call original first
        base.RestrictPoly(poly, theTool);

        if (environment.CurrentBuilding != null)
        {
          if (environment.CurrentBuilding.CurrentStory != null)
          {
            foreach (Vector3 pt in poly.Points)
            {
              pt.z = environment.CurrentBuilding.CurrentStory.Level + environment.CurrentBuilding.CurrentStory.Height;
            }
          }
        }
      }


    }


  }
}
