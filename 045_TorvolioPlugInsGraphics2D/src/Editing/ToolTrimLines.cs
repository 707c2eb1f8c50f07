/*
 * Trims or extends a line or polyline against a cutting edge picked in a 2D view. The object to
 * change comes from the constructor or from OnDataReceived, and while state is 0 the cutting edge
 * comes from the snap under the cursor. RecalculateResultingObject classifies the outcome and
 * fills the cursor's add and delete preview segments plus intersectionResults. It runs again
 * whenever the cursor crosses to the other side of the cutting edge. A click applies the change at
 * once, ends without change, or moves to state 1 so that a second click confirms the side;
 * FinishTool then edits the document under undo entries.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Graphics2D.Editing
{
  [tool: FactoryCreatableClass("ToolTrimLines")]
  public class ToolTrimLines : Tool
  {
    // State of the tool
    // 0: main object not yet selected

    private int state;
    private BaseObject clipObject;
    private ViewMan2D clipViewMan;
    /// <summary>
    /// Copy of the snapped cutting edge taken at the first click, in view-manager coordinates. It
    /// stays null until then.
    /// </summary>
    private Line2 clipLine;

    // Nesessary to detect change on what side of the clipping line the cursor is moving
    private bool cursorOnLeftSideOfClipLine;

    /// <summary>
    /// Outcome of the last RecalculateResultingObject; TransferPoint and FinishTool branch on it.
    /// </summary>
    private TrimResultState resultingTrimResultState;

    /// <summary>
    /// Intersection results everythime of class object
    /// </summary>
    private readonly List<IntersectionResult> intersectionResults = new List<IntersectionResult>(2);

    public static Type[] SupportedObjectTypes = new Type[]{
      typeof(BaseLine),
      typeof(BasePoly)
    };

    #region ctor

    public ToolTrimLines(Document doc, BFoil foil, BaseObject sourceObject)
      : base(doc, foil, null, null, ExclusiveMode.Commanded)
    {
      restrictToWorkingPlane = false;
      restrictToStartViewMap = true;

      // All geometry is compared in this view manager's coordinates, so a start view that is not
      // 2D is rejected.
      clipViewMan = startViewMap.ViewMan as ViewMan2D;
      if (clipViewMan == null)
      {
        throw new BaseNotSupportedException("The trim lines tool only supports 2D-views.");
      }

      if (sourceObject != null)
      {
        clipObject = sourceObject;
        UpdateToolForClipObject();
      }
    }

    #endregion ctor

    #region methods

    #region Tool

    public override void OnActivate()
    {
      base.OnActivate();

      startViewMap = Application.ActiveViewMap;
      currentViewMap = startViewMap;

      // The view manager follows the start view map re-read from the active view on activation.
      clipViewMan = startViewMap.ViewMan as ViewMan2D;

      // Init display
      UpdateAllViews(ViewUpdateReason.ViewSettings);
    }

    public override void OnDataReceived(Result result)
    {
      // A new target from the tool's resultingObject replaces the current one and installs a fresh
      // trim cursor.
      BaseObject obj = resultingObject as BaseObject;
      if (obj != null)
      {
        clipObject = obj;
        UpdateToolForClipObject();
        UpdateAllViews(ViewUpdateReason.ViewSettings);
      }

      base.OnDataReceived(result);
    }

    #endregion Tool

    #region BaseTool

    protected override Result TransferPoint(Vector3 point)
    {
      // Needed to keep the current point updated
      UpdateAllViews(ViewUpdateReason.Settings);

      currentPoint = point;

      var trimLinesCursor = cursor as CursorTrimLines;
      if (trimLinesCursor == null)
      {
        // Without the trim cursor there is no cutting edge or preview, so the tool ends.
        return Result.DataReceivedAbortCurrActionAndFinish;
      }

      if (state == 0) //0: Clipping line selection
      {
        if (trimLinesCursor.ClipLine != null)
        {
          // The snapped edge is copied so the stored cutting edge does not depend on the cursor's
          // own line object; the cursor then shows the copy.
          clipLine = new Line2(trimLinesCursor.ClipLine);
          trimLinesCursor.ClipLine = clipLine;

          // The click side is recorded before recalculating, because RecalculateResultingObject
          // picks the part to remove by it.
          cursorOnLeftSideOfClipLine = clipLine.OnLeftSide(new Vector2(clipViewMan.WCtoViewManC(currentPoint)));

          RecalculateResultingObject();

          // Clipping needs a second click to choose the side. An extension needs no side choice
          // and is applied at once. NoIntersection falls through and keeps waiting in state 0.
          if (resultingTrimResultState == TrimResultState.Clipping ||
              resultingTrimResultState == TrimResultState.ClipAndExtend)
          {
            state++;
            return Result.ContinueInput;
          }
          else if (resultingTrimResultState == TrimResultState.Extension)
          {
            FinishTool();
            return Result.DataReceivedAbortCurrActionAndFinish;
          }
          else if (resultingTrimResultState == TrimResultState.NothingToDo)
          {
            return Result.DataReceivedAbortCurrActionAndFinish;
          }
        }
      }
      else if (state == 1) //1: extension line selection
      {
        // The second click applies the trim using the side last recorded by ModifyCursorOnReplace.
        if (resultingTrimResultState == TrimResultState.Clipping ||
            resultingTrimResultState == TrimResultState.ClipAndExtend)
        {
          FinishTool();
          return Result.DataReceivedAbortCurrActionAndFinish;
        }
      }

      return Result.ContinueInput;
    }

    public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
    {
      // Only the view the tool is working in drives the preview.
      if (viewMap != currentViewMap)
      {
        return;
      }

      var viewMap2D = viewMap as ViewMap2D;
      if (viewMap2D == null)
      {
        return;
      }

      var trimLinesCursor = cursor as CursorTrimLines;
      if (trimLinesCursor == null)
      {
        return;
      }

      if (state == 0) //Clipping line selection
      {
        // Only a snap onto a line can serve as cutting edge (a line snap that a dynamic reference line moved along
        // its line is reported as an intersection and keeps the line); any other snap clears the preview edge.
        if (snapInfo != null && snapInfo.Count > 0 && (snapInfo[0].Type == SnapData.SnapType.Curve || snapInfo[0].Type == SnapData.SnapType.Line
            || (snapInfo[0].Type == SnapData.SnapType.Intersection && snapInfo[0].SnapLine != null)))
        {
          trimLinesCursor.ClipLine = snapInfo[0].SnapLine;
        }
        else
        {
          trimLinesCursor.ClipLine = null;
        }
      }

      // After the first click, the preview is rebuilt only when the cursor crosses the cutting
      // edge, for example from its left to its right side; otherwise the last result stays.
      if (clipLine != null)
      {
        bool oldOnLeftSide = cursorOnLeftSideOfClipLine;
        cursorOnLeftSideOfClipLine = clipLine.OnLeftSide(new Vector2(clipViewMan.WCtoViewManC(currentPoint)));

        if (cursorOnLeftSideOfClipLine != oldOnLeftSide)
        {
          RecalculateResultingObject();
        }
      }
    }

    public override void SetStatusbarText()
    {
      // State 0 asks for the cutting edge; state 1 or higher asks for the side to trim.
      if (state == 0)
      {
        Application.StatusbarText = ResourceHelper.GetString("strToolTrimStep1");
      }
      else if (state >= 1)
      {
        Application.StatusbarText = ResourceHelper.GetString("strToolTrimStep2");
      }
      else
      {
        Application.StatusbarText = string.Empty;
      }
    }

    #endregion BaseTool

    /// <summary>
    /// Adapts the tool cusor to the clip object.
    /// </summary>
    private void UpdateToolForClipObject()
    {
      // Exact type match: subclasses of BaseLine or BasePoly are rejected with an exception.
      Type objType = clipObject.GetType();
      bool found = false;
      foreach (Type type in SupportedObjectTypes)
      {
        if (objType == type)
        {
          found = true;
          break;
        }
      }

      if (!found)
      {
        throw new BaseNotSupportedException("Selected object is not supported by the trim tool.");
      }

      // A fresh cursor starts with no cutting edge and empty preview lists.
      cursor = new CursorTrimLines(this);
    }

    private void RecalculateResultingObject()
    {
      if (clipLine == null)
      {
        return;
      }

      var trimLinesCursor = cursor as CursorTrimLines;
      if (trimLinesCursor == null)
      {
        return;
      }

      // The previous preview and hits are discarded, so each call describes only the current
      // cursor side.
      trimLinesCursor.SegmentsToAdd.Clear();
      trimLinesCursor.SegmentsToDel.Clear();

      intersectionResults.Clear();

      BaseLine line = clipObject as BaseLine;
      if (line != null)
      {
        Line2 lineToClip = new Line2(new Vector2(clipViewMan.WCtoViewManC(line.StartPoint)),
                                     new Vector2(clipViewMan.WCtoViewManC(line.EndPoint)));
        // LambdaA places the hit along the target line, 0 at p1 and 1 at p2; values outside 0 to 1
        // lie beyond its ends.
        IntersectionResult intersectionResult = lineToClip.Intersection(clipLine);
        intersectionResults.Add(intersectionResult);

        if (!intersectionResult.IsIntersecting)
        {
          resultingTrimResultState = TrimResultState.NoIntersection;
        }
        else
        {
          // A hit that coincides with an endpoint means the line already ends on the cutting edge.
          // Nothing changes and no preview segments are made.
          if ((Util.NearEqual(intersectionResult.LambdaA, 0) && lineToClip.p1.NearEqual(intersectionResult.Intersection2)) ||
              (Util.NearEqual(intersectionResult.LambdaA, 1) && lineToClip.p2.NearEqual(intersectionResult.Intersection2)))
          {
            resultingTrimResultState = TrimResultState.NothingToDo;
            return;
          }
          else if (intersectionResult.LambdaA < 0 || intersectionResult.LambdaA > 1)
          {
            // For example, a LambdaA of -0.5 puts the hit half a line length before p1.
            resultingTrimResultState = TrimResultState.Extension;
          }
          else
          {
            resultingTrimResultState = TrimResultState.Clipping;
          }
        }

        if (resultingTrimResultState == TrimResultState.Clipping)
        {
          // inside is the side of p1. When it matches the cursor side, the p1 part is previewed as
          // removed, otherwise the p2 part; FinishTool applies the same test to choose StartPoint
          // or EndPoint.
          bool inside = clipLine.OnLeftSide(lineToClip.p1);
          Line2 segmentToKeep;

          if ((inside && cursorOnLeftSideOfClipLine) || (!inside && !cursorOnLeftSideOfClipLine))
          {
            segmentToKeep = new Line2(lineToClip.p1, intersectionResult.Intersection2);
          }
          else
          {
            segmentToKeep = new Line2(intersectionResult.Intersection2, lineToClip.p2);
          }

          // Added to the delete preview: it is the part between the chosen endpoint and the hit.
          trimLinesCursor.SegmentsToDel.Add(segmentToKeep);
        }
        else if (resultingTrimResultState == TrimResultState.Extension)
        {
          Line2 segmentToAdd;
          // A LambdaA below 0 extends from the hit to p1; above 1, from p2 to the hit.
          if (intersectionResult.LambdaA < 0)
          {
            segmentToAdd = new Line2(intersectionResult.Intersection2, lineToClip.p1);
          }
          else
          {
            segmentToAdd = new Line2(lineToClip.p2, intersectionResult.Intersection2);
          }

          trimLinesCursor.SegmentsToAdd.Add(segmentToAdd);
        }
      }

      BasePoly poly = clipObject as BasePoly;
      if (poly != null)
      {
        // The polyline is projected into view-manager coordinates along the Z axis.
        Poly2 polyToClip = new Poly2(clipViewMan.WCtoViewManC(poly.Polygon), Util.AxisType.Z);

        // Check whether the poly is completely on the same side
        bool fullyOnSameSide = true;

        // First point is a dummy step in this iteration
        bool inside = clipLine.OnLeftSide(polyToClip.Points[0]);
        // Stops at the first point on the other side; a polyline with a single point counts as
        // fully on one side.
        for (int i = 1; i < polyToClip.Points.Count; i++)
        {
          if (clipLine.OnLeftSide(polyToClip.Points[i]) != inside)
          {
            fullyOnSameSide = false;
            break;
          }
        }
        // Forcing the cursor side opposite to the polyline makes the open ends take the extension
        // branches below and keeps whole edges out of the delete preview, wherever the mouse is.
        if (fullyOnSameSide)
        {
          // The poly is fully on one side, so the side of mouse changes the extend or clip directions
          cursorOnLeftSideOfClipLine = !inside;
        }

        Line2List lines = polyToClip.GetEdges();

        for (int i = 0; i < lines.Count; i++)
        {
          Line2 edge = lines[i];
          // An edge parallel to the cutting edge has no hit (its lambda stays 0): like an edge that
          // does not reach the cutting edge, it is removed on the cursor's side.
          IntersectionResult intersectionResult = edge.Intersection(clipLine);

          // For an open polyline whose first edge meets the cutting edge before its start, an
          // extension from the hit to p1 is added when p1 lies opposite the cursor side. Otherwise
          // the whole first edge is previewed as removed.
          if (!polyToClip.Closed && i == 0 && intersectionResult.LambdaA < 0)
          {
            Line2 segToAdd = new Line2(intersectionResult.Intersection2, edge.p1);

            bool inside2 = clipLine.OnLeftSide(edge.p1);

            if ((inside2 && !cursorOnLeftSideOfClipLine) || (!inside2 && cursorOnLeftSideOfClipLine))
            {
              trimLinesCursor.SegmentsToAdd.Add(segToAdd);
              intersectionResults.Add(intersectionResult);
            }
            else
            {
              trimLinesCursor.SegmentsToDel.Add(edge);
            }
          }
          else if (!polyToClip.Closed && i == lines.Count - 1 && intersectionResult.LambdaA > 1)
          {
            // Mirror case for the last edge of an open polyline, extended from p2 to a hit beyond
            // its end.
            Line2 segToAdd = new Line2(edge.p2, intersectionResult.Intersection2);

            bool inside2 = clipLine.OnLeftSide(edge.p2);

            if ((inside2 && !cursorOnLeftSideOfClipLine) || (!inside2 && cursorOnLeftSideOfClipLine))
            {
              trimLinesCursor.SegmentsToAdd.Add(segToAdd);
              intersectionResults.Add(intersectionResult);
            }
            else
            {
              trimLinesCursor.SegmentsToDel.Add(edge);
            }
          }
          else if (intersectionResult.LambdaA > 0 && intersectionResult.LambdaA < 1)
          {
            // An edge crossed within its length is split at the hit; the half whose start lies on
            // the cursor side is previewed as removed.
            Line2 segToDelFront = new Line2(edge.p1, intersectionResult.Intersection2);
            Line2 segToDelBack = new Line2(intersectionResult.Intersection2, edge.p2);

            bool inside2 = clipLine.OnLeftSide(segToDelFront.p1);

            if ((inside2 && cursorOnLeftSideOfClipLine) || (!inside2 && !cursorOnLeftSideOfClipLine))
            {
              trimLinesCursor.SegmentsToDel.Add(segToDelFront);
            }
            else
            {
              trimLinesCursor.SegmentsToDel.Add(segToDelBack);
            }

            intersectionResults.Add(intersectionResult);
          }
          else
          {
            // Edges that do not cross, including parallel ones, are removed whole when their start
            // lies on the cursor side.
            bool inside3 = clipLine.OnLeftSide(edge.p1);
            if ((inside3 && cursorOnLeftSideOfClipLine) || (!inside3 && !cursorOnLeftSideOfClipLine))
            {
              trimLinesCursor.SegmentsToDel.Add(edge);
            }
          }
        }

        // No recorded hit, or nothing to add or remove, means the cutting edge does not affect the
        // polyline.
        if (intersectionResults.Count == 0 || (trimLinesCursor.SegmentsToAdd.Count == 0 && trimLinesCursor.SegmentsToDel.Count == 0))
        {
          resultingTrimResultState = TrimResultState.NoIntersection;
          return;
        }

        // Because && binds before ||, this matches either two hits at lambda 0 and 1 or one hit at
        // 0 or 1, each within tolerance: the cutting edge only touches edge ends.
        if (intersectionResults.Count == 2 &&
            Util.NearZero(intersectionResults[0].LambdaA) &&
            Util.NearEqual(intersectionResults[1].LambdaA, 1) ||
            intersectionResults.Count == 1 &&
            (Util.NearZero(intersectionResults[0].LambdaA) ||
             Util.NearEqual(intersectionResults[0].LambdaA, 1)))
        {
          resultingTrimResultState = TrimResultState.NothingToDo;
          return;
        }
        else if (trimLinesCursor.SegmentsToAdd.Count > 0 && trimLinesCursor.SegmentsToDel.Count == 0)
        {
          // Only additions give an extension, only removals a clipping, and both together
          // ClipAndExtend.
          resultingTrimResultState = TrimResultState.Extension;
          return;
        }
        else if (trimLinesCursor.SegmentsToAdd.Count == 0 && trimLinesCursor.SegmentsToDel.Count > 0)
        {
          resultingTrimResultState = TrimResultState.Clipping;
          return;
        }
        else
        {
          resultingTrimResultState = TrimResultState.ClipAndExtend;
        }
      }
    }

    private void FinishTool()
    {
      // Nothing recorded by the last recalculation means there is nothing to apply.
      if (intersectionResults.Count == 0)
      {
        return;
      }

      // Preview objects and highlighting are switched off while the document is edited.
      bool viewsDisabled = document.DisableAllViewMans(ViewManEnableToggleFlags.ToolPreviewObjects |
                                              ViewManEnableToggleFlags.Highlighting);

      try
      {
        BaseLine line = clipObject as BaseLine;
        if (line != null && intersectionResults.Count >= 1)
        {
          Line2 lineToClip = new Line2(new Vector2(clipViewMan.WCtoViewManC(line.StartPoint)),
                                       new Vector2(clipViewMan.WCtoViewManC(line.EndPoint)));

          // The line is recorded in the undo entry before its points change, so one undo restores
          // it.
          document.DocUndoManager.OpenEntry(UndoManager.UndoType.ObjectRedim,
            ResourceHelper.GetString("strToolTrimLinesUndo"));

          document.DocUndoManager.AddElement(line);

          // The line is taken out of the views while its points are edited and put back
          // afterwards.
          document.ViewManRemove(line, false);

          IntersectionResult intersectionResult = intersectionResults[0];
          // Only the first recorded hit is used for a line, mapped back to world coordinates.
          Vector3 interception3d = clipViewMan.ViewManCtoWC(new Vector3(intersectionResult.Intersection2));

          // The line branch of RecalculateResultingObject never yields ClipAndExtend, so only
          // these two outcomes move a point.
          if (resultingTrimResultState == TrimResultState.Clipping)
          {
            bool inside = clipLine.OnLeftSide(lineToClip.p1);
            if ((inside && cursorOnLeftSideOfClipLine) || (!inside && !cursorOnLeftSideOfClipLine))
            {
              // Moving StartPoint to the hit drops the p1 part, which matches the delete preview.
              line.StartPoint.CopyValuesFrom(interception3d);
            }
            else
            {
              line.EndPoint.CopyValuesFrom(interception3d);
            }
          }
          else if (resultingTrimResultState == TrimResultState.Extension)
          {
            if (intersectionResult.LambdaA < 0)
            {
              line.StartPoint.CopyValuesFrom(interception3d);
            }
            else
            {
              line.EndPoint.CopyValuesFrom(interception3d);
            }
          }

          document.ViewManInsert(line, false);

          document.DocUndoManager.CloseEntry();
        }

        BasePoly poly = clipObject as BasePoly;
        if (poly != null)
        {
          // Edges are reclassified with the same tests as the preview, but this list collects the
          // parts that are kept.
          Poly2 polyToClip = new Poly2(clipViewMan.WCtoViewManC(poly.Polygon), Util.AxisType.Z);

          Line2List newLinesWhileTrimming = new Line2List();
          Line2List lines = polyToClip.GetEdges();
          for (int i = 0; i < lines.Count; i++)
          {
            Line2 edge = lines[i];
            IntersectionResult intersectionResult = edge.Intersection(clipLine);

            // (an edge parallel to the cutting edge goes by its side, as in the preview)
            if (!polyToClip.Closed && i == 0 && intersectionResult.LambdaA < 0)
            {
              // The kept line runs from the hit over the whole first edge to p2, so the extension
              // replaces the first edge. If the test fails, the edge is dropped.
              Line2 lineAdded = new Line2(intersectionResult.Intersection2, edge.p2);

              bool inside2 = clipLine.OnLeftSide(edge.p1);
              if ((inside2 && !cursorOnLeftSideOfClipLine) || (!inside2 && cursorOnLeftSideOfClipLine))
              {
                newLinesWhileTrimming.Add(lineAdded);
              }
            }
            else if (!polyToClip.Closed && i == lines.Count - 1 && intersectionResult.LambdaA > 1)
            {
              // Mirror case: the last edge is kept from p1 through to the hit beyond p2.
              Line2 lineAdded = new Line2(edge.p1, intersectionResult.Intersection2);

              bool inside2 = clipLine.OnLeftSide(edge.p2);
              if ((inside2 && !cursorOnLeftSideOfClipLine) || (!inside2 && cursorOnLeftSideOfClipLine))
              {
                newLinesWhileTrimming.Add(lineAdded);
              }
            }
            else if (intersectionResult.LambdaA > 0 && intersectionResult.LambdaA < 1)
            {
              Line2 segToDelFront = new Line2(edge.p1, intersectionResult.Intersection2);
              Line2 segToDelBack = new Line2(intersectionResult.Intersection2, edge.p2);

              bool inside2 = clipLine.OnLeftSide(segToDelFront.p1);
              if ((inside2 && cursorOnLeftSideOfClipLine) || (!inside2 && !cursorOnLeftSideOfClipLine))
              {
                // Keeps the half opposite to the one the preview shows as removed.
                newLinesWhileTrimming.Add(segToDelBack);
              }
              else
              {
                newLinesWhileTrimming.Add(segToDelFront);
              }
            }
            else
            {
              bool inside3 = clipLine.OnLeftSide(edge.p1);
              // Whole edges are kept when their start lies opposite the cursor side, the
              // complement of the preview's removal test.
              if ((inside3 && !cursorOnLeftSideOfClipLine) || (!inside3 && cursorOnLeftSideOfClipLine))
              {
                newLinesWhileTrimming.Add(edge);
              }
            }
          }

          // The kept pieces are joined into polylines with the original's closedness and winding;
          // a cut can yield several.
          Poly2List newPolysWhileTrimming = newLinesWhileTrimming.CreatePolygons(polyToClip.Closed, polyToClip.Winding);

          string undoTitle = ResourceHelper.GetString("strToolTrimLinesUndo");
          string stepText = ResourceHelper.GetString("strToolStep");
          // When several polylines result, the two undo entries are labelled as steps 1/2 and 2/2.
          string undoText = newPolysWhileTrimming.Count > 1 ?
            string.Format("{0} ({1} 1/2)", undoTitle, stepText) : undoTitle;

          document.DocUndoManager.OpenEntry(UndoManager.UndoType.ObjectRedim, undoText);

          document.DocUndoManager.AddElement(poly);
          document.ViewManRemove(poly, false);
          // The first polyline replaces the original's geometry in place under the first undo
          // entry.
          poly.Polygon.CopyValuesFrom(clipViewMan.ViewManCtoWC(new Torvolio.CyMath.Geo3D.Poly3(newPolysWhileTrimming[0])));
          document.ViewManInsert(poly, false);

          document.DocUndoManager.CloseEntry();

          if (newPolysWhileTrimming.Count > 1)
          {
            document.DocUndoManager.OpenEntry(UndoManager.UndoType.ObjectCreation,
              string.Format("{0} ({1} 2/2)", undoTitle, stepText));
            for (int i = 1; i < newPolysWhileTrimming.Count; i++)
            {
              // Each further piece becomes a clone of the original with its own geometry, inserted
              // into the tool's foil under the second entry.
              BasePoly bp =
                (BasePoly)poly.Clone();
              bp.Polygon.CopyValuesFrom(clipViewMan.ViewManCtoWC(new Torvolio.CyMath.Geo3D.Poly3(newPolysWhileTrimming[i])));

              document.Insert(bp, this.foil, Document.UndoMode.AddToInternalEntry);
            }
            document.DocUndoManager.CloseEntry();
          }
        }
      }
      finally
      {
        // Views are re-enabled even if an edit throws, but only when this call disabled them.
        if (viewsDisabled)
        {
          document.EnableAllViewMans(true);
        }
      }
    }

    #endregion methods
  }
}
