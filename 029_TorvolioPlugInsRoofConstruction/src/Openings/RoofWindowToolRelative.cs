/*
 * Splits roof window placement into two stages tracked by step. The first point pushes a nested
 * NestToolPointRelativeTo tool built from the crease surface, seeded with the rectangular outlines
 * of the windows already on that crease, and sets step to 1. The next point that reaches
 * TransferPoint resets step to 0 and inserts the window through the base tool. Activation resets
 * step to 0, a NewOperation result sets it to 1, and the status bar text follows step.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Roof;

namespace Torvolio.PlugIns.RoofConstruction.Openings
{
    public class RoofWindowToolRelative : RoofWindowTool
    {
        #region [Fields]

        /// <summary>
        /// A value of 0 means the roof surface is still to be chosen. A value of 1 means the next
        /// point goes to the base insertion.
        /// </summary>
        private int step;
        #endregion

        #region [Construction]

        public RoofWindowToolRelative(Document doc, BFoil foil)
            : base( doc, foil)
        {
        }
        #endregion


        #region [tool status control]

        public override void OnActivate()
        {
            this.step = 0;
            base.OnActivate();
        }

        #region [override OnDataReceived(Result)]

        public override void OnDataReceived(Result result)
        {
            // Results are compared by kind, not by value, so any result of NewOperation's kind
            // moves the tool to the second stage.
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.NewOperation))
                this.step = 1;

            base.OnDataReceived(result);
        }
        #endregion

        #endregion

        #region [tool overrides]


        protected override Result TransferPoint(Vector3 point)
        {
            if (this.step < 1)
            {
                Poly3 contour = InsertionRoofCreaseSurface;
                // Without a crease surface no nested tool is pushed, Cancel is returned and step
                // stays 0.
                if (contour != null)
                {
                    Poly3Ex polyEx = new Poly3Ex();
                    polyEx.AddContour(contour);

                    NestToolPointRelativeTo relTool = new NestToolPointRelativeTo(this, Document, Foil, "Punkt relativ zu", null, polyEx);

                    RoofCrease rc = InsertionRoofCrease;
                    if (rc != null && rc.RoofWindowList != null)
                    {
                        Matrix34 rpm = relTool.ReferencePlaneMatrix;

                        foreach (BaseOpening opening in rc.RoofWindowList)
                        {
                            // This cast throws if the crease's window list holds any other
                            // BaseOpening type.
                            BaseRoofWindow rw = (BaseRoofWindow)opening;
                            // Each window's origin is mapped into reference-plane coordinates,
                            // where its footprint is an axis-aligned rectangle with z at 0. For
                            // example, centre (2,3) with width 1.2 and height 1.4 gives corners
                            // from (1.4,2.3) to (2.6,3.7). The corners are then mapped back to
                            // world space through ReferencePlaneMatrix.
                            Vector3 circumscribingCenter = relTool.ReferencePlaneMatrixInvers.MultPoint(rw.Transformation.Matrix.Origin);
                            double dw = rw.Width / 2d;
                            double dh = rw.Height / 2d;

                            Poly3 csp = new Poly3();
                            Vector3 pl = new Vector3(circumscribingCenter.x - dw, circumscribingCenter.y - dh, 0);
                            Vector3 pr = new Vector3(circumscribingCenter.x + dw, circumscribingCenter.y - dh, 0);
                            Vector3 pro = new Vector3(circumscribingCenter.x + dw, circumscribingCenter.y + dh, 0);
                            Vector3 plo = new Vector3(circumscribingCenter.x - dw, circumscribingCenter.y + dh, 0);

                            csp.Points.Add(rpm.MultPoint(pl));
                            csp.Points.Add(rpm.MultPoint(pr));
                            csp.Points.Add(rpm.MultPoint(pro));
                            csp.Points.Add(rpm.MultPoint(plo));

                            for (int i = 0; i < csp.Points.Count; i++)
                            {
                                // The modulo closes the rectangle: with 4 corners, index 3 pairs
                                // with 0, which gives four edge lines.
                                int ip = (i + 1) % csp.Points.Count;
                                Line3 l = new Line3();
                                l.p1.CopyValuesFrom(csp.Points[i]);
                                l.p2.CopyValuesFrom(csp.Points[ip]);
                                relTool.OutsideLines.Add(l);
                            }
                        }
                    }

                    Document.ToolStack.Push(relTool, true);
                    // Step 1 sends the point that follows the nested tool to the base insertion
                    // instead of pushing another nested tool.
                    this.step = 1;

                    return Result.Ok;
                }
                else
                    return Result.Cancel;
            }
            else
            {
                this.step = 0;
                return base.TransferPoint(point);
            }
        }
        #endregion

        #region [override SetStatusbarText]

        public override void SetStatusbarText()
        {
            if (this.step < 1)
                Application.StatusbarText = "Dachfläche auswählen";
            else
                base.SetStatusbarText();
        }
        #endregion


        #region [p:Step]

        public int Step
        {
            get { return this.step; }
        }
        #endregion
    }
}
