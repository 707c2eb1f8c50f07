/*
 * Draws a 2D preview of one flat-roof wind zone side inside a WinForms control. The inner
 * View2DPreviewCrtl is created only in the Load handler. SetDrawManager must supply the element,
 * its properties and the roof side index before CreateDrawing can draw anything. CreateDrawing
 * clears the view and calls DrawObjects, which draws the zone parallelogram from the side's
 * LocalCoordSys, the roof outline, a copy of the wind zone element and the dimension lines. It
 * also draws a flag-shaped arrow, built by GetFlagPoly, at the middle of the current roof edge.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using static Torvolio.CyMath.Util;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using FenviVan.MelvaTix.DortaRo.V2D;

namespace FenviVan.MelvaTix.Elements.FlatRoof
{
    public class FlatRoofWindZonePreviewCrtl : UserControl
    {
        public
        FlatRoofWindZonePreviewCrtl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Stores references only and does not redraw, so CreateDrawing must be called afterwards.
        /// currentRoofSide serves both as an index into propsRef's items and as the start point
        /// index of the roof outline edge.
        /// </summary>
        public void
        SetDrawManager(FlatRoofWindZoneElement elementRef, FlatRoofWindZoneProperties propsRef, int currentRoofSide)
        {
            this.elementRef = elementRef;
            this.propsRef = propsRef;
            this.currentRoofSide = currentRoofSide;
        }

        /// <summary>
        /// Returns silently when Load has not yet created the inner view or SetDrawManager has not
        /// been called. Any exception while drawing is swallowed, leaving whatever was added so
        /// far. With zoomAll the view is fitted to all objects; otherwise only a repaint is
        /// requested.
        /// </summary>
        public void
        CreateDrawing(Boolean zoomAll)
        {
            try {
                if (preview2DCrtl == null || elementRef == null || propsRef == null)
                    return;

                preview2DCrtl.ViewMan.ViewVisibilities.SetAllTypesVisible();
                DrawObjects();
                if (zoomAll)
                    preview2DCrtl.ZoomAll();
                else
                    this.Refresh();
            }
            catch {}
        }

        /// <summary>
        /// Builds a closed seven-point arrow in local coordinates with its tip at the origin, then
        /// places it at the midpoint of the current roof edge. With effectWidth 4, A2fh is 1.5: the
        /// head spans (0,0) to (1.5,±1.5) and the shaft runs from x 1.5 to 4 at y ±0.75. Returns an
        /// empty polygon if there is no parent FlatRoofElement, if the edge is shorter than 0.0001,
        /// or if anything throws.
        /// </summary>
        private Poly2
        GetFlagPoly(double effectWidth)
        {
            try
            {
                // Daten der Windzone (im aktuellen Dachabschnitt)
                WindZoneItem winditem = propsRef[currentRoofSide];

                // Get roof
                FlatRoofElement r = (elementRef.FindParent(typeof(FlatRoofElement)) as FlatRoofElement);
                if (r == null)
                    return new Poly2();

                // Get current roof side line
                int sPtInd = currentRoofSide;
                // The modulo closes the outline: on a four-point roof, side 3 runs from point 3
                // back to point 0.
                int ePtInd = (sPtInd + 1) % r.FlatRoofProps.OutsidePoly.Points.Count;
                Vector3 sPt = new Vector3(r.FlatRoofProps.OutsidePoly.Points[sPtInd]);
                Vector3 ePt = new Vector3(r.FlatRoofProps.OutsidePoly.Points[ePtInd]);
                // Heights are dropped so the edge length and direction are taken in plan.
                sPt.z = ePt.z = 0.0;
                Vector3 mp = (sPt+ePt)*0.5;

                // Hiermit wird ein Übergang von der physikalischen zur grafischen Darstellung geschaffen:
                // Lage und Größe der Anzeigebox ist auf dem Grundriss vom Dach abhängig, jedoch die Box soll
                // auch auf kleinen Dächer gut zu sehen sein.
                View2DPreviewCrtl vctrl = preview2DCrtl;
                double A1fs = effectWidth; // Flagstockstärke
                double A2fh = 0.375 * effectWidth; // Flaghöhe

                Poly2 poly = new Poly2();
                poly.Points.Add(new Vector2(0.0, 0.0));
                poly.Points.Add(new Vector2(A2fh, A2fh));
                poly.Points.Add(new Vector2(A2fh, 0.5 * A2fh));
                poly.Points.Add(new Vector2(A1fs, 0.5 * A2fh));
                poly.Points.Add(new Vector2(A1fs, -0.5 * A2fh));
                poly.Points.Add(new Vector2(A2fh, -0.5 * A2fh));
                poly.Points.Add(new Vector2(A2fh, -A2fh));
                poly.Closed = true;

                double l = sPt.GetDistanceTo(ePt);
                if (l < 0.0001)
                    return new Poly2();
                Vector3 pVec = (ePt - sPt) / l;
                // For an edge along +x, atan2 gives 0 and ang is -π/2.
                double ang = -Math.Atan2(pVec.y, pVec.x) - Math.PI / 2.0;

                // The shape is offset by a quarter of effectWidth along its local x, turned by a
                // half turn (cosine -1, sine 0), turned by ang, and moved to the edge midpoint mp.
                Matrix4 mat =
                Matrix4.Translation(0.25 * effectWidth, 0, 0.0) *
                Matrix4.RotationZ(-1.0, 0.0) *
                Matrix4.RotationZ(System.Math.Cos(ang), System.Math.Sin(ang)) *
                Matrix4.Translation(mp.x, mp.y, 0.0);

                poly.Transform(mat);

                return poly;
            }
            catch
            {
                return new Poly2();
            }
        }

        /// <summary>
        /// Rebuilds the whole object list of the inner view; relies on CreateDrawing having checked
        /// preview2DCrtl and elementRef.
        /// </summary>
        private void
        DrawObjects()
        {
            View2DPreviewCrtl vctrl = preview2DCrtl;
            vctrl.ClearObjectList();

            FlatRoofElement r = (elementRef.FindParent(typeof(FlatRoofElement)) as FlatRoofElement);
            if (r == null)
                return;

            // WindZone visualization
            WindZoneItem winditem = propsRef[currentRoofSide];

            // Vektor der Dachfläche am Dachrand mit Abstandmessung
            Line2 p1 = new Line2(new Vector2(winditem.LocalCoordSys.Points[0]), new Vector2(winditem.LocalCoordSys.Points[1]));
            // p1 runs from LocalCoordSys point 0 to 1 and p2 from point 1 to 2; their lengths dr1
            // and dr0 are the two edge widths of the zone.
            Line2 p2 = new Line2(new Vector2(winditem.LocalCoordSys.Points[1]), new Vector2(winditem.LocalCoordSys.Points[2]));

            Vector2 p3 = p1.p2 - p1.p1;
            double dr1 = p3.Length; // linke Randbreite
            Vector2 p4 = p2.p2 - p2.p1;
            double dr0 = p4.Length; // untere Randbreite

            // Abstand der Bemaßung, abhängig von der Größe der Randbreiten
            double n1 = Math.Max(Math.Max(dr1, dr0) / 15.0, 1.0);

            // Berechnung des vierten fehlenden Punkts für die Darstellung -------------------
            Vector2 e0 = winditem.LocalCoordSys.Points[2] - winditem.LocalCoordSys.Points[1];
            Vector2 A = new Vector2(winditem.LocalCoordSys.Points[0]);
            Vector2 B = new Vector2(winditem.LocalCoordSys.Points[1]);
            Vector2 C = new Vector2(winditem.LocalCoordSys.Points[2]);
            // D = A + (C − B) completes a parallelogram, e.g. A (0,0), B (0,3) and C (5,3) give D
            // (5,0).
            Vector2 D = A + e0;

            // Create zone polygon (Poly inside of the roof)
            Poly2 roofPoly = new Poly2();
            roofPoly.AddPoint(A);
            roofPoly.AddPoint(B);
            roofPoly.AddPoint(C);
            roofPoly.AddPoint(D);
            roofPoly.Closed = true;

            // Draw zone polygon
            Color lcolor = Color.Black;
            LineProperties lprop = new LineProperties(LineStyle.None, 1.0f, lcolor);
            HatchFillProperties fprop = new HatchFillProperties(FillStyle.None, lcolor);
            lprop.LineColor = lcolor;
            lprop.PenStyle = PenStyle.DashDot;
            vctrl.AddPoly(roofPoly, 10, Filled2DType.Filled, lprop, fprop);

            // Draw dach polygon
            lprop = new LineProperties(LineStyle.None, 1.0f, lcolor);
            fprop = new HatchFillProperties(FillStyle.None, lcolor);
            lprop.LineColor = lcolor;
            lprop.PenStyle = PenStyle.Solid;
            // n1 is the larger zone width divided by 15, but at least 1. With dr1 30 and dr0 12,
            // n1 is 2 and the outline is drawn 4 wide; if both widths are at most 15, n1 is 1 and
            // the width is 2.
            if (n1 > 1.0)
                lprop.Width = 4.0f;
            else
                lprop.Width = 2.0f;
            vctrl.AddPoly(new Poly2(r.FlatRoofProps.OutsidePoly, AxisType.XY), 10, Filled2DType.Filled, lprop, fprop);

            // The element is copied and its WindProperties overwritten from propsRef, so the drawn
            // zones follow propsRef rather than the element's own stored properties.
            FlatRoofWindZoneElement disp = new FlatRoofWindZoneElement(elementRef);
            disp.WindProperties.CopyValuesFrom((CyDialogData)propsRef);
            vctrl.AddBaseObject(disp);

            // In automatic mode only the two zone edges are dimensioned, at offset -n1.
            if (propsRef.Automatic)
            {
                vctrl.AddMeasure(p1, -n1, null);
                vctrl.AddMeasure(p2, -n1, null);
            }

            // Nicht-automatische Berechnung: Soll-Werte der effektiven Zonen werden eingegeben.
            else
            {
                // In manual mode the zone edge dimensions move out to 1.5·n1, so that the entered
                // widths can be dimensioned at n1.
                vctrl.AddMeasure(p1, -(1.5 * n1), null);
                vctrl.AddMeasure(p2, -(1.5 * n1), null);

                if (dr1 > 0.0001)
                {
                    int sPtInd = currentRoofSide;
                    int ePtInd = (sPtInd + 1) % r.FlatRoofProps.OutsidePoly.Points.Count;
                    Vector2 sPt = new Vector2(r.FlatRoofProps.OutsidePoly.Points[sPtInd]);
                    Vector2 ePt = new Vector2(r.FlatRoofProps.OutsidePoly.Points[ePtInd]);
                    Vector2 mp = (sPt + ePt) * 0.5;

                    Line2 tmLine2 = new Line2(new Vector2(sPt), new Vector2(ePt));

                    // When the zone edge length differs from Width_0, the Width_0 dimension is
                    // centred on the roof edge midpoint, along that edge. Otherwise p1 is trimmed
                    // symmetrically by the near-zero difference.
                    if (Math.Abs(dr1 - winditem.Width_0) > 0.001)
                    {
                        p3 = (ePt - sPt) / tmLine2.Length;
                        p1.p1 = mp - p3 * (0.5 * winditem.Width_0);
                        p1.p2 = mp + p3 * (0.5 * winditem.Width_0);
                        vctrl.AddMeasure(p1, -n1, null);
                    }
                    else
                    {
                        p3 *= 1.0 / dr1;
                        double dx = dr1 - winditem.Width_0;
                        p1.p1 = p1.p1 + p3 * (0.5 * dx);
                        p1.p2 = p1.p2 - p3 * (0.5 * dx);
                        vctrl.AddMeasure(p1, -n1, null);
                    }
                }

                if (dr0 > 0.0001)
                {
                    // Each end of p2 moves inward by half of dr0 − Width_90, so the dimension
                    // equals Width_90: with dr0 12 and Width_90 8, each end moves by 2, leaving a
                    // length of 8.
                    p4 *= 1.0 / dr0;
                    double dx = dr0 - winditem.Width_90;
                    p2.p1 = p2.p1 + p4 * (0.5 * dx);
                    p2.p2 = p2.p2 - p4 * (0.5 * dx);
                    vctrl.AddMeasure(p2, -n1, null);
                }
            }

            // Draw the wind arrow --------------------------------------------------------

            // Berechnung der Größe
            BBox2 bbr = new Poly2(r.FlatRoofProps.OutsidePoly, AxisType.XY).GetBBox();
            // The arrow size is a tenth of the roof bounding-box diagonal, e.g. a 30 by 40 box
            // gives 5.
            double f0a3 = Math.Sqrt(bbr.Width * bbr.Width + bbr.Height * bbr.Height) / 10.0;

            // Darstellung des Pfeils
            Poly2 arrrow = GetFlagPoly(f0a3);
            Color lc = Color.Blue;
            LineProperties linep = new LineProperties(LineStyle.None, 1.0f, lc);
            // The fill is the outline blue with alpha 75 of 255, so the arrow is translucent.
            Color col = Color.FromArgb(75, lc);
            HatchFillProperties fillp = new HatchFillProperties(FillStyle.Solid, col);
            linep.LineColor = lc;
            linep.PenStyle = PenStyle.Solid;
            vctrl.AddPoly(arrrow, 11, Filled2DType.Filled, linep, fillp);
        }

        private void
        preview2DCrtl_Load(object sender, System.EventArgs e)
        {
            // The inner view is created here rather than in InitializeComponent, so CreateDrawing
            // draws nothing until the control has loaded.
            preview2DCrtl = new FenviVan.MelvaTix.DortaRo.V2D.View2DPreviewCrtl();
            preview2DCrtl.BackColor = System.Drawing.Color.White;
            preview2DCrtl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            preview2DCrtl.Dock = DockStyle.Fill;

            this.Controls.Add(preview2DCrtl);
        }

        protected override void
        Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        #region WinForms
        private FenviVan.MelvaTix.DortaRo.V2D.View2DPreviewCrtl preview2DCrtl; // Embedded 2D display control

        private FlatRoofWindZoneElement elementRef; // only a reference (control will not delete it)
        private FlatRoofWindZoneProperties propsRef; // only a reference (control will not delete it)
        private int currentRoofSide;

        private System.ComponentModel.IContainer components = null;
        #endregion WinForms


        #region Designer generated code

        /// <summary>
        /// Besides sizing the control, this hooks the Load event that creates the inner preview
        /// view.
        /// </summary>
        private void
        InitializeComponent()
        {
            this.SuspendLayout();
            //
            // FlatRoofWindZonePreviewCrtl
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Size = new System.Drawing.Size(350, 284);
            this.BackColor = System.Drawing.Color.White;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Name = "FlatRoofWindZonePreviewCrtl";
            this.Load += new System.EventHandler(preview2DCrtl_Load);
            this.ResumeLayout(false);
        }
        #endregion Designer generated code
    }
}
