/*
 * Splits the chosen wall at the clicked point projected onto its centre line. TransferPoint
 * removes the wall in one undo entry, then in a second entry inserts two clones that meet at that
 * point, and reattaches cloned children to the half holding their origin. Clicks are ignored when
 * no wall is chosen, the wall has a fixed intersection, or the point lies at an end; an already
 * open undo entry returns an error. The cursor line length and the status bar lengths come from
 * the current wall.
 */
using System;
using System.Collections.Generic;
using System.Text;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Wall;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    /// <summary>
    /// Tool to split a wall.
    /// </summary>
    public class SplitWallTool : ChooseWallTool
    {
        //Wall parameters
        double m_Line_Length;

        public SplitWallTool(Document doc, BFoil foil, string undoText)
            : base(doc, foil, undoText, ChooseWallTool.ChooseType.Wall)
        {
            exclusivityMode = ExclusiveMode.ConstraintsAndSnap;
            cursor = new SplitWallCursor(this);
        }
        protected override Result TransferPoint(Vector3 point)
        {
            if (CurrentWall == null)
                return Result.TransferPointProcessed;

            // Refuses while another undo entry is open, because the split opens two entries of its
            // own.
            if (document.DocUndoManager.CurrentEntry != null)
                return Result.TransferPointError;

            if (CurrentWall.HasFixedIntersection())
                return Result.TransferPointProcessed;

            Vector3 perPoint = CurrentWall.CenterLine.PerpendicularPoint(point);
            // Points within NearZero of either centre line end are ignored, because a split there
            // would leave a zero-length piece.
            if (Util.NearZero(CurrentWall.CenterLine.p1.GetDistanceTo(perPoint))
            || Util.NearZero(CurrentWall.CenterLine.p2.GetDistanceTo(perPoint)))
                return Result.TransferPointProcessed;

            bool oldEnableUndoMode = document.DisableAllViewMans(ViewManEnableToggleFlags.Interim);
            // Clipping is off during the split and, only if it was on, re-enabled and updated in
            // finally; errors there are logged, not thrown.
            bool clip_state = AECManager.DisableClipping();
            try
            {
                // Children are cloned before the wall is removed, and these clones are the ones
                // reattached.
                AECElementList children = new AECElementList(CurrentWall.Children.Count);
                foreach (IAECElement child in CurrentWall.Children)
                    children.Add((IAECElement)((ICloneable)child).Clone());
                #region Delete current wall
                // Removal is an enclosed entry, separate from the standard entry that inserts the
                // halves.
                document.DocUndoManager.OpenEntry(CyCore.UndoRedo.UndoManager.UndoType.Enclosed, ResourceHelper.GetString("strSplitWallUndo01"), null, false);
                CurrentWall.TransparentVisualization = false;
                document.Remove(CurrentWall, CyCore.Document.UndoMode.Undo);
                document.DocUndoManager.CloseEntry();
                #endregion
                #region Create new walls
                document.DocUndoManager.OpenEntry(CyCore.UndoRedo.UndoManager.UndoType.Standard, ResourceHelper.GetString("strSplitWallUndo02"), null, false);
                //First wall
                BaseWall newWall = (BaseWall)CurrentWall.Clone();
                // The first half keeps the original start and ends at the split point; the second
                // starts there and keeps the original end, so a wall from 0 to 6 split at 2 gives
                // 0..2 and 2..6. Each transformation is reset and moved to its new start.
                newWall.CenterLine.p2.CopyValuesFrom(perPoint);
                newWall.Transformation.Reset();
                newWall.Transformation.MoveTo(newWall.CenterLine.p1);
                //Second wall
                BaseWall lastWall = (BaseWall)CurrentWall.Clone();
                lastWall.CenterLine.p1.CopyValuesFrom(perPoint);
                lastWall.Transformation.Reset();
                lastWall.Transformation.MoveTo(lastWall.CenterLine.p1);
                document.Insert(newWall, foil, CyCore.Document.UndoMode.Undo);
                document.Insert(lastWall, foil, CyCore.Document.UndoMode.Undo);
                //Move child elements like doors and windows to new walls
                foreach (IAECElement child in children)
                {
                    AECElement childElem = child as AECElement;
                    if (childElem == null) continue;
                    // A child whose origin lies on the first half within 0.00001 goes there; every
                    // other child, including one on neither half, goes to the second.
                    if (new Line2(newWall.CenterLine).OnLineSegment(new Vector2(childElem.Transformation.Matrix.Origin), 0.00001))//point on  first wall
                        newWall.AddChildElement(childElem, false);
                    else
                        lastWall.AddChildElement(childElem, false);
                    document.Insert(childElem, foil, CyCore.Document.UndoMode.Undo);
                }
                document.DocUndoManager.CloseEntry();
                #endregion
            }
            finally
            {
                if (clip_state)
                {
                    try
                    {
                        AECManager.EnableClipping();
                        AECManager.UpdateClipping(document);
                    }
                    catch (Exception ex)
                    { Torvolio.PrilaZo.Logging.Log(this, ex); }
                }
                if (oldEnableUndoMode) document.EnableAllViewMans(true);
            }

            // Clears the chosen wall so the next hover picks again, then redraws all views.
            currentObject = null;
            CurrentWall = null;
            this.UpdateAllViews(CyCore.ViewUpdateReason.GeometryUpdate);
            return Result.TransferPointProcessed;
        }
        protected override void CreateCursorLines3D(IViewMapGeo viewMap)
        {
            base.CreateCursorLines3D(viewMap);
            FormCursor = System.Windows.Forms.Cursors.Default;
            if (CurrentWall == null)
            {
                cursor.Lines3DClear();
                return;
            }

            // Walls with a fixed intersection show the No cursor, matching TransferPoint ignoring
            // them.
            if (CurrentWall.HasFixedIntersection())
                FormCursor = System.Windows.Forms.Cursors.No;

            // The cursor reaches three wall thicknesses to each side of the centre line.
            m_Line_Length = CurrentWall.Thickness * 3;
        }
        public override void SetStatusbarText()
        {
            if (CurrentWall == null)
            {
                base.SetStatusbarText();
                return;
            }

            // Shows the point and the lengths both halves would have, measured from its projection
            // on the centre line.
            Vector3 perPoint = CurrentWall.CenterLine.PerpendicularPoint(currentPoint);
            double currentWall1Length = CurrentWall.CenterLine.p1.GetDistanceTo(perPoint),
            currentWall2Length = CurrentWall.CenterLine.p2.GetDistanceTo(perPoint);
            Torvolio.CyCore.Application.StatusbarText =
                   string.Format("{0}; x: {1,6:F2}, y: {2,6:F2}, z: {3,6:F2};  {4}1: {5,6:F2}; {6}2: {7,6:F2})",
                                 ResourceHelper.GetString("strStatusSplitWall"),
                                 Util.Round(currentPoint.x, 2),
                                 Util.Round(currentPoint.y, 2),
                                 Util.Round(currentPoint.z, 2),
                                 Torvolio.CyCore.ResourceHelper.GetString("strStatusToolLength"),
                                 Util.Round(currentWall1Length, 2),
                                 Torvolio.CyCore.ResourceHelper.GetString("strStatusToolLength"),
                                 Util.Round(currentWall2Length, 2));
        }
        #region Properties
        public double CursorLineLength { get { return m_Line_Length; } }
        #endregion
    }
}
