/*
 * Draws one border of a stair as an elevation in a sketch control. Horizontal positions are
 * distances along the border curve, and vertical positions are heights. Before the page is shown,
 * OnPageActivating resets the sketch's base sketch and resolves the stair from the page's Data. It
 * then picks the left or right border curve from the page Tag and passes it to CreateView.
 * CreateView sizes the sketch's world area and adds lines through four helpers that differ only in
 * colour and pen style, followed by spline lines built from the curve. The page writes nothing
 * back to the stair data.
 */
#region Using Directives

using System;
using System.Text;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Elements.Stair.StairMath;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;

#endregion

namespace Torvolio.PlugIns.StairConstruction
{
    public class StairInvolutePage : CyUserDialogPage
    {
        #region Class-Members (Private, Protected)

        private Torvolio.CyGUI.Sketches.SketchDynamic sketchDynamic;
        private System.Windows.Forms.RichTextBox richTextLog;
        private System.ComponentModel.Container components = null;
        #endregion

        #region Construktors / Destruktor

        public StairInvolutePage()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Disposes the component container only on explicit disposal; the base Control disposal
        /// then disposes the child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose (disposing);
        }

        #endregion // Destruktor / Construktors

        #region Eigenschaften (Public)

        #endregion // Eigenschaften (Public)

        #region Methoden(Protected)

        /// <summary>
        /// The page has no editable fields, so there is nothing to load or store and it reports
        /// None in both directions.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {

