using System;
using System.Drawing;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyGUI.Sketches
{
    /// <summary>
    /// base class for sketch-items, which are drawn into a sketch.
    /// </summary>
    public abstract class SketchPrimitive : ICloneable, IDisposable
    {
        #region Member Variables

        /// <summary>
        /// the parentSketch.
        /// </summary>
        protected ISketchDynamic parent;

        /// <summary>
        /// the sketch-transformation to visualize the round or straight segment lines in the correct camera.
        /// </summary>
        protected SketchTransformation transformation = new SketchTransformation();

        /// <summary>
        /// the properties of the drawn line.
        /// </summary>
        protected LineProperties lineProps;

        /// <summary>
        /// if set, the item is drawn hilighted.
        /// </summary>
        protected bool selected;

        /// <summary>
        /// whether this SketchItem can be selected in the DynamicSketch.
        /// </summary>
        protected bool selectable = true;

        /// <summary>
        /// polygon for mouse-detection.
        /// </summary>
        protected Poly2 selectPoly = new Poly2(4, true);

        /// <summary>
        /// the tooltip shown to the user when the mouse hovers over the polygon
        /// </summary>
        private string m_toolTipText;

        /// <summary>
        /// -1 means no ID has been given.
        /// </summary>
        private int m_elementId = -1;

        private bool m_disposed;

        #endregion

        #region Ctor

        public SketchPrimitive(ISketchDynamic parentSketch)
        {
            this.parent = parentSketch;
            this.lineProps = new LineProperties();
        }

        #endregion

        #region IDisposable Implementation


        /// <summary>
        /// Releases all resources used by this object.
        /// </summary>
        /// <param name="disposing">True, if unmanaged resources should be released, too.</param>
        protected virtual void Dispose(bool disposing)
        {
            // The base releases only lineProps; subclasses release their own resources and then
            // call this method.
            if (!m_disposed)
            {
                if (disposing && this.lineProps != null)
                {
                    this.lineProps.Dispose();
                }
            }
            // This is set even for a finalizer-style call, so later calls never release anything.
            m_disposed = true;
        }

        /// <summary>
        /// GC.SuppressFinalize is not called here.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

        #endregion

        #region ICloneable Implementation
        public abstract object Clone();

        #endregion

        #region Public Functions(Abstract)

        /// <summary>
        /// returns the axes-aligned bounding rectangle of this SketchItem.
        /// </summary>
        /// <returns>an Rectangle2D.</returns>
        public virtual BBox2 GetBox()
        {
            return null;
        }


        /// <summary>
        /// draws the sketchItem into the specified graphics path.
        /// </summary>
        /// <param name="g">the graphics to draw into</param>
        public abstract void Draw(Graphics g, SketchTransformation trans);

        #endregion

        #region Public Functions

        /// <summary>
        /// draws the sketchItem into the specified graphics path.
        /// </summary>
        /// <param name="g">the graphics to draw into</param>
        public void DrawDetail(Graphics g, double scaleFactor, Vector2 pos)
        {
            // temporarily create sketch transformation for zoomed detail
            SketchTransformation trans = new SketchTransformation(this.transformation);
            // A copy is used so zooming for the detail leaves the item's own transformation
            // unchanged.
            trans.SetZoomFactor(pos, scaleFactor);

            // draw the detail
            Draw(g, trans);
        }

        #endregion

        #region File IO

        protected virtual void CopyValues(SketchPrimitive destination)
        {
            destination.lineProps.CopyValuesFrom(this.lineProps);
            destination.selected = this.selected;
            // The clone gets its own copy of the transformation, so changing its zoom does not
            // affect the source item.
            destination.transformation = new SketchTransformation(this.transformation);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the SketchTransformation for transforming this item's coordinates into window-coordinates.
        /// </summary>
        /// <value>The new SketchTransformationValue.</value>
        public SketchTransformation Transformation
        {
            get { return transformation; }
            set { transformation = value; }
        }

        /// <summary>
        /// Gets the LineProperties of this drawed item.
        /// </summary>
        public LineProperties LineProps
        {
            get { return lineProps; }
        }

        /// <summary>
        /// true, when this item is selected and hence should be drawn red.
        /// </summary>
        public bool Selected
        {
            get { return selected; }
            set { selected = value; }
        }

        /// <summary>
        /// true, when this item can be selected at all.
        /// </summary>
        public bool Selectable
        {
            get { return this.selectable; }
            set { this.selectable = value; }
        }

        /// <summary>
        /// gets the polygon for mouse-detection.
        /// </summary>
        public Poly2 SelectPoly
        {
            get { return this.selectPoly; }
        }


        /// <summary>
        /// gets or sets the text of the tootltip (this cannot be in ISelectable, because we need it in the EventArgs)
        /// </summary>
        public string ToolTipText
        {
            get { return this.m_toolTipText; }
            set { this.m_toolTipText = value; }
        }


        /// <summary>
        /// gets or sets the unique ID of this sketch item.
        /// </summary>
        public int ElementID
        {
            get { return this.m_elementId; }
            set { this.m_elementId = value; }
        }

        #endregion
    }
}
