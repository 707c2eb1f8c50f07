/*
 * Draws a bar arrangement centered on the origin and makes each of its bars an editable item in
 * the view. Assigning BarArrangement, or loading the control, computes the geometry when needed,
 * clears the view, adds translated copies of the area contour, bar contours and bar edges, then
 * one BarEditPlugin per bar, and zooms to fit. Selection and deselection in the view document are
 * both forwarded as SelectionChanged; the handlers are attached in OnLoad and detached in Dispose.
 * Static line and fill styles, shared by all instances, give the area a gradient fill and the bars
 * a solid one.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
    /// <summary>
    /// Shows details of bar editor.
    /// </summary>
    public class BarEditorControl : View2DControl
    {
        /// <summary>
        /// The arrangement being shown; while it is null, UpdateContent does nothing.
        /// </summary>
        private BarArrangement domainData;
        private IContainer components;

        public event EventHandler SelectionChanged;

        public BarEditorControl()
        {
            InitializeComponent();
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // These subscriptions are removed again in Dispose, so the document stops calling into
            // the control once it is disposed.
            if(viewDocument != null)
            {
                viewDocument.SelectingBaseObject += OnSelectingBaseObject;
                viewDocument.DeselectingBaseObject += OnDeselectingBaseObject;
            }
            UpdateContent();
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BarArrangement BarArrangement
        {
            get { return domainData; }
            set
            {
                domainData = value;
                UpdateContent();
            }
        }

       
        void OnDeselectingBaseObject(object sender, SelectObjectEventArgs e)
        {
            if(SelectionChanged != null)
            {
                // Selection and deselection raise the same event with the view document as sender,
                // so handlers tell them apart only through the event args.
                SelectionChanged(viewDocument, e);
            }
        }

        void OnSelectingBaseObject(object sender, SelectObjectEventArgs e)
        {
            if(SelectionChanged != null)
            {
                SelectionChanged(viewDocument, e);
            }
        }

        private void UpdateContent()
        {
            if(domainData == null)
            {
                return;
            }

            // Geometry is computed before it is needed, so AreaContour, BarContours, BarEdges and
            // Bars are available when they are read below.
            if(!domainData.IsComputed)
            {
                domainData.ComputeGeometry();
            }

            DisableUpdate();
            try
            {
                ClearView();
                // Offset that moves the area contour's center to the origin; e.g. a center at (2,
                // 1) gives (-2, -1). The same offset is applied to every shape below, so they keep
                // their positions relative to one another.
                Torvolio.CyMath.Vector2 translation = -domainData.AreaContour.GetCenter();

                var contour = (Poly2)domainData.AreaContour.Clone();
                contour.Translate(translation);
                // Only the area polygon is selectable; bar contours and edges are added with
                // closest-point computation only.
                V2DPolygon pol = new V2DPolygon(contour,_stdFillProps, _areaLineProps,V2DObjectBehaviorFlags.ComputeClosestPoint |V2DObjectBehaviorFlags.Selectable);
                Add(pol, false);
                foreach(Poly2 barContour in domainData.BarContours)
                {
                    var contourCpy = (Poly2)barContour.Clone();
                    contourCpy.Translate(translation);
                    // Bar polygons get empty line properties and so have no outline; their edges
                    // are added as separate lines in the next loop.
                    pol = new V2DPolygon(contourCpy, _barFillProps, LineProperties.Empty, V2DObjectBehaviorFlags.ComputeClosestPoint);
                    Add(pol, false);
                }
                foreach(Line2 barEdge in domainData.BarEdges)
                {
                    var line = new Line2(barEdge);
                    line.Translate(translation);
                    V2DLine l = new V2DLine(line, _barLineProps, V2DObjectBehaviorFlags.ComputeClosestPoint);
                    Add(l, false);
                }

                foreach(BarBase ba in domainData.Bars)
                {
                    // Each bar becomes a BarEditPlugin in viewDocument that is linked back to this
                    // control.
                    var ot = new BarEditPlugin(viewDocument, ba);
                    ot.EditorControl = this;
                    Insert(ot);
                }

                if(viewMap != null)
                {
                    viewMap.ZoomAll();
                }
            }
            catch(Exception exc)
            {
                // A failure is only logged at debug level, and shapes added before it stay in the
                // view; the finally block still re-enables updates.
                Logging.Log(this, "UpdateContent", exc, LoggingType.Debug);
            }
            finally
            {
                EnableUpdate();;
            }
        }

        private static LineProperties BuildAreaLinePropeties()
        {
            return new LineProperties(LineStyle.Solid, 0.01f, Color.Black) { PenStyle = PenStyle.CutOff };
        }

        private static HatchFillProperties BuildAreaFillProperties()
        {
            return new HatchFillProperties(FillStyle.Gradient, Color.White)
            {
                LinearGradientMode = LinearGradientMode.ForwardDiagonal, 
                BackColor = Color.PowderBlue
            };
        }

        private static HatchFillProperties BuildBarFillProperties()
        {
            return new HatchFillProperties(FillStyle.Solid, Color.Brown);
        }

        #region Overrides of View2DControl

        /// <summary>
        /// Unsubscribes from the view document before base disposal; the finally block makes base
        /// cleanup run even if this part throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    if (components != null)
                        components.Dispose();
                    if (viewDocument != null)
                    {
                        viewDocument.SelectingBaseObject -= OnSelectingBaseObject;
                        viewDocument.DeselectingBaseObject -= OnDeselectingBaseObject;
                    }
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        #endregion

        private void InitializeComponent()
        {
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // BarEditorControl
            // 
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Name = "BarEditorControl";
            this.Size = new System.Drawing.Size(148, 148);
            this.UserInteraction = true;
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Static readonly styles are built once, before any instance is constructed, and shared by
        /// every instance and every rebuild.
        /// </summary>
        private static readonly LineProperties _areaLineProps = BuildAreaLinePropeties();
        private static readonly HatchFillProperties _stdFillProps = BuildAreaFillProperties();

        private static readonly LineProperties _barLineProps = new LineProperties(0.18f, Color.Black);
        private static readonly HatchFillProperties _barFillProps = BuildBarFillProperties();
    }
}
