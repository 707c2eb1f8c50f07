/*
 * Hosts a CyCore 2D drawing inside a WinForms user control. A View2DPsiImage backend is built
 * lazily from the control's size, on layout or on the first paint, and callers then add polylines,
 * lines and dimension measures, which become BaseObjects inserted into that backend's document.
 * Mouse, wheel and key input is forwarded to the backend's ViewMap. A left-button drag pushes a
 * rectangle zoom tool, and wheel or key input that moves the view schedules a one-shot repaint
 * through timer2. The last requested zoom rectangle is kept in zoomRect and applied again whenever
 * the view is rebuilt or resized, and most public members do nothing, or return null or 0, until
 * view_123d exists.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix.DortaRo.V2D
{
    /// <summary>
    /// ViewManGraphics-User Control 
    /// </summary>
    public class View2DPreviewCrtl : UserControl
    {
        #region delegates

        /// <summary>
        /// Raised by InitView after every type in the new view's Visibility has been hidden, so
        /// subscribers choose which types to show; sender is passed as null.
        /// </summary>
        public delegate void OnInitDrawingEventHandler(Visibility visi, object sender);
        public event OnInitDrawingEventHandler OnInitDrawing;

        #endregion

        #region memer
        /// <summary>
        /// Rendering backend that owns the document, ViewMan and ViewMap. It is null until InitView
        /// builds it, and each rebuild replaces it with a fresh instance that has its own new
        /// document.
        /// </summary>
        View2DPsiImage view_123d;
        /// <summary>
        /// Copy of the last rectangle passed to ZoomRect; null means show everything.
        /// ZoomRecInternal applies it again after a rebuild or resize.
        /// </summary>
        BBox2 zoomRect;

        /// <summary>
        /// True while the control holds focus (set in Enter, cleared in Leave); a drag only starts
        /// a rectangle zoom while it is set.
        /// </summary>
        bool clickable;
        /// <summary>
        /// Set on mouse press and cleared on release, on Leave and by the first qualifying drag
        /// move, so one press pushes at most one zoom tool.
        /// </summary>
        bool isMouseDown;

        int measureCount;
        private System.ComponentModel.IContainer components;

        private Timer timer1;
        private Timer timer2;
        #endregion
        /// <summary>
        /// Input handlers are wired here; SizeChanged, Enter, Leave and the timer ticks are wired
        /// in InitializeComponent.
        /// </summary>
        public View2DPreviewCrtl()
        {
            InitializeComponent();

            this.MouseWheel += new MouseEventHandler(View2DPreview_MouseWheel);
            this.KeyDown += new KeyEventHandler(View2DPreview_KeyDown);
            this.KeyUp += new KeyEventHandler(View2DPreview_KeyUp);
            this.MouseDown += new MouseEventHandler(View2DPreview_MouseDown);
            this.MouseUp += new MouseEventHandler(View2DPreview_MouseUp);
            this.MouseEnter += new EventHandler(View2DPreview_MouseEnter);
            this.MouseLeave += new EventHandler(View2DPreview_MouseLeave);
            this.MouseMove += new MouseEventHandler(View2DPreview_MouseMove);
        }

        #region Events
        /// <summary>
        /// Paint doubles as a retry point for initialisation: if layout ran while the control had
        /// no size, view_123d is still null and InitView is attempted again here. Exceptions are
        /// logged by stack trace at debug level and never rethrown.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            try
            {
                if (e == null)
                    return;

                base.OnPaint(e);

                if (view_123d == null)
                {
                    InitView();
                }
                if (ViewMap != null)
                {
                    ViewMap.OnPaint(this, e);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
        }

        protected override void InitLayout()
        {
            // The backend is built before base layout runs, so it exists before the first paint
            // whenever the control already has a size.
            InitView();
            base.InitLayout();
        }
        #endregion


        /// <value>Return the current ViewMan</value>
        public ViewMan ViewMan
        {
            get
            {
                if (view_123d == null)
                {
                    return null;
                }
                return view_123d.ViewMan;
            }
        }
        /// <value>Return the current ViewMap</value>
        public ViewMapGeo ViewMap
        {
            get
            {
                if (view_123d == null)
                {
                    return null;
                }
                return view_123d.ViewMap;
            }
        }

        /// <summary>
        /// Funktion zur Initialisierung
        /// </summary>
        public bool InitView()
        {
            try
            {
                Size temp = this.Size;
                // Returns false and leaves any existing view untouched when the control is smaller
                // than 1 pixel in either direction.
                if ((this.Size.Width < 1) || (this.Size.Height < 1))
                {
                    return false;
                }

                if (view_123d != null)
                {
                    // An existing view is kept, and false returned, when its client width or its
                    // client height is within one pixel of the control's size; the backend is
                    // rebuilt only when both differ. Example: old view 200x100, control now
                    // 200x150, so the old view is kept.
                    if ((Math.Abs(view_123d.ClientRectangle.Width - this.Size.Width) < 1)
                        || (Math.Abs(view_123d.ClientRectangle.Height - this.Size.Height) < 1))
                    {
                        return false;
                    }
                }

                int Width = this.Size.Width;
                int Height = this.Size.Height;

                if ((Width < 1) || (Height < 1))
                {
                    return false;
                }

                // The world box is the unit cube from 0 to 1 on each axis, and the device
                // rectangle spans the control's full size. The new instance replaces the previous
                // backend, so objects added to the old document are not carried over.
                view_123d = new View2DPsiImage(this, new BBox3(0.0, 0.0, 0.0, 1.0, 1.0, 1.0), new Rectangle(0, 0, Width, Height));

                // A missing ViewMan, Visibility or ViewMap makes InitView return false, but
                // view_123d already holds the new instance at that point.
                if (view_123d.ViewMan == null)
                {
                    return false;
                }

                if (view_123d.ViewMan.ViewVisibilities == null)
                {
                    return false;
                }

                if (view_123d.ViewMap == null)
                {
                    return false;
                }

                view_123d.ViewMan.Scale = 20.0;

                Visibility visi = view_123d.ViewMan.ViewVisibilities;
                // Everything starts hidden; OnInitDrawing handlers switch on the types to draw
                // before the first zoom is applied.
                visi.SetNoTypesVisible();

                if (OnInitDrawing != null)
                {
                    this.OnInitDrawing(visi, null);
                }

                // Restores the caller's last zoom, or shows all when none was set.
                ZoomRecInternal();
                return true;
            }
            catch
            {
                return false;
            }

        }


        /// <summary>
        /// Applies the view state again after InitView or a resize: with no stored rectangle the
        /// map shows all, otherwise it zooms to the stored zoomRect. ViewMap2DPreview.ZoomRect also
        /// refreshes this control.
        /// </summary>
        private void ZoomRecInternal()
        {
            if (view_123d == null)
                return;

            if (zoomRect == null)
            {
                view_123d.ViewMap.ShowAll();
            }
            else
            {
                if (zoomRect.Width < 1 || zoomRect.Height < 1)
                {
                    view_123d.ViewMap.ZoomRect(zoomRect);
                }
                else
                {
                    view_123d.ViewMap.ZoomRect(zoomRect);
                }
            }
        }

        /// <summary>
        /// Setze ein Objekt auf die Selektierten
        /// </summary>
        public BaseObject SelectObj(BaseObject obj)
        {
            // Returns null without selecting when there is no view; otherwise obj, which must not
            // be null, is selected through the current ViewMan and returned.
            if (view_123d == null)
            {
                return null;
            }

            obj.Select(view_123d.ViewMan);

            return obj;
        }

        /// <summary>
        /// Deselektiere ein Objekt auf die Selektierten
        /// </summary>
        public void DeselectObj(BaseObject obj)
        {
            if (view_123d == null)
            {
                return;
            }

            obj.Deselect(view_123d.ViewMan);
        }

        /// <summary>
        /// Reset alle representatione des BaseObjects.
        /// </summary>
        /// <param name="obj"></param>
        public void ReDraw(BaseObject obj)
        {
            if (view_123d == null)
            {
                return;
            }

            // Drops the object's current representations, then has the ViewMan build new ones.
            // ReDrawDirectly differs in letting the object insert its own 2D representation
            // through Insert2DRep.
            view_123d.ViewMan.RemoveBaseObject(obj, false);
            view_123d.ViewMan.InsertRepresentation(obj);
        }
        /// <summary>
        /// Dem Viewman nur sagen, das alle Rep. eines BaseObject neu gezeichnet werden müssen.
        /// </summary>
        /// <param name="obj"></param>
        public void ReDrawDirectly(BaseObject obj)
        {
            if (view_123d == null)
            {
                return;
            }

            if (obj == null)
            {
                return;
            }
            view_123d.ViewMan.RemoveBaseObject(obj, false);
            obj.Insert2DRep(view_123d.ViewMan);
        }
        /// <summary>
        /// Die Zeichnung eines BaseObject reseten und dieses auch aus dem CyCore Model löschen.
        /// </summary>
        /// <param name="obj"></param>
        public void RemoveDraw(BaseObject obj)
        {
            if (view_123d == null)
            {
                return;
            }

            if (obj == null)
            {
                return;
            }

            // The drawing is removed first, then the object leaves the document with its undo
            // structure discarded; a failure in the document removal is swallowed after the
            // drawing is already gone.
            view_123d.ViewMan.RemoveBaseObject(obj, false);
            try
            {
                view_123d.ViewFoil.Document.Remove(obj, Document.UndoMode.RemoveAllUndoStructure, false);
            }
            catch { }
        }
        /// <summary>
        /// Unlike RemoveDraw, only the representations are dropped; the object stays in the
        /// document.
        /// </summary>
        public void RemoveDrawDirectly(BaseObject obj)
        {
            if (view_123d == null)
            {
                return;
            }

            if (obj == null)
            {
                return;
            }

            view_123d.ViewMan.RemoveBaseObject(obj, false);
        }
        /// <summary>
        /// Alle Objekte von der aktuellen ViewForm entfernen
        /// </summary>
        public void ClearObjectList()
        {
            // Requires an initialised view. All representations are removed first, then the foil,
            // cast to BGroup, has its object list cleared and its objects disposed.
            view_123d.ViewMan.RemoveAllObjects(false);
            (view_123d.ViewFoil as BGroup).BaseObjectList.ClearAndDispose();
        }
        /// <summary>
        /// Eine Dokument klasse zu der Zeichung hinzufügen.
        /// </summary>
        /// <param name="obj"></param>
        public void AddBaseObject(BaseObject obj)
        {
            if (view_123d == null)
            {
                return;
            }

            if (obj == null)
            {
                return;
            }

            // The object is bound to the backend's document before InsertExclusively adds it
            // together with the ViewMap, discarding undo structure. A null object or a missing
            // view is ignored.
            obj.Document = view_123d.ViewFoil.Document;
            view_123d.ViewFoil.Document.InsertExclusively(obj, ViewMap, Document.UndoMode.RemoveAllUndoStructure);
        }

        /// <summary>
        /// Add a polygon
        /// </summary>
        /// <param name="poly"></param>
        /// <param name="drawingPriority"></param>
        public void AddPoly(Poly2 poly, int drawingPriority, Filled2DType fillType, LineProperties lineProps, Torvolio.CyCore.Hatchures.HatchFillProperties fillProps)
        {
            if (view_123d == null)
                return;

            // Fill and line styles are wrapped in Filled2DProperties for BasePoly, and the 2D
            // polygon is lifted to a Poly3 for the document object.
            Filled2DProperties props = new Filled2DProperties(typeof(BasePoly), 0, fillType, lineProps, fillProps);

            BasePoly basePoly = new BasePoly(view_123d.ViewFoil.Document,
                true,
                new Poly3(poly),
                props
                );
            basePoly.DrawingPriority = drawingPriority;

            // The tag is taken from the first vertex, so poly needs at least one point.
            basePoly.Tag = poly.Points[0].Tag;

            AddBaseObject(basePoly);
        }

        public void AddLine(Line2 line, LineProperties lineProps)
        {
            if (view_123d == null)
                return;

            Line2DProperties prop = new Line2DProperties(typeof(BaseLine), 0, lineProps);
            
            BaseLine line3d = new BaseLine(view_123d.ViewFoil.Document,
                true,
                new Vector3(line.p1), new Vector3(line.p2),
                prop);

            AddBaseObject(line3d);
        }

        public BMeasure AddMeasure(Line2 line, double distance, Control control)
        {
            if (view_123d == null)
                return null;

            // Defaults for the short overload: a distance measure with text height 10.
            MeasureProperties prop = new MeasureProperties(MeasureType.Distance);
            prop.TextProps.TextData.Height = 10f;

            return AddMeasure(line, distance, prop, control);
        }

        public BMeasure AddMeasure(Line2 line, double distance, MeasureProperties props, Control control)
        {
            if (view_123d == null)
                return null;

            this.measureCount++;
            // Both endpoints are placed at z = 0.
            Vector3List list = new Vector3List();
            list.Add(new Vector3(line.p1, 0.0));
            list.Add(new Vector3(line.p2, 0.0));

            // BMeasure receives the negated distance as its offset, so 0.5 becomes -0.5. The
            // measure type is always Distance, whatever type props was created with.
            BMeasure measure = new BMeasure(view_123d.ViewFoil.Document,
                    ViewMan.View,
                    true,
                    list,
                    -distance,
                    false,
                    MeasureType.Distance,
                    props);
            // Tag links the measure back to the caller's control.
            measure.Tag = control;
            AddBaseObject(measure);

            return measure;
        }

        public BMeasure AddMeasureHeight(Line2 line, bool onLeftSide, double val, Control control)
        {
            if (view_123d == null)
                return null;

            MeasureProperties props = new MeasureProperties(MeasureType.Height);
            props.TextProps.TextData.Height = 10f;
            // The text is formatted from val before the measure is built. Both endpoints are
            // placed at height z = val with a zero offset, and onLeftSide is passed straight to
            // BMeasure.
            props.TextProps.Text = props.GetFormatedText(val);

            BMeasure measure = new BMeasure(view_123d.ViewFoil.Document, 
                ViewMan.View,
                true,
                new Vector3(line.p1.x, line.p1.y, val),
                new Vector3(line.p2.x, line.p2.y, val),
                0.0,
                onLeftSide,
                MeasureType.Height,
                props);
                
            measure.Tag = control;
            AddBaseObject(measure);
            return measure;
        }

        public BMeasure AddMeasureAngle(double pitch, Vector2 pos, bool mirrow, Control control)
        {
            if (view_123d == null)
                return null;

            MeasureProperties prop = new MeasureProperties(MeasureType.Angle);
            prop.TextProps.TextData.Height = 10f;
            prop.TextProps.Text = prop.GetFormatedText(pitch);

            // The angle points, in order, are (0.5, 0, 0) on the x axis, the origin as vertex, a
            // point 0.3 from the origin at angle pitch in radians, and pos. Example: pitch = π/6
            // gives (0.26, 0.15, 0). The vertex is the world origin whatever pos is.
            double len = 0.3;
            double entx = Math.Cos(pitch) * len;
            double enty = Math.Sin(pitch) * len;


            Vector3List pointList = new Vector3List();
            pointList.Add(new Vector3(0.5, 0, 0));
            pointList.Add(new Vector3(0, 0, 0));
            pointList.Add(new Vector3(entx, enty, 0));
            pointList.Add(new Vector3(pos.x, pos.y, 0));

            BMeasure measure = new BMeasure(view_123d.ViewFoil.Document, 
                ViewMan.View, 
                true,
                pointList, 
                0.0, 
                true, 
                MeasureType.Angle, 
                prop);
            measure.Tag = control;
            AddBaseObject(measure);

            return measure;
        }



        public void InsertRepresentation()
        {
            if (view_123d == null)
                return;
        }

        public void ZoomRect(BBox2 rect)
        {
            if (view_123d == null)
                return;

            // A new BBox2 built from rect is stored, so ZoomRecInternal can apply the same zoom
            // after a rebuild or resize.
            zoomRect = new BBox2(rect);
            view_123d.ViewMap.ZoomRect(rect);
        }

        public void ZoomAll()
        {
            // The stored rectangle is cleared before the null check, so a later InitView shows all
            // even if no view existed yet.
            this.zoomRect = null;
            if (view_123d == null)
                return;

            view_123d.ViewMap.ZoomAll();
        }

        public void UpdateDrawing()
        {
            try
            {
                if (view_123d == null)
                    return;
                // Redraws into the map's back buffer; any exception is swallowed.
                this.view_123d.ViewMap.UpdateDrawing();
            }
            catch
            {}
        }

        public double GraphicsScale
        {
            get 
            {
                try
                {
                    // If the view is missing or its ViewMan is not a ViewMan2D, the null
                    // dereference is caught and the getter returns 0. In the same cases the setter
                    // ignores the value.
                    return ((view_123d.ViewMan as ViewManGraphics) as ViewMan2D).Scale;
                }
                catch
                {
                    return 0;
                }
            }
            set 
            {
                try
                {
                    ((view_123d.ViewMan as ViewManGraphics) as ViewMan2D).Scale = value;
                }
                catch
                {}
            }
        }




        private void View2DPreview_Resize(object sender, System.EventArgs e)
        {
        }
        private void View2DPreview_SizeChanged(object sender, System.EventArgs e)
        {
            if ((view_123d != null) && (view_123d.ViewForm != null))
            {
                // The hidden form behind the view is resized to this control's client area. The
                // map is then told of the new size, the stored zoom is applied again and the
                // control repaints at once.
                view_123d.ViewForm.ClientSize = new Size(ClientRectangle.Width, ClientRectangle.Height);
                if (view_123d.ViewMap != null)
                {
                    view_123d.ViewMap.OnSizeChanged(this, e);
                    ZoomRecInternal();
                    this.Refresh();
                }
            }
        }
        /// <summary>
        /// The ViewMap gets the first chance at dialog keys. When it handles one, the control
        /// repaints and reports the key as handled; otherwise the default WinForms handling runs.
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            if (ViewMap == null)
                return base.ProcessDialogKey(keyData);

            if (ViewMap.ProcessDialogKey(keyData) == false)
                return base.ProcessDialogKey(keyData);

            this.Refresh();
            return true;
        }

        private void View2DPreview_MouseWheel(object sender, MouseEventArgs e)
        {
            if (ViewMap != null)
            {
                // The world origin's device position is sampled before and after forwarding. If it
                // moved, the wheel panned or zoomed the view and a repaint is scheduled. Example:
                // (120, 80) before and (118, 80) after triggers TimerStart.
                Point vcb4 = ViewMap.WCtoDC(new Vector3(0.0, 0.0, 0.0));

                ViewMap.OnMouseWheel(sender, e);

                Point vcb5 = ViewMap.WCtoDC(new Vector3(0.0, 0.0, 0.0));
                if ((Math.Abs(vcb4.X - vcb5.X) > 0) || (Math.Abs(vcb4.Y - vcb5.Y) > 0))
                {
                    TimerStart();
                }
            }
        }

        private void View2DPreview_KeyDown(object sender, KeyEventArgs e)
        {
            if (ViewMap != null)
            {
                // Same origin check as the wheel handler: a repaint is scheduled only when the key
                // changed the view.
                Point vcb4 = ViewMap.WCtoDC(new Vector3(0.0, 0.0, 0.0));

                ViewMap.OnKeyDown(sender, e);

                Point vcb5 = ViewMap.WCtoDC(new Vector3(0.0, 0.0, 0.0));
                if ((Math.Abs(vcb4.X - vcb5.X) > 0) || (Math.Abs(vcb4.Y - vcb5.Y) > 0))
                {
                    TimerStart();
                }
            }
        }

        private void View2DPreview_Leave(object sender, EventArgs e)
        {
            // Losing focus disables drag zoom and cancels a pending press.
            clickable = false;
            isMouseDown = false;
        }
        private void View2DPreview_Enter(object sender, EventArgs e)
        {
            clickable = true;
        }
        private void View2DPreview_Click(object sender, EventArgs e)
        {
        }

        private void View2DPreview_MouseClick(object sender, MouseEventArgs e)
        {
        }

        private void View2DPreview_MouseLeave(object sender, EventArgs e)
        {
        }

        private void View2DPreview_MouseEnter(object sender, EventArgs e)
        {
        }

        private void View2DPreview_MouseMove(object sender, MouseEventArgs e)
        {
            if (ViewMap == null)
                return;

            // MouseDown does not forward the press. The ViewMap only receives it here, after a
            // rectangle zoom tool has been pushed, so a click without movement never starts a
            // zoom.
            if (isMouseDown && clickable && (e.Button == MouseButtons.Left))
            {
                Tool toolZoomRect = new ToolRectZoom(this.ViewMan.View.Document, ViewMap.ViewFoil as BFoil);

                this.ViewMan.View.Document.ToolStack.Push(toolZoomRect, true);
                ViewMap.OnMouseDown(sender, e);
                // Cleared so that further moves during the same drag push no more tools.
                this.isMouseDown = false;
            }

            // Every move is forwarded, so a pushed zoom tool can track the rubber-band rectangle.
            // The ViewMap null check at the top of this handler covers this line.
            ViewMap.OnMouseMove(sender, e);
        }

        private void View2DPreview_MouseUp(object sender, MouseEventArgs e)
        {
            // Cleared before forwarding so the next move starts no zoom; the ViewMap is given no
            // context menu.
            this.isMouseDown = false;

            if (ViewMap != null)
            {
                ViewMap.OnMouseUp(sender, e, null);
            }
        }

        private void View2DPreview_MouseDown(object sender, MouseEventArgs e)
        {
            try
            {
                // Only records the press; MouseMove acts on it.
                this.isMouseDown = true;
            }
            catch
            {}
        }

        private void View2DPreview_KeyUp(object sender, KeyEventArgs e)
        {
        }


        #region From ViewManGraphics.cs

        private void TimerStart()
        {
            // One-shot 1 ms timer. Stopping and starting it restarts the countdown, so input
            // events handled before the tick fires share one Refresh.
            timer2.Interval = 1;
            timer2.Stop();
            timer2.Start();
        }

        private void timer2_Tick(object sender, EventArgs e)
        {
            // Repaints once and stops, which makes the timer one-shot.
            Refresh();
            timer2.Stop();
        }
        private void timer1_Tick(object sender, EventArgs e)
        {
        }
        #endregion

        public Torvolio.CyCore.Collections.BaseObjectCollList BaseObjectList
        {
            // Requires an initialised view; the foil is cast to BGroup to reach its object list.
            get { return ((BGroup)view_123d.ViewFoil).BaseObjectList; }
        }

        #region Component Designer generated code

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The timers were created inside components, so disposing it disposes them as
                // well.
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(View2DPreviewCrtl));
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.timer2 = new System.Windows.Forms.Timer(this.components);
            this.SuspendLayout();

            this.timer2.Tick += new EventHandler(timer2_Tick);
            this.timer1.Tick += new EventHandler(timer1_Tick);

            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Name = "View2DPreviewCrtl";
            this.SizeChanged += new EventHandler(View2DPreview_SizeChanged);
            this.Click += new EventHandler(View2DPreview_Click);
            this.Enter += new EventHandler(View2DPreview_Enter);
            this.Leave += new EventHandler(View2DPreview_Leave);
            this.MouseClick += new MouseEventHandler(View2DPreview_MouseClick);
            this.Resize += new EventHandler(View2DPreview_Resize);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
