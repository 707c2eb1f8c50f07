#region using
using System.Windows.Forms;
using System.Drawing;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;

using Infragistics.Win.UltraWinTree;
#endregion
namespace Torvolio.CyGUI.Sketches
{
    /// <summary>
    ///  Sketch containing all dynamic sketch elements (text boxes and combo boxes)
    ///     - The sketch item consists of a control (text box or combo box) and a Sketch element
    ///     - The sketch item is appended to  sketchItemList
    ///     - The sketch element holds the position of the control.
    /// </summary>
    public class SketchDetails : SketchDynamic
    {
        #region Attributes
        /// <summary>
        /// The sketch this detail view copies from; items are cloned, so later changes to the
        /// source do not show here.
        /// </summary>
        private SketchDynamic detailSource;
        /// <summary> Scale of mDetailView to fit mZoom </summary>
        private double scaleFitZoomToDetail = 1;
        /// <summary> The SketchZoom item to which this view is fit </summary>
        private SketchZoom zoomItem;
        private Vector2 zoomOffset = new Vector2(0, 0);
        #endregion
        #region Constructor
        /// <summary>
        /// This constructor also runs the base constructor, which already wires the same mouse
        /// handlers, so they are detached before being wired again.
        /// </summary>
        public SketchDetails()
        {
            this.MouseMove -= new MouseEventHandler(Sketch_MouseMove);
            this.MouseDown -= new MouseEventHandler(Sketch_MouseDown);
            this.MouseMove += new MouseEventHandler(Sketch_MouseMove);
            this.MouseDown += new MouseEventHandler(Sketch_MouseDown);
            this.BackColor = Color.White;
        }
        /// <summary>
        ///  Creates a SketchDetail as a view of 'sourceSketch' inside zoom. 
        /// </summary>
        /// <param name="sourceSketch"> The sketch to be zoomed </param>
        /// <param name="zoom"> A pointer to the SketchZoom item to which we zoom </param>
        /// <seealso cref="SketchDynamic.CreateView"/>
        public void CreateView(SketchDynamic sourceSketch, SketchZoom zoom)
        {
            // Calculate overall size of detail view 
            // Adopt smaller size via scaleFitZoomToDetail

            if (this.Size.Height < this.Size.Width)
                scaleFitZoomToDetail = this.Size.Height / zoom.Radius;
            else
                scaleFitZoomToDetail = this.Size.Width / zoom.Radius;

            // Each item is copied through the SketchItem copy constructor, which clones its
            // element, so selection and select polygons are kept apart from the source.
            sketchItemList = new SketchItemList();
            foreach (SketchItem item in sourceSketch.ItemList)
                sketchItemList.Add(new SketchItem(item));

            detailSource = sourceSketch;
            // The offset is the zoom centre in scaled units, for example position (10, 5) at scale
            // 4 gives (40, 20).
            zoomOffset.x = zoom.Position.X * scaleFitZoomToDetail;
            zoomOffset.y = zoom.Position.Y * scaleFitZoomToDetail;
            zoomItem = zoom;
        }
        /// <summary>
        ///  Creates a SketchDetail as a view of 'sourceSketch' inside a rectangle. 
        /// </summary>
        /// <param name="sourceSketch"> The sketch to be zoomed </param>
        /// <param name="originWC"> The zoom center in world coordinates </param>
        /// <param name="radiusWC"> The zoom radius in world coordinates </param>
        /// <seealso cref="SketchDynamic.CreateView"/>
        public void CreateView(SketchDynamic sourceSketch, Vector2 originWC, double radiusWC)
        {
            // Calculate overall size of detail view 

            sketchItemList = new SketchItemList();
            foreach (SketchItem item in sourceSketch.ItemList)
                sketchItemList.Add(new SketchItem(item));

            detailSource = sourceSketch;
            // With no zoom item, OnPaint draws nothing beyond the base control; this overload only
            // sets the world window.
            zoomItem = null;

            CreateView(originWC, radiusWC);
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Unlike the base version, the scroll position is not subtracted and the first hit wins,
        /// not the last.
        /// </summary>
        public override SketchItem FindSketchItem(int mouseX, int mouseY)
        {
            double x = (double)mouseX;
            double y = (double)mouseY;
            Vector2 position = new Vector2(x, y);

            // Items whose select polygon has not been built yet by a draw are skipped.
            foreach (SketchItem skI in sketchItemList)
                if (skI.Element != null && skI.Element.SelectPoly != null)
                    if (skI.Element.SelectPoly.PointCount > 0)
                        if (skI.Element.SelectPoly.IsPointInside(position, true, true))
                            return skI;
            return null;
        }
        #endregion
        #region Protected Methods
        protected override void OnPaint(PaintEventArgs e)
        {
            // if sketch is empty: do nothing
            if (sketchItemList == null)
            {
                base.OnPaint(e);
                return;
            }

            // if no zoom defined: do nothing
            if (zoomItem == null)
            {
                base.OnPaint(e);
                return;
            }

            Rectangle setPaint = new System.Drawing.Rectangle(0, 0, this.Size.Width, this.Size.Height);
            // The clip keeps detail drawing inside the control when scaled items reach past its
            // edges.
            e.Graphics.SetClip(setPaint);
            foreach (SketchItem skI in sketchItemList)
                if (skI.Element != null)
                {
                    if (skI.Control != null)
                        // make sure focused items are marked as selected
                        if (skI.Element.Selectable)
                            skI.Element.Selected = skI.Control.Focused;

                    // Exact type checks: subclasses of these primitives are not drawn in the
                    // detail view.
                    if (skI.Element.GetType() == typeof(SketchPolygon))
                        ((SketchPolygon)skI.Element).DrawDetail(e.Graphics, scaleFitZoomToDetail, new Vector2(zoomItem.Position.X, zoomItem.Position.Y));
                    if (skI.Element.GetType() == typeof(SketchLine))
                        ((SketchLine)skI.Element).DrawDetail(e.Graphics, scaleFitZoomToDetail, new Vector2(zoomItem.Position.X, zoomItem.Position.Y));
                    if (skI.Element.GetType() == typeof(SketchMeasureLength))
                        ((SketchMeasureLength)skI.Element).DrawDetail(e.Graphics, scaleFitZoomToDetail, new Vector2(zoomItem.Position.X, zoomItem.Position.Y));
                    if (skI.Element.GetType() == typeof(SketchMeasureAngle))
                        ((SketchMeasureAngle)skI.Element).DrawDetail(e.Graphics, scaleFitZoomToDetail, new Vector2(zoomItem.Position.X, zoomItem.Position.Y));
                    if (skI.Element.GetType() == typeof(SketchMeasureHeight))
                        ((SketchMeasureHeight)skI.Element).DrawDetail(e.Graphics, scaleFitZoomToDetail, new Vector2(zoomItem.Position.X, zoomItem.Position.Y));
                    if (skI.Element.GetType() == typeof(SketchControl))
                        ((SketchControl)skI.Element).DrawDetail(e.Graphics, scaleFitZoomToDetail, new Vector2(zoomItem.Position.X, zoomItem.Position.Y));
                }
        }
        #endregion
    }
}
