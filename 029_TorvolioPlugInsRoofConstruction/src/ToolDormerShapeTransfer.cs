/*
 * Places a copy of an existing dormer at a picked roof point and, for a move, removes the original
 * afterwards. The constructor sorts the given properties into shape, wall and layout lists. Both
 * the live preview in CreateTheCursor and the final placement in TransferPoint use those lists to
 * build the new dormer. Both paths convert the picked point into the reference edge's local frame,
 * then call AdjustSectionHeights to shift the new sections toward the old first crease heights.
 * After the user confirms the modal dialog, TransferPoint inserts the dormer into its roof
 * section, carries over roof surfaces and windows from the old dormer, and inserts the result into
 * the document.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.RoofConstruction
{
    /// <summary>
    /// Setzt eine Kopie einer bestehenden Gaube samt ihren Fenstern ab; beim Verschieben wird die bestehende Gaube entfernt.
    /// </summary>
    internal class ToolDormerShapeTransfer : ToolDormerShapeOnePoint
    {
        /// <summary>
        /// When true, the old dormer is removed from the document once the copy has been inserted.
        /// </summary>
        private readonly bool isMoveAction;

        /// <summary>
        /// Source of the heights, roof surfaces and windows carried over; its first three children
        /// are cast to roof sections, and three roof sections are read from its roof properties.
        /// </summary>
        private readonly BaseDormerShape oldDormer;

        /// <summary>
        /// Last DormerShapeProperties found in the constructor's list; it stays null if the list
        /// holds none.
        /// </summary>
        private readonly DormerShapeProperties dormerShapeProps;

        private readonly BasePropertiesCollList copiedWallProps = new BasePropertiesCollList(null, 3);

        private readonly BasePropertiesCollList copiedLayoutProps = new BasePropertiesCollList(null, 3);

        public ToolDormerShapeTransfer(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode, eDormerTypes dormerType, BasePropertiesCollList properties, BaseDormerShape baseOldDormer, bool isMoveAction = false) : base(doc, foil, undoText, cursor, exclusiveMode, dormerType)
        {
            this.isMoveAction = isMoveAction;
            oldDormer = baseOldDormer;
            // Each property is tested against all three types, so an object matching more than one
            // lands in every matching place.
            foreach (BaseProperties property in properties)
            {
                if (property is DormerShapeProperties dormerShapeProperties)
                {
                    dormerShapeProps = dormerShapeProperties;
                }
                if (property is BaseWallProperties baseWallProperties)
                {
                    copiedWallProps.Add(baseWallProperties);
                }
                if (property is BaseLayoutProperties baseLayoutProperties)
                {
                    copiedLayoutProps.Add(baseLayoutProperties);
                }
            }
        }

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            try
            {
                Line3 referenceEdge = mCurrentSection.ReferenceEdge;
                Vector3 direction = referenceEdge.p2 - referenceEdge.p1;
                // Same local-frame conversion as in CreateTheCursor: origin at the reference
                // edge's start, rotated by the edge's plan angle.
                Matrix34 matrix = Matrix34.Translation(0.0 - referenceEdge.p1.x, 0.0 - referenceEdge.p1.y, 0.0 - referenceEdge.p1.z) * Matrix34.RotationZ(Util.Atan2(direction.y, direction.x));
                Vector2 vector = matrix.MultPointUV(point.x, point.y, 0.0);
                DormerProps.ParentSection = mCurrentSection;
                DormerProps.LocalPosition = vector;
                // The copied shape properties get the position too, since they, not DormerProps,
                // go into the list handed to NewDormer.
                dormerShapeProps.ParentSection = mCurrentSection;
                dormerShapeProps.LocalPosition = vector;
                BasePropertiesCollList basePropertiesCollList = new BasePropertiesCollList();
                basePropertiesCollList.Add(dormerShapeProps);
                basePropertiesCollList.AddRange(copiedWallProps);
                basePropertiesCollList.AddRange(copiedLayoutProps);
                Torvolio.CaltaRa.Elements.BaseDormer baseDormer = NewDormer(vector, mCurrentSection, basePropertiesCollList, cursorring: false);
                if (baseDormer != null)
                {
                    // Heights are adjusted before the dialog, so the user sees and edits the
                    // shifted sections.
                    AdjustSectionHeights(baseDormer);
                    CyTreeDialog curDlg = new CyTreeDialog(DialogCreateFlags.Modal | DialogCreateFlags.ShowTree);
                    if (curDlg.ShowDialog(base.CurrentViewMap.View as Form, baseDormer) == DialogResult.OK)
                    {
                        bool viewMansDisabled = document.DisableAllViewMans(Torvolio.CyCore.ViewMan.DefaultViewManUpdateFlags);
                        bool clippingDisabled = Torvolio.CaltaRa.AECManager.DisableClipping();
                        try
                        {
                            Torvolio.CaltaRa.Elements.AECElement sectionElement = baseDormer.GetSectionElement(mCurrentSection);
                            if (sectionElement != null)
                            {
                                Torvolio.CaltaRa.Elements.AECElement aECElement = baseDormer.Parent as Torvolio.CaltaRa.Elements.AECElement;
                                // A dormer already placed under a different element is detached
                                // from it first, so it ends up only under its section element.
                                if (aECElement != null && sectionElement != aECElement)
                                {
                                    aECElement.RemoveChildElement(baseDormer, false);
                                }
                                baseDormer.InsertIntoRoof(sectionElement);
                                // Roof surfaces are copied for the first three sections. A section
                                // is skipped when the old one has no surface or an empty one. The
                                // new one only gets a deep clone when its first crease has no
                                // surface yet.
                                for (int i = 0; i < 3; i++)
                                {
                                    BaseRoofSection baseRoofSection = (BaseRoofSection)oldDormer.Children[i];
                                    BaseRoofSurface baseRoofSurface = ((baseRoofSection == null) ? null : baseRoofSection.Children.OfType<BaseRoofCrease>().FirstOrDefault()?.Children.OfType<BaseRoofSurface>().FirstOrDefault());
                                    if (baseRoofSurface == null || baseRoofSurface.Children.Count <= 0)
                                    {
                                        continue;
                                    }
                                    BaseRoofSection sectionUppers = (BaseRoofSection)baseDormer.Children[i];
                                    BaseRoofCrease sectionBase = sectionUppers?.Children.OfType<BaseRoofCrease>().FirstOrDefault();
                                    if (sectionBase != null)
                                    {
                                        BaseRoofSurface targetRoofSurface = sectionBase.Children.OfType<BaseRoofSurface>().FirstOrDefault();
                                        if (targetRoofSurface == null)
                                        {
                                            targetRoofSurface = baseRoofSurface.CloneWithChildren(null, true, null, false) as BaseRoofSurface;
                                            if (targetRoofSurface != null)
                                            {
                                                sectionBase.AddChildElement(targetRoofSurface, false);
                                            }
                                        }
                                    }
                                }
                                int wallIndex = 0;
                                // Walls are paired by position, the n-th old wall with the n-th
                                // new wall; an old dormer with more walls runs past this list, and
                                // the exception ends in the catch with CANCEL.
                                List<BaseWall> list = baseDormer.Children.OfType<BaseWall>().ToList();
                                foreach (BaseWall oldWall in oldDormer.Children.OfType<BaseWall>().ToList())
                                {
                                    foreach (Torvolio.CaltaRa.Elements.BaseWindowConstruction oldWindow in oldWall.Children.OfType<BaseWindowConstruction>())
                                    {
                                        Torvolio.CaltaRa.Elements.BaseWindowConstruction baseWindowConstruction = oldWindow.Clone() as Torvolio.CaltaRa.Elements.BaseWindowConstruction;
                                        if (baseWindowConstruction == null)
                                        {
                                            continue;
                                        }
                                        // The clone is detached from its old insertion parent
                                        // before it is moved onto the new wall.
                                        baseWindowConstruction.SetInsertionParent(null);
                                        // Windows whose plan origin lies off the old wall's center
                                        // line segment are not carried over.
                                        if (!new Line2(oldWall.CenterLine).OnLineSegment(new Vector2(oldWindow.Transformation.Matrix.Origin)))
                                        {
                                            continue;
                                        }
                                        // The distance from the old center line's start is kept: a
                                        // window 1.2 from the start of its old wall is placed 1.2
                                        // along the new wall's center line.
                                        double distanceTo = new Line2(oldWall.CenterLine).p1.GetDistanceTo(new Vector2(oldWindow.Transformation.Matrix.Origin));
                                        Vector3 windowPoint = list[wallIndex].CenterLine.CreateCollinearPoint(distanceTo);
                                        // Height is corrected by the gap between the second
                                        // section's first crease heights, old minus new; with old
                                        // 2.5 and new 2.3 the gap is 0.2, so a window at z 3.0 is
                                        // set to 2.8.
                                        double heightDifference = oldDormer.RoofProps.RoofSections[1].RoofCreases[0].Height - baseDormer.RoofProps.RoofSections[1].RoofCreases[0].Height;
                                        windowPoint.z = oldWindow.Transformation.Matrix.Origin.z - heightDifference;
                                        // The reset drops the old placement, so only the new
                                        // rotation (90 degrees minus the new inside side's angle)
                                        // and the new point apply.
                                        baseWindowConstruction.Transformation.Reset();
                                        baseWindowConstruction.Transformation.RotateZ(Util.DegreesToRadians(90.0) - list[wallIndex].WallSides[WallSideType.InSide].Direction.Angle);
                                        baseWindowConstruction.Transformation.MoveTo(windowPoint);
                                        // The reference normal is taken from the new wall's right
                                        // side.
                                        baseWindowConstruction.RefNormal.CopyValuesFrom(list[wallIndex].WallSides[WallSideType.Right].GetNormal());
                                        WindowRepresentationProperties windowRepresentationProps = baseWindowConstruction.WindowRepresentationProps;
                                        BSillText bSillText = oldWindow.FindSillText();
                                        // A sill text is recreated only when the old window had
                                        // one and the copy's representation properties show sill
                                        // text; its text properties are copied.
                                        if (bSillText != null && windowRepresentationProps != null && windowRepresentationProps.ShowSillText)
                                        {
                                            TextProperties props = new TextProperties(bSillText.TextProps);
                                            new BSillText(document, baseWindowConstruction, currentViewMap.View, props);
                                        }
                                        list[wallIndex].AddChildElement(baseWindowConstruction, false);
                                    }
                                    wallIndex++;
                                }
                                // The new dormer is inserted before the old one is removed, both
                                // while view managers and clipping are still suspended.
                                base.Document.Insert(baseDormer, foil, undoText);
                                if (isMoveAction)
                                {
                                    base.Document.Remove(oldDormer);
                                }
                                CreateSufaceBuffer();
                            }
                        }
                        finally
                        {
                            if (clippingDisabled)
                            {
                                Torvolio.CaltaRa.AECManager.EnableClipping();
                            }
                            Torvolio.CaltaRa.AECManager.UpdateClipping(document);
                            if (viewMansDisabled)
                            {
                                document.EnableAllViewMans(immediateUpdate: true);
                            }
                        }
                    }
                    else
                    {
                        // A dialog cancel disposes the copy, leaves the old dormer in place and
                        // still returns SUCCESS.
                        baseDormer.Dispose();
                    }
                    return Tool.Result.SUCCESS;
                }
                return Tool.Result.FAILURE;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return Tool.Result.CANCEL;
            }
        }

        /// <summary>
        /// Builds a temporary dormer at the picked section and returns its dormer-generated roof
        /// polygons, raised to story level, as the cursor outline.
        /// </summary>
        protected override Poly3List CreateTheCursor(RoofSection pickedSection, Vector3 interPt)
        {
            Poly3List polys = new Poly3List();
            Line3 referenceEdge = pickedSection.ReferenceEdge;
            Vector3 direction = referenceEdge.p2 - referenceEdge.p1;
            Matrix34 matrix = Matrix34.Translation(0.0 - referenceEdge.p1.x, 0.0 - referenceEdge.p1.y, 0.0 - referenceEdge.p1.z) * Matrix34.RotationZ(Util.Atan2(direction.y, direction.x));
            Vector2 vector = matrix.MultPointUV(interPt.x, interPt.y, 0.0);
            DormerProps.ParentSection = pickedSection;
            DormerProps.LocalPosition = vector;
            // Here dormerShapeProps is tied to mCurrentSection, while DormerProps gets the picked
            // section.
            dormerShapeProps.ParentSection = mCurrentSection;
            dormerShapeProps.LocalPosition = vector;
            BasePropertiesCollList basePropertiesCollList = new BasePropertiesCollList();
            basePropertiesCollList.Add(dormerShapeProps);
            basePropertiesCollList.AddRange(copiedWallProps);
            basePropertiesCollList.AddRange(copiedLayoutProps);
            // Eyebrow, trapezoidal and hip dormers give no cursor preview on a section with more than one crease, and
            // a null result is returned.
            if (pickedSection.RoofCreases.Count > 1 && (DormerProps.Typ == eDormerTypes.A || DormerProps.Typ == eDormerTypes.B || DormerProps.Typ == eDormerTypes.Z))
            {
                return null;
            }
            // The dormer built here is only measured for the outline; this method does not insert
            // it into the document.
            Torvolio.CaltaRa.Elements.BaseDormer baseDormer = NewDormer(vector, pickedSection, basePropertiesCollList, cursorring: true);
            AdjustSectionHeights(baseDormer);
            CyRoofStyle cyRoofStyle = new CyRoofStyle();
            // The dormer's temporary parent roof, if any, is copied into a fresh roof style that
            // is computed on its own.
            baseDormer.ParentRoofTemporary?.CopyValuesTo(cyRoofStyle);
            // Without a story for the foil the level stays 0; with a story level of 3.0, a roof
            // point at z 2.0 is drawn at 5.0.
            double level = 0.0;
            BStory storyFromFoil = Torvolio.CaltaRa.AECManager.GetStoryFromFoil(base.Document, foil);
            if (storyFromFoil != null)
            {
                level = storyFromFoil.Level;
            }
            if (cyRoofStyle.ComputeRoof())
            {
                foreach (CyRoofSurface item in cyRoofStyle.GetRoofPolygons())
                {
                    // Only surfaces coming from the dormer are drawn; the rest of the parent roof
                    // is left out.
                    if (!item.IsFromDormer)
                    {
                        continue;
                    }
                    Poly3 poly = new Poly3();
                    foreach (Vector3 point in item.Points)
                    {
                        poly.Points.Add(new Vector3(point.x, point.y, point.z + level));
                    }
                    polys.Add(poly);
                }
                return polys;
            }
            // If the roof cannot be computed, an empty list is returned, unlike the null returned
            // above for multi-crease sections.
            return polys;
        }

        /// <summary>
        /// For each of the three sections the new dormer is shifted by the gap between its first
        /// crease height and the old one's, and the collar beam height gets the same amount: a
        /// lower section moves up, a higher one down, so its first crease takes the old height.
        /// </summary>
        private void AdjustSectionHeights(Torvolio.CaltaRa.Elements.BaseDormer baseDormer)
        {
            // Reads three roof sections from each dormer, each with at least one crease.
            for (int i = 0; i < 3; i++)
            {
                // Equal heights run neither branch. Both branches compute old minus new, positive
                // here and negative below; with new 2.3 and old 2.5 the section moves up 0.2 and
                // the collar beam height grows by 0.2.
                if (baseDormer.RoofProps.RoofSections[i].RoofCreases[0].Height < oldDormer.RoofProps.RoofSections[i].RoofCreases[0].Height)
                {
                    double value = oldDormer.RoofProps.RoofSections[i].RoofCreases[0].Height - baseDormer.RoofProps.RoofSections[i].RoofCreases[0].Height;
                    baseDormer.RoofProps.RoofSections[i].MoveZ(value);
                    baseDormer.RoofProps.RoofSections[i].RoofCreases[0].CollarBeamHeightBE += value;
                }
                // With new 2.7 and old 2.5 the value is -0.2, so the section moves down and the
                // collar beam height drops by 0.2.
                if (baseDormer.RoofProps.RoofSections[i].RoofCreases[0].Height > oldDormer.RoofProps.RoofSections[i].RoofCreases[0].Height)
                {
                    double value2 = oldDormer.RoofProps.RoofSections[i].RoofCreases[0].Height - baseDormer.RoofProps.RoofSections[i].RoofCreases[0].Height;
                    baseDormer.RoofProps.RoofSections[i].MoveZ(value2);
                    baseDormer.RoofProps.RoofSections[i].RoofCreases[0].CollarBeamHeightBE += value2;
                }
            }
        }
    }
}
