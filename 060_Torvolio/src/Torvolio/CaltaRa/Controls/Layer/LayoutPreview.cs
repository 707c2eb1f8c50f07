/*
 * Shows a preview of a layout's layers and reports which layer the user clicks. Assigning the
 * layout properties, or loading the control, clears the view, adds the preview objects those
 * properties build for the current aspect ratio and rotation setting, and zooms to their bounding
 * box. A mouse press is mapped from screen to view coordinates and handed to the same properties
 * for a hit test, which raises LayerSelected. Before each paint, every object that has a fill gets
 * an unrotated copy of that fill with symbols not drawn as hatch.
 */
using System;
using Torvolio.CyCore.V2D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using System.ComponentModel;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Controls.Layer
{
    public class LayoutPreview : View2DControl
    {
        /// <summary>
        /// Source of both the preview geometry and the click hit test; while it is null,
        /// UpdateContent leaves the view as it is and clicks are ignored.
        /// </summary>
        private BaseLayoutProperties layoutProperties;

        public event EventHandler LayerSelected;

        public LayoutPreview()
        {
            InitializeComponent();
            DrawGraphics = true;
        }


        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BaseLayoutProperties LayoutProperties
        {
            set
            {
                layoutProperties = value;
                UpdateContent();
            }
        }

        /// <summary>
        /// Read only when UpdateContent runs, so a change takes effect the next time
        /// LayoutProperties is assigned or the control loads.
        /// </summary>
        public bool AdjustRatio = false;

        public bool IgnoreRotation { get; set; }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            MouseDown += LayoutPreview_MouseDown;
            UpdateContent();
        }

        void LayoutPreview_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (viewMap == null)
            {
                return;
            }

            Torvolio.CyMath.Vector2 v = viewMap.DCtoViewManC(new System.Drawing.Point(e.X, e.Y));
            if (layoutProperties != null)
            {
                BaseLayer layer = layoutProperties.GetPreviewLayerByPos(v);
                if (layer != null && LayerSelected != null)
                {
                    // The hit layer is passed as sender and the mouse args as event args, so
                    // handlers must cast sender to BaseLayer to use it.
                    LayerSelected(layer, e);
                }
            }
        }

        private void UpdateContent()
        {
            if (layoutProperties == null)
            {
                return;
            }

            // Updates stay suspended while the view is rebuilt; the finally block re-enables them
            // even when building throws, and such a failure is only logged.
            base.DisableUpdate();
            try
            {
                base.ClearView();
                // With AdjustRatio the ratio is width over height in double arithmetic, e.g. 300
                // by 150 pixels gives 2.0; otherwise it is 1. A Height of 0 gives an infinite or
                // NaN ratio rather than an exception.
                V2DObjectList objects = layoutProperties.GetPreviewV2DObjects((AdjustRatio == true) ? (double)Width / (double)Height : 1f, IgnoreRotation);
                base.Add(objects);

                if (viewMap != null)
                {
                    viewMap.ZoomRect(objects.GetBoundingBox());
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc);
            }
            finally
            {
                EnableUpdate();
            }
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LayoutPreview));
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            SuspendLayout();
            // 
            // LayoutPreview
            // 
            this.Cursor = System.Windows.Forms.Cursors.Hand;
            this.Name = "LayoutPreview";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            ResumeLayout(false);
        }

        protected override void DrawToGraphics(System.Drawing.Graphics g, System.Drawing.Rectangle clipRectangle)
        {
            foreach (Torvolio.CyCore.Collections.BaseObjectV2DObjectListPair item in viewMap.ViewMan2D.ObjectV2DDictionary)
            {
                foreach (V2DObject obj in item.Value)
                {
                    if (obj.FillProps != null)
                    {
                        // The fill is replaced by a new HatchFillProperties built from the old
                        // one, and only the new object's Rotation and SymbolAsHatchure are
                        // changed.
                        obj.FillProps = new Torvolio.CyCore.Hatchures.HatchFillProperties(obj.FillProps);
                        obj.FillProps.Rotation = 0;
                        obj.FillProps.SymbolAsHatchure = false;
                    }
                }
            }
            base.DrawToGraphics(g, clipRectangle);
        }
    }
}
