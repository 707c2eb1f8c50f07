/*
 * A WinForms preview control that draws a roof wind zone together with the outline of the roof it
 * belongs to. SetDrawManager stores the element and its properties. The Load handler creates the
 * hosted View2DPreviewCrtl. CreateDrawing therefore draws nothing until both references are set
 * and the control has loaded. Each call to createDrawObjectList rebuilds the view's object list
 * from scratch: a hatched zone rectangle, the roof outlines, a copy of the element carrying the
 * current property values, and dimension measures.
 */
namespace FenviVan.MelvaTix.DortaRo.RoofWindZone
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using FenviVan.MelvaTix.Elements.FlatRoof;
    using FenviVan.MelvaTix.Elements.Roof;
    using FenviVan.MelvaTix.DortaRo.V2D;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Graphics2D;
    using Torvolio.CyCore.Hatchures;
    using Torvolio.CyGUI.Drawing;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using static Torvolio.CyMath.Util;

    /// <summary>
    /// WindZonePreviewCrtl
    /// </summary>
    /// <seealso cref="System.Windows.Forms.UserControl" />
    public class WindZonePreviewCrtl : UserControl
    {
        /// <summary>
        /// The view2 d manager
        /// </summary>
        private View2DPreviewCrtl my_view2DMan;

        /// <summary>
        /// The element reference
        /// </summary>
        private RoofWindZoneElement my_elementRef;

        /// <summary>
        /// The props reference
        /// </summary>
        private RoofWindZoneProperties my_propsRef;

        /// <summary>
        /// The components
        /// </summary>
        private IContainer components;

        /// <summary>
        /// Initializes a new instance of the <see cref="WindZonePreviewCrtl"/> class.
        /// </summary>
        public WindZonePreviewCrtl()
        {
            // The designer code hooks up the Load handler, which creates my_view2DMan, so the
            // field stays null until the control is first loaded.
            this.InitializeComponent();
        }

        /// <summary>
        /// Sets the drawing manager.
        /// </summary>
        /// <param name="elementRef">The element reference.</param>
        /// <param name="propsRef">The props reference.</param>
        public void SetDrawManager(RoofWindZoneElement elementRef, RoofWindZoneProperties propsRef)
        {
            // The references are only stored here, and nothing is redrawn. Later changes to the
            // same properties object show up on the next CreateDrawing call.
            this.my_elementRef = elementRef;
            this.my_propsRef = propsRef;
        }

        /// <summary>
        /// Creates the drawing.
        /// </summary>
        /// <param name="zoomAll">if set to <c>true</c> [zoom all].</param>
        public void CreateDrawing(bool zoomAll)
        {
            try
            {
                // This returns silently when the control has not loaded yet or SetDrawManager has
                // not been called.
                if (this.my_view2DMan == null || this.my_elementRef == null || this.my_propsRef == null)
                {
                    return;
                }

                // Every object type is made visible before the list is rebuilt, so nothing added
                // below is hidden by an earlier visibility setting.
                this.my_view2DMan.ViewMan.ViewVisibilities.SetAllTypesVisible();
                this.createDrawObjectList();
                if (zoomAll)
                {
                    // ZoomAll fits the view to the new objects, while Refresh only repaints at the
                    // current zoom and pan.
                    this.my_view2DMan.ZoomAll();
                }
                else
                {
                    this.Refresh();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Gets the clip arrow.
        /// </summary>
        /// <param name="arrowLength">Length of the arrow.</param>
        /// <returns>Poly2.</returns>
        private Poly2 getClipArrow(double arrowLength)
        {
            try
            {
                var vPos1 = new Vector3(
                    this.my_propsRef.LocalCoordSys.Points[0]);

                var vPos2 = new Vector3(
                    this.my_propsRef.LocalCoordSys.Points[1]);
                vPos1.z = vPos2.z = 0.0;

                var vCenter = (vPos1 + vPos2) * 0.5;

                var width = arrowLength;
                var height = 0.375 * width;
                var poly = new Poly2();
                poly.Points.Add(new Vector2(0.0, 0.0));
                poly.Points.Add(new Vector2(height, height));
                poly.Points.Add(new Vector2(height, 0.5 * height));
                poly.Points.Add(new Vector2(width, 0.5 * height));
                poly.Points.Add(new Vector2(width, -0.5 * height));
                poly.Points.Add(new Vector2(height, -0.5 * height));
                poly.Points.Add(new Vector2(height, -height));
                poly.Closed = true;

                var vLength = vPos1.GetDistanceTo(vPos2);
                if (vLength < 0.0001)
                {
                    return new Poly2();
                }

                var vDir = (vPos2 - vPos1) / vLength;
                var angle = -Math.Atan2(vDir.y, vDir.x) - Math.PI / 2;
                var mat = Matrix4.RotationZ(Math.Cos(angle), Math.Sin(angle)) *
                          Matrix4.Translation(vCenter.x, vCenter.y, 0.0);

                poly.Transform(mat);
                return poly;
            }
            catch
            {
                return new Poly2();
            }
        }

        /// <summary>
        /// Creates the draw object list.
        /// </summary>
        private void createDrawObjectList()
        {
            View2DPreviewCrtl view = this.my_view2DMan;

            // The list is cleared before the parent lookup, so an element with no roof parent
            // leaves an empty view rather than the previous drawing.
            view.ClearObjectList();

            FlatRoofElement flatRoof = null;

            // A BaseRoofShape parent takes precedence. The FlatRoofElement lookup runs only when
            // none is found, so at most one of baseRoofShape and flatRoof is non-null past this
            // point.
            var baseRoofShape = this.my_elementRef.FindParent(
                typeof(BaseRoofShape)) as BaseRoofShape;
            if (baseRoofShape == null)
            {
                flatRoof = this.my_elementRef.FindParent(typeof(FlatRoofElement)) as FlatRoofElement;
                if (flatRoof == null)
                {
                    return;
                }
            }

            // line0 runs from local point 0 to point 1, and line1 runs from point 1 to point 2.
            // These are the two adjacent edges of the zone that get measured below.
            Line2 line0 = new Line2(
                new Vector2(
                    this.my_propsRef.LocalCoordSys.Points[0]),
                new Vector2(
                    this.my_propsRef.LocalCoordSys.Points[1]));

            Line2 line1 = new Line2(
                new Vector2(
                    this.my_propsRef.LocalCoordSys.Points[1]),
                new Vector2(
                    this.my_propsRef.LocalCoordSys.Points[2]));

            var vDifference0 = line0.p2 - line0.p1;
            var length0 = vDifference0.Length;

            var vDifference1 = line1.p2 - line1.p1;
            var length1 = vDifference1.Length;

            // The measure offset is scaled to the drawing size but never drops below 1. For edges
            // of 30 and 12 it is 30/15 = 2. For edges of 9 and 6 it is 0.6, which is clamped to 1.
            var visualizedUnit = Math.Max(Math.Max(length0, length1) / 15, 1);

            // This is the unnormalised edge vector from point 1 to point 2. Adding it to point 0
            // gives the fourth corner of a parallelogram. For example, P0=(0,0), P1=(10,0) and
            // P2=(10,5) give pos4=(0,5).
            Vector2 normal = this.my_propsRef.LocalCoordSys.Points[2] - this.my_propsRef.LocalCoordSys.Points[1];

            var pos1 = new Vector2(
                this.my_propsRef.LocalCoordSys.Points[0]);

            var pos2 = new Vector2(
                this.my_propsRef.LocalCoordSys.Points[1]);

            var pos3 = new Vector2(
                this.my_propsRef.LocalCoordSys.Points[2]);

            var pos4 = pos1 + normal;

            var poly = new Poly2();
            poly.AddPoint(pos1);
            poly.AddPoint(pos2);
            poly.AddPoint(pos3);
            poly.AddPoint(pos4);
            poly.Closed = true;
            Color boundaryColor = Color.Black;

            LineProperties polyProps = new LineProperties(
                LineStyle.Solid, 1, boundaryColor);

            HatchFillProperties polyFillProps = new HatchFillProperties(
                FillStyle.HS_FDIAGONAL, boundaryColor);

            // The zone area is drawn with a dashed outline and a forward-diagonal hatch.
            polyProps.LineColor = boundaryColor;
            polyProps.PenStyle = PenStyle.Dash;
            view.AddPoly(
                poly, 10, Filled2DType.FILLED, polyProps, polyFillProps);

            polyProps = new LineProperties(
                LineStyle.Solid, 1, boundaryColor);

            polyFillProps = new HatchFillProperties(
                FillStyle.HS_FDIAGONAL, boundaryColor);

            polyProps.LineColor = boundaryColor;
            // Roof outlines use a solid pen that is twice as thick on larger drawings, where
            // visualizedUnit exceeds 1.
            polyProps.PenStyle = PenStyle.Solid;

            if (visualizedUnit > 1)
            {
                polyProps.Width = 4;
            }
            else
            {
                polyProps.Width = 2;
            }

            if (flatRoof != null)
            {
                // The flat roof's outside polygon is converted with AxisType.X_Z before drawing.
                view.AddPoly(
                    new Poly2(flatRoof.FlatRoofProps.OutsidePoly, AxisType.X_Z),
                    10,
                    Filled2DType.FILLED,
                    polyProps,
                    polyFillProps);
            }
            else
            {
                // This searches recursively for every BaseRoofSurface below the shape. Surfaces
                // whose RoofSurface is null are skipped.
                var children = baseRoofShape.FindChildren(typeof(BaseRoofSurface), true);
                foreach (IBaseObject child in children)
                {
                    BaseRoofSurface surf = (BaseRoofSurface)child;
                    if (surf.RoofSurface != null)
                    {
                        view.AddPoly(
                            new Poly2(surf.RoofSurface, AxisType.X_Z),
                            10,
                            Filled2DType.FILLED,
                            polyProps,
                            polyFillProps);
                    }
                }
            }

            // The preview object takes its values from my_propsRef, so it shows the properties as
            // currently edited rather than as stored on the element.
            var previewElement = new RoofWindZoneElement(this.my_elementRef);

            previewElement.WindProperties.CopyValuesFrom(this.my_propsRef);
            view.AddBaseObject(previewElement);

            // In automatic mode only the two full edges are measured. Otherwise those measures
            // move out to 1.5 units so that the width measures fit inside them.
            if (this.my_propsRef.Automatic)
            {
                view.AddMeasure(line0, -visualizedUnit, null);
                view.AddMeasure(line1, -visualizedUnit, null);
            }
            else
            {
                view.AddMeasure(line0, -(1.5 * visualizedUnit), null);
                view.AddMeasure(line1, -(1.5 * visualizedUnit), null);

                // This guard skips a zero-length edge, which would otherwise cause a division by
                // zero when normalising.
                if (length0 > 0.0001)
                {
                    vDifference0 *= 1.0 / length0;
                    // delta is the gap between the edge length and the requested Width_0. When the
                    // gap is noticeable, the width is measured on the zone's bounding line
                    // instead. That measure is centred on the bounding line's midpoint and is
                    // Width_0 long.
                    var delta = length0 - this.my_propsRef.Width_0;

                    if (Math.Abs(delta) > 0.001)
                    {
                        Line2 line = previewElement.GetBoundingLine2D(previewElement.AreaF, line0);
                        Vector2 center = (line.p1 + line.p2) * 0.5;
                        vDifference0 = line.GetDirection(true);

                        line.p1 = center - vDifference0 * (0.5 * this.my_propsRef.Width_0);
                        line.p2 = center + vDifference0 * (0.5 * this.my_propsRef.Width_0);

                        view.AddMeasure(line, -(0.75 * visualizedUnit), null);
                    }
                    else
                    {
                        // Here |delta| is at most 0.001, so each end moves by at most half of that
                        // along the edge. For example, a length of 10 and a Width_0 of 10.0005
                        // extend each end by 0.00025.
                        line0.p1 = line0.p1 + (vDifference0 * (0.5 * delta));
                        line0.p2 = line0.p2 - (vDifference0 * (0.5 * delta));
                        view.AddMeasure(line0, -visualizedUnit, null);
                    }
                }

                if (length1 > 0.0001)
                {
                    vDifference1 *= 1.0 / length1;
                    var delta = length1 - this.my_propsRef.Width_90;

                    // The edge is trimmed symmetrically to Width_90. With a length of 12 and a
                    // Width_90 of 8, delta is 4, so each end moves 2 inward and an 8-long segment
                    // is measured, centred on the edge. A Width_90 larger than the edge lengthens
                    // the segment instead.
                    line1.p1 = line1.p1 + (vDifference1 * (0.5 * delta));
                    line1.p2 = line1.p2 - (vDifference1 * (0.5 * delta));
                    view.AddMeasure(line1, -visualizedUnit, null);
                }
            }
        }

        /// <summary>
        /// Handles the Load event of the WindZonePreviewCrtl control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void windZonePreviewCrtl_Load(object sender, EventArgs e)
        {
            // The view is created here rather than in the constructor. It fills the control, and
            // from this point on CreateDrawing can draw.
            this.my_view2DMan = new View2DPreviewCrtl();
            this.my_view2DMan.BackColor = System.Drawing.Color.White;
            this.my_view2DMan.BorderStyle = BorderStyle.FixedSingle;
            this.my_view2DMan.Dock = System.Windows.Forms.DockStyle.Fill;
            this.Controls.Add(this.my_view2DMan);
        }

        /// <summary>
        /// Handles the Paint event of the windZonePreviewCrtl control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="PaintEventArgs" /> instance containing the event data.</param>
        private void windZonePreviewCrtl_Paint(object sender, PaintEventArgs e)
        {
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">True if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // components is disposed only on an explicit Dispose call. Child controls such as the
            // view are released by base.Dispose.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WindZonePreviewCrtl));
            this.SuspendLayout();
            //
            // windZonePreviewCrtl
            //
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Name = "WindZonePreviewCrtl";
            this.Load += new System.EventHandler(this.windZonePreviewCrtl_Load);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.windZonePreviewCrtl_Paint);
            this.ResumeLayout(false);
        }
    }
}
