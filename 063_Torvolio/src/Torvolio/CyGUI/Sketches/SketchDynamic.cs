/*
 * A scrollable Windows Forms control that draws sketch items, each a primitive with an optional
 * linked control, list index and tag. Recalc turns the world extent into a base polygon whose
 * transformation maps world coordinates onto the virtual pixel size; added primitives get that
 * transformation, and Draw passes it to every element. Each paint renders all items into a fresh
 * bitmap, refilling the selection polygons that FindSketchItem hit-tests, and draws it at the
 * scroll offset. Clicks focus the linked control, switch tab or dialog pages and raise the item's
 * click event.
 */
using System;

using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Sketches
{
    /// <summary>
    ///  Sketch containing all dynamic sketch elements (text boxes and combo boxes)
    ///     - The sketch item consists of a control (text box or combo box) and a Sketch element
    ///     - The sketch item is appended to  sketchItemList
    ///     - The sketch element holds the position of the control.
    /// </summary>
    public class SketchDynamic : ScrollableControl, ISketchDynamic, ISketch
    {
        /// <summary>
        /// Drawn before the dynamic items, so its elements end up beneath them; its elements are
        /// also disposed with this control.
        /// </summary>
        private readonly SketchItemList baseItemList = new SketchItemList();
        /// <summary>
        /// The reference is readonly but its x and y are changed in place by WorldWidth and
        /// WorldHeight; the world starts as 1 by 1.
        /// </summary>
        private readonly Vector2 worldSize = new Vector2(1, 1);
        /// <summary>
        /// Stays at the initial (0,0) because OnPaint only reassigns it when it already equals the
        /// scroll position.
        /// </summary>
        private Point lastScrollPosition = new Point(0, 0);
        private IContainer components;

        /// <summary>
        /// Indices returned by AddPrimitive are positions in this list; removing an item shifts
        /// later ones down by one. SketchDetails replaces the whole list with copies.
        /// </summary>
        protected SketchItemList sketchItemList = new SketchItemList();
        /// <summary>
        /// Its Transformation is the world-to-pixel mapping handed to added primitives and used by
        /// Draw; Draw dereferences it, so its callers check it for null first.
        /// </summary>
        private SketchPolygon baseSketch;
        /// <summary>
        /// Pixel size of the drawing buffer, which may exceed the visible Size; the VirtualSize
        /// setter also sets AutoScrollMinSize so scrollbars appear.
        /// </summary>
        private Size virtualSize;

        /// <summary>
        /// When null, Recalc leaves the world rectangle with a corner at (0,0); otherwise the
        /// rectangle is centered on this point.
        /// </summary>
        private Vector2 worldOrigin;
        /// <summary>
        /// Replaced on every paint by CreateBuffer, which disposes the previous bitmap first.
        /// </summary>
        private Bitmap sketchBuffer;

        /// <summary>
        /// True until InitLayout; while set, Recalc does nothing, so world property changes only
        /// store their values until layout builds the base sketch.
        /// </summary>
        private bool initPending = true;
        private readonly string unitName = string.Empty;
        private int decimalPlaces = 2;
        private readonly double unitFactor;
        private ToolTip toolTip;

        /// <summary>
        /// The style flags make the control paint itself, double buffered, and repaint on resize;
        /// the presentation unit from the global configuration fixes the unit token, factor and
        /// default decimal places before the designer setup runs.
        /// </summary>
        public SketchDynamic()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);

            Unit dobjAppUnit = GetAppUnit();

            decimalPlaces = dobjAppUnit.PresentationDescription.DecimalPlaces;
            unitName = dobjAppUnit.PresentationDescription.Token;		// e.g. m for Meter
            unitFactor = dobjAppUnit.PresentationDescription.Factor;		// e.g. 1000 if smallest physical unit is mm

            InitializeComponent();
        }
        protected override void Dispose(bool disposing)
        {
            try
            {
                // Only when disposing: releases the container and with it the tooltip, the buffer
                // bitmap and the elements of both item lists; controls linked to items are left
                // alone.
                if (disposing)
                {
                    if (components != null)
                        components.Dispose();

                    if (sketchBuffer != null)
                        sketchBuffer.Dispose();

                    foreach (SketchItem item in sketchItemList)
                        if (item.Element != null)
                            item.Element.Dispose();

                    foreach (SketchItem item in baseItemList)
                        if (item.Element != null)
                            item.Element.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        #region public methods
        public void AddBitmap(Bitmap image)
        {
        }
        /// <summary>
        /// The public overloads all forward to the private AddPrimitive, using -1 for no combo
        /// entry and null for no control or tag.
        /// </summary>
        public int AddPrimitive(SketchPrimitive primitive, Control control, int controlListIndex)
        {
            return AddPrimitive(primitive, control, controlListIndex, null);
        }
        public int AddPrimitive(SketchPrimitive primitive, Control control)
        {
            return AddPrimitive(primitive, control, -1, null);
        }
        public int AddPrimitive(SketchPrimitive primitive, object tag)
        {
            return AddPrimitive(primitive, null, -1, tag);
        }
        public int AddPrimitive(SketchPrimitive primitive)
        {
            return AddPrimitive(primitive, null, -1, null);
        }
        /// <summary>
        ///  Clears the sketch.
        /// </summary>
        /// <param name="includeBase"> true/false = all/only dynamic items are deleted</param>
        /// <seealso cref="AddPrimitive(SketchPrimitive)"/>
        public void Clear(bool includeBase)
        {
            sketchItemList.Clear();
            Invalidate();

            // Dropping the base lets the next SketchPolygon passed to AddPrimitive become the new
            // base.
            if (includeBase)
                baseSketch = null;
        }
        /// <summary>
        ///  Removes an item at a given index
        /// </summary>
        /// <param name="index"> item index </param>
        /// <returns> true, if item exists </returns>
        public bool RemovePrimitive(int index)
        {
            // Any existing item is removed, whether or not it has an element.
            if (index >= 0 && index < sketchItemList.Count)
            {
                sketchItemList.Remove(sketchItemList[index]);

                Invalidate();
                return true;
            }
            else
                return false;
        }
        /// <summary>
        /// Removes only the first item whose element is this same instance, and unlike the index
        /// overload it does not invalidate, so the change shows at the next repaint.
        /// </summary>
        public bool RemovePrimitive(SketchPrimitive item)
        {
            if (item == null)
                return false;

            for (int i = 0; i < sketchItemList.Count; i++)
            {
                if (sketchItemList[i].Element == item)
                {
                    sketchItemList.Remove(sketchItemList[i]);
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Refreshes the sketch
        /// </summary>
        public void ShowAll()
        {
            Invalidate();
        }
        /// <summary>
        /// Selects every item whose control is the given one and deselects the rest; for selectable
        /// items that have a control, the next paint replaces this flag with the focus state.
        /// </summary>
        public void SelectSketchItem(Control control, Color color)
        {
            foreach (SketchItem item in sketchItemList)
                if (item.Element != null)
                {
                    if (item.Control == control)
                        item.Element.Selected = true;
                    else
                        item.Element.Selected = false;
                }
            Invalidate();
        }
        public SketchItem GetItem(int index)
        {
            if (index >= 0 && index < sketchItemList.Count)
                return sketchItemList[index];
            return null;
        }
        /// <summary>
        ///  Zommes at a certain world position
        /// </summary>
        /// <param name="zoom"> The zoom details (position and radius) </param>
        public void ZoomAt(SketchZoom zoom)
        {
            // A zero or negative radius is ignored; the zoom is added as an item with no control
            // or tag, so it is drawn but clicks on it are ignored.
            if (zoom.Radius > 0.0f)
                sketchItemList.Add(new SketchItem(zoom, null));
        }
        /// <summary>
        ///  Zooms to a virtual boundary size enlarged by 'border' percent
        /// </summary>
        public void ZoomAll(double border)
        {
            // Sentinel bounds: if no element returns a box, the width stays at -2e99, the check
            // below fails and the world extent is left unchanged.
            Vector2 min = new Vector2(1e+99, 1e+99);
            Vector2 max = new Vector2(-1e+99, -1e+99);
            foreach (SketchItem si in this.ItemList)
            {
                // Items without an element have no box and are skipped.
                BBox2 bbox = si.Element != null ? si.Element.GetBox() : null;
                if (bbox != null)
                {
                    min.x = Math.Min(min.x, bbox.min.x);
                    min.y = Math.Min(min.y, bbox.min.y);
                    max.x = Math.Max(max.x, bbox.max.x);
                    max.y = Math.Max(max.y, bbox.max.y);
                }
            }
            double ww = max.x - min.x;
            double wh = max.y - min.y;

            if (Math.Abs(ww) < 1e+99)
            {
                // E.g. boxes spanning x 0..10 and y 0..4 with border 10 give factor 1.1, a world
                // of 11 by 4.4 and origin (5,2); each setter calls Recalc, and the last one builds
                // the base from all three values.
                double factor = 1.0 + border / 100.0;
                this.WorldWidth = ww * factor;
                this.WorldHeight = wh * factor;
                WorldOrigin = (min + max) * 0.5f;
            }
        }
        /// <summary>
        ///  Calculates the zoom factor to see an entire drawing    
        /// </summary>
        public double GetZoomFactor()
        {
            Vector2 min = new Vector2(1e+99, 1e+99);
            Vector2 max = new Vector2(-1e+99, -1e+99);
            foreach (SketchItem si in this.ItemList)
            {
                BBox2 bbox = si.Element != null ? si.Element.GetBox() : null;
                if (bbox != null)
                {
                    min.x = Math.Min(min.x, bbox.min.x);
                    min.y = Math.Min(min.y, bbox.min.y);
                    max.x = Math.Max(max.x, bbox.max.x);
                    max.y = Math.Max(max.y, bbox.max.y);
                }
            }
            double ww = max.x - min.x;
            double wh = max.y - min.y;
            // Mean of the overall width and height, e.g. 10 and 4 give 7; with no boxes the
            // sentinels make this -2e99.
            return (ww + wh) * 0.5f;
        }
        /// <summary>
        ///   Fills the entire sketch with the sketch item to be shown.
        /// </summary>
        public void CreateView(Vector2 originWC, double radiusWC)
        {
            // Define sketch plane to fit radius
            this.WorldWidth = 2.0f * radiusWC;
            // A square world of side twice the radius centered on the origin, e.g. radius 5 at
            // (1,1) spans -4..6 on both axes.
            this.WorldHeight = 2.0f * radiusWC;

            this.WorldOrigin = new Vector2(originWC);
        }
        public SketchItemList GetPrimitives()
        {
            return sketchItemList;
        }
        public virtual SketchItem FindSketchItem(int mouseX, int mouseY)
        {
            SketchItemList localItem = new SketchItemList();

            // AutoScrollPosition is negative once scrolled, so subtracting it maps the client
            // point into buffer pixels, e.g. mouse y 10 with the view scrolled down 30 gives 40.
            double x = (double)mouseX - (double)this.AutoScrollPosition.X;
            double y = (double)mouseY - (double)this.AutoScrollPosition.Y;
            Vector2 position = new Vector2(x, y);

            // Selection polygons are filled by the elements while drawing, so items not yet
            // painted have none and are skipped.
            foreach (SketchItem skI in sketchItemList)
                if (skI.Element != null && skI.Element.SelectPoly != null)
                    if (skI.Element.SelectPoly.PointCount > 0)
                        if (skI.Element.SelectPoly.IsPointInside(position, true, true))
                        {
                            localItem.Add(skI);
                        }
            // Returns the last hit, which is the item drawn on top since Draw paints the list in
            // order.
            if (localItem.Count >= 1)
                return localItem[localItem.Count - 1];
            return null;
        }
        public Bitmap CreateBitmap(int width, int height)
        {
            if (baseSketch == null)
                return null;

            // Temporarily swaps the virtual size and base transformation to the requested size,
            // renders, then restores both so the on-screen view is unaffected; the caller owns the
            // returned bitmap.
            Size displayed = this.virtualSize;
            this.virtualSize.Width = width;
            this.virtualSize.Height = height;
            baseSketch.SetTransformation(virtualSize, false);

            Bitmap image = new Bitmap(virtualSize.Width, virtualSize.Height);
            Draw(image);

            virtualSize = displayed;
            baseSketch.SetTransformation(virtualSize, false);
            return image;
        }
        #endregion
        protected override void InitLayout()
        {
            // Define virtual size of the sketch
            virtualSize = this.Size;

            // Must be cleared before Recalc, which otherwise does nothing.
            initPending = false;

            // A placeholder base polygon; Recalc then replaces it with the configured world extent.
            Vector2List coordinates = new Vector2List(4);
            coordinates.Add(new Vector2(0, 0));
            coordinates.Add(new Vector2(0, 1));
            coordinates.Add(new Vector2(1, 1));
            coordinates.Add(new Vector2(1, 0));
            Poly2 poly = new Poly2(coordinates);

            BaseSketch = new SketchPolygon(this, poly);
            Recalc();
            base.InitLayout();
        }
        #region Protected methods
        /// <summary>
        /// Derived views can override this to react to clicks; the default raises the item's
        /// ItemClicked event.
        /// </summary>
        protected virtual void OnItemClicked(SketchItem item)
        {
            if (item == null)
                return;

            item.FireClickedEvent();
        }
        #endregion

        #region Private methods
        private int AddPrimitive(SketchPrimitive primitive, Control control, int controlListIndex, object tag)
        {
            // With a base, the primitive shares its transformation; without one, the first
            // SketchPolygon becomes the base, sized from the control's Size rather than the
            // virtual size, and other primitives get no transformation.
            if (baseSketch != null)
                primitive.Transformation = baseSketch.Transformation;
            else
                if (primitive.GetType() == typeof(SketchPolygon))
                {
                    baseSketch = (SketchPolygon)primitive;
                    baseSketch.SetTransformation(this.Size);
                }

            SketchItem item = new SketchItem(primitive, control, controlListIndex, tag);

            sketchItemList.Add(item);

            Invalidate();
            // Returns the new item's index.
            return sketchItemList.Count - 1;
        }
        /// <summary>
        ///  Buffers the whole sketch
        /// </summary>
        /// <remarks> Includes SketchBitmaps</remarks>
        private void CreateBuffer()
        {
            // Create the sketch
            if (baseSketch == null)
                return;

            if (sketchBuffer != null)
                sketchBuffer.Dispose();
            sketchBuffer = new Bitmap(virtualSize.Width, virtualSize.Height);
            Draw(sketchBuffer);
        }
        private void Draw(Bitmap image)
        {
            if (image == null)
                return;

            image.MakeTransparent(this.BackColor);
            Graphics g = Graphics.FromImage(image);
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;

            // A background image is stretched to the full virtual size.
            if (BackgroundImage != null)
                g.DrawImage(BackgroundImage, 0, 0, virtualSize.Width, virtualSize.Height);

            // base sketch
            foreach (SketchItem item in baseItemList)
                item.Element.Draw(g, baseSketch.Transformation);

            // dynamic items
            foreach (SketchItem item in sketchItemList)
            {
                if (item.Element != null)
                {
                    if (item.Control != null)
                        // make sure focused items are marked as selected
                        if (item.Element.Selectable)
                        {
                            // For items bound to a combo entry, the item counts as selected only
                            // while the combo is focused and showing that entry, so several items
                            // sharing one combo each highlight for their own entry.
                            if (item.ControlListIndex < 0)
                                item.Element.Selected = item.Control.Focused;
                            else
                                item.Element.Selected = item.Control.Focused && (item.ControlListIndex == item.ControlSelectedIndex);
                        }

                    item.Element.Draw(g, baseSketch.Transformation);
                }
                else
                    if (item.Control != null)
                    {
                        // Items with only a control are plain labels drawn at their position in
                        // pixels, without the world transformation; the measured text size is
                        // stored back on the item.
                        if (item.Control.Enabled)
                            g.DrawString(item.Text, item.Font, Brushes.Blue, (int)item.Position.x, (int)item.Position.y);
                        else
                            g.DrawString(item.Text, item.Font, Brushes.Gray, (int)item.Position.x, (int)item.Position.y);

                        SizeF size = g.MeasureString(item.Text, item.Font);
                        item.Size = new Vector2(size.Width, size.Height);
                    }
            }
            g.Dispose();
        }
        private void Recalc()
        {
            // E.g. a world 10 by 4 with origin (0,0) gives a rectangle from (-5,-2) to (5,2). A
            // new base polygon is made on each call, and Draw always uses the current base
            // transformation.
            if (!initPending)
            {
                // Create sketch Definition of global coordinates
                Vector2List coordinates = new Vector2List(4);        // Number of initial coordinates
                coordinates.Add(new Vector2(0, 0));		// 1. Edg
                coordinates.Add(new Vector2(worldSize.x, 0));	// 2. Edg
                coordinates.Add(new Vector2(worldSize.x, worldSize.y));	// 3. Edg
                coordinates.Add(new Vector2(0, worldSize.y));	// 4. Edg
                Poly2 poly = new Poly2(coordinates);

                // Apply origin 
                if (worldOrigin != null)
                {
                    double transX = worldOrigin.x - 0.5f * worldSize.x;
                    double transY = worldOrigin.y - 0.5f * worldSize.y;
                    poly.Translate(transX, transY);
                }

                // Create sketch 
                baseSketch = new SketchPolygon(this, poly);

                // Initialize coordinate transformation
                baseSketch.SetTransformation(virtualSize);
            }
        }
        private Unit GetAppUnit()
        {
            try
            {
                // Uses the configured unit at index 1; any exception while reading the
                // configuration yields a dummy unit.
                if (GlobalConfig.Units != null && GlobalConfig.Units.Length > 0)
                    return (Unit)GlobalConfig.Units[1].Clone();
                else
                    return Unit.CreateDummyUnit();
            }
            catch
            {
                return Unit.CreateDummyUnit();
            }
        }
        /// <summary>
        /// The tooltip is created inside the components container, so disposing the container
        /// releases it; SketchDetails detaches and rewires the mouse handlers wired here.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.SuspendLayout();
            // 
            // toolTip
            // 
            this.toolTip.AutoPopDelay = 5000;
            this.toolTip.InitialDelay = 0;
            this.toolTip.ReshowDelay = 100;
            // 
            // SketchDynamic
            // 
            this.BackColor = System.Drawing.Color.White;
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Sketch_MouseDown);
            this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.Sketch_MouseMove);
            this.ResumeLayout(false);

        }
        #endregion
        #region Sketch events
        protected override void OnPaint(PaintEventArgs e)
        {
            // The buffer is rebuilt on every paint and drawn at the scroll offset so the
            // scrolled-in part of the virtual area shows.
            e.Graphics.Clear(this.BackColor);

            // first time: draw sketch items
            this.CreateBuffer();
            if (sketchBuffer != null)
                e.Graphics.DrawImage(sketchBuffer, AutoScrollPosition.X, AutoScrollPosition.Y);

            // paint 3d frame as long as the AutoScrollPosition is unchanged
            if (lastScrollPosition == AutoScrollPosition)
            {
                // Because lastScrollPosition is only reassigned when it already matches, the frame
                // is drawn only while the scroll position is at (0,0).
                Rectangle r = new Rectangle(0, 0, this.Size.Width, this.Size.Height);
                ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.Flat);
                lastScrollPosition = AutoScrollPosition;
            }
        }
        protected void Sketch_MouseDown(object sender, MouseEventArgs e)
        {
            SketchItem item = FindSketchItem(e.X, e.Y);
            if (item != null)
            {
                // Items with neither a control nor a tag, such as zoom items, ignore clicks.
                if (item.Control == null && item.Tag == null)
                    return;
                // A dialog page is selected in its parent page container instead of focused;
                // failures are logged and the click event is not raised.
                if (item.Control is Base.CyUserDialogPage)
                {
                    try
                    {
                        Base.CyUserDialogPage cyUserDialogPage = item.Control as Base.CyUserDialogPage;
                        if (cyUserDialogPage != null)
                        {
                            Base.CyPageNode pageNode = cyUserDialogPage.PageNode;
                            if (pageNode.Parent.DialogPage != null)
                                pageNode.Parent.DialogPage.PageNode.DialogPageContainer.SelectedPageNode = pageNode;
                        }
                    }
                    catch (Exception exception)
                    {
                        Logging.Log(this, "Sketch_MouseDown", exception, LoggingType.Error);
                    }
                    return;
                }
                // Switches to the tab holding the control first, so Focus can reach a control on a
                // hidden tab.
                if (item.Control != null && item.Control.Parent is TabPage)
                {
                    TabPage tabPage = item.Control.Parent as TabPage;
                    TabControl tabControl = tabPage != null ? tabPage.Parent as TabControl : null;
                    if (tabPage != null && tabControl != null)
                        tabControl.SelectedTab = tabPage;
                }
                if (item.Control != null) 
                    item.Control.Focus();
                // Puts the combo on this item's entry, which Draw then uses to highlight the item.
                if (item.ControlListIndex >= 0) 
                    item.ControlSelectedIndex = item.ControlListIndex;
                OnItemClicked(item);
                // Repaint so Draw picks up the new focus and combo state as selection.
                Invalidate();
            }
        }
        protected void Sketch_MouseMove(object sender, MouseEventArgs e)
        {
            // FindSketchItem only returns items with an element, so item.Element is non-null
            // below.
            SketchItem item = FindSketchItem(e.X, e.Y);
            if (item != null)
            {
                if (item.Control is Base.CyUserDialogPage)
                {
                    try
                    {
                        Base.CyUserDialogPage cyUserDialogPage = item.Control as Base.CyUserDialogPage;
                        if (cyUserDialogPage != null)
                            this.toolTip.SetToolTip(this, cyUserDialogPage.Text);
                    }
                    catch (Exception exception)
                    {
                        Logging.Log(this, "Sketch_MouseMove", exception, LoggingType.Error);
                    }
                }
                // Clickable items show the hand cursor and keep any tooltip already set.
                if (item.Control != null || item.Tag != null)
                {
                    this.Cursor = Cursors.Hand;
                    return;
                }
                else
                    if (item.Control == null && item.Element.ToolTipText != null)
                    {
                        toolTip.SetToolTip(this, item.Element.ToolTipText);
                        this.Cursor = Cursors.Default;
                        return;
                    }
            }
            // Reached when nothing is hit or the hit has no control, tag or tooltip text: the
            // cursor is reset and all tooltips removed.
            this.Cursor = Cursors.Default;
            toolTip.RemoveAll();
        }
        #endregion
        #region Properties
        /// <summary> The 3D base plane of the sketch </summary>
        [Browsable(false)]
        public SketchPolygon BaseSketch { set { baseSketch = value; if (baseSketch != null) baseSketch.SetTransformation(virtualSize); } get { return baseSketch; } }

        [Browsable(false)]
        public int ItemCount { get { return sketchItemList.Count; } }
        [Browsable(false)]
        public SketchItemList ItemList { get { return sketchItemList; } }
        /// <summary>
        /// The virtual size of the control
        /// </summary>
        [Category("Sketch")]
        [Browsable(true)]
        [Description("The virtual size of the control which may be larger than 'Size'.")]
        public Size VirtualSize { set { virtualSize = value; this.AutoScrollMinSize = virtualSize; } get { return virtualSize; } }

        /// <summary>
        /// The width of the control
        /// </summary>
        [Category("Sketch")]
        [Browsable(true)]
        [Description("The world width of the control.")]
        [DefaultValue(1.0)]
        public double WorldWidth { set { worldSize.x = value; Recalc(); } get { return worldSize.x; } }
        /// <summary>
        /// The height of the control
        /// </summary>
        [Category("Sketch")]
        [Browsable(true)]
        [Description("The world height of the control.")]
        [DefaultValue(1.0)]
        public double WorldHeight { set { worldSize.y = value; Recalc(); } get { return worldSize.y; } }

        /// <summary>
        /// The origin of the control
        /// </summary>
        [Category("Sketch")]
        [Browsable(true)]
        [Description("The world origin of the control.")]
        [DefaultValue(null)]
        public Vector2 WorldOrigin { set { worldOrigin = value; Recalc(); } get { return worldOrigin; } }

        [Browsable(false)]
        public string UnitName { get { return unitName; } }
        [Browsable(false)]
        public double UnitFactor { get { return unitFactor; } }
        /// <summary>
        /// The number of decimal places to be shown
        /// </summary>
        [Category("Sketch")]
        [Browsable(true)]
        [Description("The number of decimal places to be shown.")]
        [DefaultValue(2)]
        public int DecimalPlaces { set { decimalPlaces = value; } get { return decimalPlaces; } }
        #endregion
		/// <summary>
		/// The explicit interface member reports the visible Size, not the virtual size.
		/// </summary>
		Size ISketchDynamic.Size { get { return this.Size; } }
	}
}