            return UpdateDialogDataResult.None;
        }

        #endregion // Methoden(Protected)

        #region Methoden (Private)

        /// <summary>
        /// Reads the layout and accessibility properties of both controls and of the page from the
        /// resource set keyed by this type. Layout stays suspended until all of them are applied,
        /// and ResumeLayout(false) resumes it without forcing an immediate layout pass.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(StairInvolutePage));
            this.sketchDynamic = new Torvolio.CyGUI.Sketches.SketchDynamic();
            this.richTextLog = new System.Windows.Forms.RichTextBox();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // sketchDynamic
            // 
            this.sketchDynamic.AccessibleDescription = resources.GetString("sketchDynamic.AccessibleDescription");
            this.sketchDynamic.AccessibleName = resources.GetString("sketchDynamic.AccessibleName");
            this.sketchDynamic.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("sketchDynamic.Anchor")));
            this.sketchDynamic.AutoScroll = ((bool)(resources.GetObject("sketchDynamic.AutoScroll")));
            this.sketchDynamic.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("sketchDynamic.AutoScrollMargin")));
            this.sketchDynamic.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("sketchDynamic.AutoScrollMinSize")));
            this.sketchDynamic.BackColor = System.Drawing.Color.White;
            this.sketchDynamic.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("sketchDynamic.BackgroundImage")));
            this.sketchDynamic.DecimalPlaces = 0;
            this.sketchDynamic.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("sketchDynamic.Dock")));
            this.sketchDynamic.Enabled = ((bool)(resources.GetObject("sketchDynamic.Enabled")));
            this.sketchDynamic.Font = ((System.Drawing.Font)(resources.GetObject("sketchDynamic.Font")));
            this.sketchDynamic.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("sketchDynamic.ImeMode")));
            this.sketchDynamic.Location = ((System.Drawing.Point)(resources.GetObject("sketchDynamic.Location")));
            this.sketchDynamic.Name = "sketchDynamic";
            this.sketchDynamic.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("sketchDynamic.RightToLeft")));
            this.sketchDynamic.Size = ((System.Drawing.Size)(resources.GetObject("sketchDynamic.Size")));
            this.sketchDynamic.TabIndex = ((int)(resources.GetObject("sketchDynamic.TabIndex")));
            this.sketchDynamic.Text = resources.GetString("sketchDynamic.Text");
            this.sketchDynamic.VirtualSize = new System.Drawing.Size(536, 416);
            this.sketchDynamic.Visible = ((bool)(resources.GetObject("sketchDynamic.Visible")));
            this.sketchDynamic.WorldHeight = 1;
            this.sketchDynamic.WorldOrigin = null;
            this.sketchDynamic.WorldWidth = 1;
            // 
            // richTextLog
            // 
            this.richTextLog.AccessibleDescription = resources.GetString("richTextLog.AccessibleDescription");
            this.richTextLog.AccessibleName = resources.GetString("richTextLog.AccessibleName");
            this.richTextLog.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("richTextLog.Anchor")));
            this.richTextLog.AutoSize = ((bool)(resources.GetObject("richTextLog.AutoSize")));
            this.richTextLog.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("richTextLog.BackgroundImage")));
            this.richTextLog.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.richTextLog.BulletIndent = ((int)(resources.GetObject("richTextLog.BulletIndent")));
            this.richTextLog.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("richTextLog.Dock")));
            this.richTextLog.Enabled = ((bool)(resources.GetObject("richTextLog.Enabled")));
            this.richTextLog.Font = ((System.Drawing.Font)(resources.GetObject("richTextLog.Font")));
            this.richTextLog.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("richTextLog.ImeMode")));
            this.richTextLog.Location = ((System.Drawing.Point)(resources.GetObject("richTextLog.Location")));
            this.richTextLog.MaxLength = ((int)(resources.GetObject("richTextLog.MaxLength")));
            this.richTextLog.Multiline = ((bool)(resources.GetObject("richTextLog.Multiline")));
            this.richTextLog.Name = "richTextLog";
            this.richTextLog.RightMargin = ((int)(resources.GetObject("richTextLog.RightMargin")));
            this.richTextLog.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("richTextLog.RightToLeft")));
            this.richTextLog.ScrollBars = ((System.Windows.Forms.RichTextBoxScrollBars)(resources.GetObject("richTextLog.ScrollBars")));
            this.richTextLog.Size = ((System.Drawing.Size)(resources.GetObject("richTextLog.Size")));
            this.richTextLog.TabIndex = ((int)(resources.GetObject("richTextLog.TabIndex")));
            this.richTextLog.Text = resources.GetString("richTextLog.Text");
            this.richTextLog.Visible = ((bool)(resources.GetObject("richTextLog.Visible")));
            this.richTextLog.WordWrap = ((bool)(resources.GetObject("richTextLog.WordWrap")));
            this.richTextLog.ZoomFactor = ((float)(resources.GetObject("richTextLog.ZoomFactor")));
            // 
            // StairInvolutePage
            // 
            this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
            this.AccessibleName = resources.GetString("$this.AccessibleName");
            this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
            this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
            this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
            this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
            this.Controls.Add(this.richTextLog);
            this.Controls.Add(this.sketchDynamic);
            this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
            this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
            this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
            this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
            this.Name = "StairInvolutePage";
            this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
            this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
            this.Text = resources.GetString("$this.Text");
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion // Methoden (Private)

        public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
        {
            base.OnPageActivated (sender, psea);
        }

        /// <summary>
        /// Rebuilds the drawing each time the page is about to be shown. Any exception is logged
        /// with its stack trace, including one from a null Tag or from an empty step list inside
        /// CreateView, and base activation still runs afterwards.
        /// </summary>
        public override void OnPageActivating(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
        {
            try
            {
                // Reset before any checks, so it also happens when the early returns below skip
                // drawing: either Data is not stair properties, or the properties have no
                // BaseStair parent.
                sketchDynamic.BaseSketch = null;

                BaseStairProperties prop = this.Data as BaseStairProperties;
                if (prop == null)
                    return;
                BaseStair stair = prop.Parent as BaseStair;
                if (stair == null)
                    return;

                // The right border is the default; only a Tag whose string form is exactly "L"
                // selects the left one.
                StairCurve curve = stair.StairModel.CurveBorderRight;
                if (this.Tag.ToString() == "L")
                    curve = stair.StairModel.CurveBorderLeft;

                CreateView(curve, prop);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error); ;
            }

            base.OnPageActivating(sender, psea);
        }

        /// <summary>
        /// Adds primitives in a fixed order: base line, element boundaries, walking line with
        /// riser/tread outline, then spline polylines from the curve. An exception stops drawing at
        /// that point and is only logged, so a partial drawing can remain.
        /// </summary>
        private void CreateView(StairCurve curve, BaseStairProperties prop)
        {
            try
            {
                // Diagnostic trace output only. Indexing Stairs[0] needs at least one step point;
                // otherwise the exception skips all drawing.
                string text = "Höhe (Treppe): ";
                System.Diagnostics.Trace.WriteLine(text + prop.StairHeight.ToString());
                text = "Höhe (Stufe): ";
                System.Diagnostics.Trace.WriteLine(text + prop.StepHeight.ToString());
                text = "Höhe: ";
                System.Diagnostics.Trace.WriteLine(text + curve.Stairs[0].Z.ToString());
                StepPointCollection stepsCollection = curve.Stairs;


                // World area is 1.5 times the curve length by 1.5 times the stair height, and the
                // origin is half of each extent minus 0.5. For example, length 4 and height 3 give
                // 6 by 4.5 with origin (2.5, 1.75).
                sketchDynamic.WorldWidth = curve.Lenght * 1.5;
                sketchDynamic.WorldHeight = prop.StairHeight * 1.5;
                sketchDynamic.WorldOrigin = new Vector2(sketchDynamic.WorldWidth / 2.0 - 0.5, sketchDynamic.WorldHeight / 2.0 - 0.5);

                // y0/z0 track the current corner of the riser/tread outline and x10/z10 the
                // previous walking-line point; all four start at (0, 0).
                double y0 = 0.0;
                double z0 = 0.0;
                double x10 = 0.0;
                double z10 = 0.0;
                // Ground line at height 0, reaching 0.5 beyond both ends of the curve.
                Torvolio.CyMath.Geo2D.Line2 baseLine = new Torvolio.CyMath.Geo2D.Line2(-0.5, 0.0, curve.Lenght + 0.5, 0.0);
                DrawBaseLine(sketchDynamic, baseLine);

                // Marks where each curve element ends (its StartX plus its length) with a vertical
                // from the stair height down to -1.
                foreach (CurveBaseEle bEle in curve.Elements)
                {
                    double dist = bEle.StartX + bEle.GetElemLenght();
                    Torvolio.CyMath.Geo2D.Line2 line = new Torvolio.CyMath.Geo2D.Line2(dist, prop.StairHeight, dist, -1.0);
                    DrawCloseLine(sketchDynamic, line);
                }
                foreach (StepPoint p in stepsCollection)
                {
                    // Walking line joins consecutive step points starting from (0, 0); distance
                    // and height are used unscaled, like the step profile below.
                    Torvolio.CyMath.Geo2D.Line2 line = new Torvolio.CyMath.Geo2D.Line2(x10, z10, p.mDistance, p.mKoord.z);
                    DrawBoneLine(sketchDynamic, line);
                    x10 = p.mDistance;
                    z10 = p.mKoord.z;
                    // Only points with a positive going draw a riser and a tread, and their
                    // distance plus going becomes the next riser's position. For example, a point
                    // at distance 0, height 0.18 and going 0.27 gives riser (0,0)-(0,0.18), tread
                    // (0,0.18)-(0.27,0.18), and y0 = 0.27.
                    if (p.mGoing > 0.0)
                    {
                        // Step number 0 also gets a boundary marker at distance 0, from the stair
                        // height down to -1.
                        if (p.mStepNum == 0)
                        {
                            Torvolio.CyMath.Geo2D.Line2 closeLine = new Torvolio.CyMath.Geo2D.Line2(0.0, prop.StairHeight, 0.0, -1.0);
                            DrawCloseLine(sketchDynamic, closeLine);
                        }
                        line = new Torvolio.CyMath.Geo2D.Line2(y0, z0, y0, p.mKoord.z);
                        DrawCurveLine(sketchDynamic, line);
                        z0 = p.mKoord.z;
                        line = new Torvolio.CyMath.Geo2D.Line2(y0, z0, p.mDistance + p.mGoing, z0);
                        DrawCurveLine(sketchDynamic, line);
                        y0 = p.mDistance + p.mGoing;
                    }
                }
                // Collects (distance, height) of every point except the last. At the
                // second-to-last index it adds a closing point: that point's distance plus going,
                // at the last point's height. Distances 0, 0.27, 0.54, heights 0.18, 0.36, 0.54
                // and going 0.27 give (0,0.18), (0.27,0.36), (0.54,0.54). With fewer than two
                // points the list stays empty.
                Vector2List vecStep1 = new Vector2List();
                for (int i = 0; i < stepsCollection.Count - 1; i++)
                {
                    StepPoint p = stepsCollection[i];
                    vecStep1.Add(new Vector2(p.mDistance, p.mKoord.z));
                    if (i == stepsCollection.Count - 2)
                    {
                        StepPoint p2 = stepsCollection[i + 1];
                        vecStep1.Add(new Vector2(p.mDistance + p.mGoing, p2.mKoord.z));
                    }
                }

                // Joins consecutive spline points with non-selectable PowderBlue segments; a null
                // result skips this, and fewer than two points draw nothing.
                Vector2List vecC = curve.CreateSpline(0.0, true);
                if (vecC != null)
                {
                    for (int i = 1; i < vecC.Count; i++)
                    {
                        Torvolio.CyMath.Geo2D.Line2 line = new Torvolio.CyMath.Geo2D.Line2(vecC[i - 1], vecC[i]);
                        Torvolio.CyGUI.Sketches.SketchLine sk = new Torvolio.CyGUI.Sketches.SketchLine(sketchDynamic, line);
                        sk.LineProps.LineColor = System.Drawing.Color.PowderBlue;
                        sk.Selectable = false;
                        sk.Selected = false;
                        this.sketchDynamic.AddPrimitive(sk);
                    }
                }

                // Same collection as above, but with heights taken relative to the first point's
                // height, so the earlier example becomes (0,0), (0.27,0.18), (0.54,0.36).
                double lineZ = 0.0;
                vecStep1 = new Vector2List();
                for (int i = 0; i < stepsCollection.Count - 1; i++)
                {
                    StepPoint p = stepsCollection[i];
                    lineZ = stepsCollection[0].mKoord.z;
                    vecStep1.Add(new Vector2(p.mDistance, p.mKoord.z - lineZ));
                    if (i == stepsCollection.Count - 2)
                    {
                        StepPoint p2 = stepsCollection[i + 1];
                        vecStep1.Add(new Vector2(p.mDistance + p.mGoing, p2.mKoord.z - lineZ));
                    }
                }

               // Draws the spline for argument 0.0 once more, in the same style.
               vecC = curve.CreateSpline(0.0, true);
               if (vecC != null)
               {
                   for (int i = 1; i < vecC.Count; i++)
                   {
                       Torvolio.CyMath.Geo2D.Line2 line = new Torvolio.CyMath.Geo2D.Line2(vecC[i - 1], vecC[i]);
                       Torvolio.CyGUI.Sketches.SketchLine sk = new Torvolio.CyGUI.Sketches.SketchLine(sketchDynamic, line);
                       sk.LineProps.LineColor = System.Drawing.Color.PowderBlue;
                       sk.Selectable = false;
                       sk.Selected = false;
                       this.sketchDynamic.AddPrimitive(sk);
                   }
               }

                // Rebuilds the relative-height list as input for the segment loop below.
                vecStep1 = new Vector2List();
                for (int i = 0; i < stepsCollection.Count - 1; i++)
                {
                    StepPoint p = stepsCollection[i];
                    lineZ = stepsCollection[0].mKoord.z;
                    vecStep1.Add(new Vector2(p.mDistance, p.mKoord.z - lineZ));
                    if (i == stepsCollection.Count - 2)
                    {
                        StepPoint p2 = stepsCollection[i + 1];
                        vecStep1.Add(new Vector2(p.mDistance + p.mGoing, p2.mKoord.z - lineZ));
                    }
                }
                Vector2List vecStep = new Vector2List();
                // Builds a segment between each pair of neighbouring points and calls
                // CreateParallel on it with 0.2. It keeps each segment's first point and both
                // points of the final segment, so n input points yield n output points.
                for (int i = 1; i < vecStep1.Count; i++)
                {
                    Torvolio.CyMath.Geo2D.Line2 l = new Torvolio.CyMath.Geo2D.Line2(vecStep1[i - 1], vecStep1[i]);
                    l.CreateParallel(0.2, l);
                    if (i == vecStep1.Count - 1)
                    {
                        vecStep.Add(l.p1);
                        vecStep.Add(l.p2);
                    }
                    else
                        vecStep.Add(l.p1);
                }

                // Spline requested with 0.2 instead of 0.0 and drawn in the same PowderBlue style.
                vecC = curve.CreateSpline(0.2, true);
                if (vecC != null)
                {
                    for (int i = 1; i < vecC.Count; i++)
                    {
                        Torvolio.CyMath.Geo2D.Line2 line = new Torvolio.CyMath.Geo2D.Line2(vecC[i - 1], vecC[i]);
                        Torvolio.CyGUI.Sketches.SketchLine sk = new Torvolio.CyGUI.Sketches.SketchLine(sketchDynamic, line);
                        sk.LineProps.LineColor = System.Drawing.Color.PowderBlue;
                        sk.Selectable = false;
                        sk.Selected = false;
                        this.sketchDynamic.AddPrimitive(sk);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error); ;
            }
        }

        /// <summary>
        /// Black line with the default pen style, used for risers and treads. Like the other Draw
        /// helpers, it builds the line against the passed sketch but adds it to this page's
        /// sketchDynamic, non-selectable and unselected.
        /// </summary>
        private void DrawCurveLine(Torvolio.CyGUI.Sketches.SketchDynamic sketch, Torvolio.CyMath.Geo2D.Line2 poly)
        {
            Torvolio.CyGUI.Sketches.SketchLine sk = new Torvolio.CyGUI.Sketches.SketchLine(sketch, poly);
            sk.LineProps.LineColor = System.Drawing.Color.Black;
            sk.Selectable = false;
            sk.Selected = false;
            this.sketchDynamic.AddPrimitive(sk);
        }

        /// <summary>
        /// Red dashed markers for element ends and for the start of step 0.
        /// </summary>
        private void DrawCloseLine(Torvolio.CyGUI.Sketches.SketchDynamic sketch, Torvolio.CyMath.Geo2D.Line2 poly)
        {
            Torvolio.CyGUI.Sketches.SketchLine sk = new Torvolio.CyGUI.Sketches.SketchLine(sketch, poly);
            sk.LineProps.LineColor = System.Drawing.Color.Red;
            sk.Selectable = false;
            sk.Selected = false;
            sk.LineProps.PenStyle = Torvolio.CyGUI.Drawing.PenStyle.Dash;
            this.sketchDynamic.AddPrimitive(sk);
        }

        /// <summary>
        /// Green dash-dot segments joining consecutive step points.
        /// </summary>
        private void DrawBoneLine(Torvolio.CyGUI.Sketches.SketchDynamic sketch, Torvolio.CyMath.Geo2D.Line2 poly)
        {
            Torvolio.CyGUI.Sketches.SketchLine sk = new Torvolio.CyGUI.Sketches.SketchLine(sketch, poly);
            sk.LineProps.LineColor = System.Drawing.Color.Green;
            sk.Selectable = false;
            sk.Selected = false;
            sk.LineProps.PenStyle = Torvolio.CyGUI.Drawing.PenStyle.DashDot;
            this.sketchDynamic.AddPrimitive(sk);
        }

        /// <summary>
        /// Gray solid ground line.
        /// </summary>
        private void DrawBaseLine(Torvolio.CyGUI.Sketches.SketchDynamic sketch, Torvolio.CyMath.Geo2D.Line2 poly)
        {
            Torvolio.CyGUI.Sketches.SketchLine sk = new Torvolio.CyGUI.Sketches.SketchLine(sketch, poly);
            sk.LineProps.LineColor = System.Drawing.Color.Gray;
            sk.Selectable = false;
            sk.Selected = false;
            sk.LineProps.PenStyle = Torvolio.CyGUI.Drawing.PenStyle.Solid;
            this.sketchDynamic.AddPrimitive(sk);
        }

    }
}
