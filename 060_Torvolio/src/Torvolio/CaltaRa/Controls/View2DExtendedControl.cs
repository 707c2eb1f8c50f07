/*
 * Hosts a 2D drawing view inside a user control, using a hidden DummyView form as the IView that
 * the view map and foil are built around. Either InitView2D overload builds a view manager, a
 * BView2D foil and a ViewMap2D, then calls InitializeERC: one overload wraps a given document, the
 * other creates a new one and can seed it with an environment, building, story and terrain.
 * InitializeERC wires paint, resize, keyboard, mouse, wheel and drag events to the view map, and
 * the Preview events and flags let a host observe or suppress some of them. InitView2D must run
 * before the control gets input, because several mouse handlers use the view map directly.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.PrilaZo.Win32;
using Torvolio.PrilaZo;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CaltaRa.Controls
{
    public class View2DExtendedControl : UserControl, IView
    {
        /// <summary>
        /// Null until InitView2D runs; handlers using ?. tolerate that, the others need it set.
        /// </summary>
        ViewMap2D viewMap = null;
        private Guid viewGuid;
        ViewMan2D viewMan = null;
        BView2D activeView;
        /// <summary>
        /// Never assigned in this class, so it stays Guid.Empty and InitializeERC gives the view a
        /// fresh Guid.
        /// </summary>
        Guid formID = Guid.Empty;
        private Document document;
        string viewName = null;
        private readonly ICyPersistFormProps formProps;
        private readonly Timer formTimer;
        private ViewMapHookDelegate viewMapHook;

        /// <summary>
        /// Created by the first InitializeERC call and reused after that; DummyView.FormTimer hands
        /// it out, and each tick is passed to the view map.
        /// </summary>
        Timer zoomTimer;
        /// <summary>
        /// Hidden form used as the view for the foil and view map; its client size follows this
        /// control's client size on resize.
        /// </summary>
        DummyView dummyView;
        private IContainer components = null;

        /// <summary>
        /// Using the setter, AllowAllKeys can be used to force forwarding all pressed keys
        /// to the OnKeyUp method of the ViewMap
        /// </summary>
        public bool AllowAllKeys { get; set; }

        /// <summary>
        /// Using SupressMouseDown, the setter can prevent the call of the OnMouseDown method of the viewMap
        /// </summary>
        public bool SupressMouseDown { get; set; }

        /// <summary>
        /// Raised from OnLoad with null event args.
        /// </summary>
        public event EventHandler Loaded;
        public event KeyEventHandler PreviewKeyUp;
        public event MouseEventHandler PreviewMouseUp;
        public event MouseEventHandler PreviewBeforeMouseDown;
        public event MouseEventHandler PreviewAfterMouseDown;

        public View2DExtendedControl()
        {
        }

        /// <summary>
        /// Builds the view around an existing document. The active foil is the current story's foil
        /// when the document has an AEC environment, otherwise the dummy BView2D; in both cases the
        /// view foil is the dummy BView2D.
        /// </summary>
        public void InitView2D(Document doc)
        {
            dummyView = new DummyView(this)
            {
                BackColor = Color.White
            };
            document = doc;
            viewMan = new ViewManTopView(document, null);
            activeView = new BView2D(dummyView, document, "Dummy", new WorkingPlane("DefaultWorkingPlane"), Torvolio.CyCore.Views.View2DProperties.CreateDefaultPropertiesList("View2DPanel", viewMan));
            dummyView.Document = document;
            dummyView.ActiveFoil = activeView;

            viewMap = new ViewMap2D(dummyView, viewMan);

            var env = AECManager.GetEnvironment(document);

            if (env != null)
            {
                viewMap.ActiveFoil = env.CurrentBuilding.CurrentStory.CurrentFoil;
            }
            else
            {
                viewMap.ActiveFoil = activeView;
            }

            viewMap.ViewFoil = activeView;

            dummyView.ViewMap = viewMap;

            // Ausblenden von Decken
            ((ViewMap2D)viewMap).ViewMan2D.ViewVisibilities.ExcludedBaseObjectTypes.Add(typeof(BaseCeiling));

            var origin = viewMap.DCtoViewManC(new Point(0, 0));
            var point = viewMap.DCtoViewManC(new Point(Width, Height));
            var initBox = new BBox3(new Vector3(-2, -2, 0), new Vector3(2, 2, 0));
            // The map starts on a 4 by 4 box from (-2, -2) to (2, 2) at z 0, and ZoomAll at the
            // end refits it to the content.
            viewMap.InitViewMap(initBox.min, initBox.max);

            // The view manager is registered with the document before the document is stored and
            // the events are wired.
            doc.AddViewMan(viewMan);
            Document = doc;

            InitializeERC();

            viewMap.ZoomAll();
        }

        /// <summary>
        /// Creates a new document. Unlike the other overload, the dummy foil is added to the
        /// document, the active foil is always that foil, and no ZoomAll follows, so the map keeps
        /// the initial box. With fullAccess it also builds a model on a foil named
        /// AECModelNode.InternalAECFoilName: an environment with one building, one story and a
        /// terrain.
        /// </summary>
        public void InitView2D(bool fullAccess = false, string documentName = null)
        {
            try
            {
                dummyView = new DummyView(this)
                {
                    BackColor = Color.White
                };
                document = new Document();

                if (documentName != null)
                {
                    document.DocumentName = documentName;
                }

                dummyView.Document = document;

                viewMan = new ViewManTopView(document, null);
                activeView = new BView2D(dummyView, document, "Dummy", new WorkingPlane("PlanRecognition"), Torvolio.CyCore.Views.View2DProperties.CreateDefaultPropertiesList("View2DPanel", viewMan));
                dummyView.ActiveFoil = activeView;

                viewMap = new ViewMap2D(dummyView, viewMan);
                viewMap.ActiveFoil = activeView;
                viewMap.ViewFoil = activeView;

                dummyView.ViewMap = viewMap;

                // Ausblenden von Decken
                ((ViewMap2D)viewMap).ViewMan2D.ViewVisibilities.ExcludedBaseObjectTypes.Add(typeof(BaseCeiling));

                var origin = viewMap.DCtoViewManC(new Point(0, 0));
                var point = viewMap.DCtoViewManC(new Point(Width, Height));
                var initBox = new BBox3(new Vector3(-2, -2, 0), new Vector3(2, 2, 0));
                viewMap.InitViewMap(initBox.min, initBox.max);

                document.AddViewMan(viewMan);

                document.AddFoil(activeView, true);


                if (fullAccess)
                {
                    var workingPlane = new WorkingPlane(AECModelNode.InternalAECFoilName);
                    var foil = new BFoil(Document, AECModelNode.InternalAECFoilName, workingPlane);
                    Document.AddFoil(foil, true);

                    var environment = new BEnvironment(Document);
                    Document.Insert(environment, foil);

                    var building = new BBuilding(Document, environment);
                    Document.Insert(building, foil);


                    var props = new StoryProperties();
                    // If reading the story defaults with false reports failure, a second read with
                    // true is tried, and its result is not checked.
                    if (!props.ReadDefaults(new CyDialogDefaultsEventArgs(props, false)))
                    {
                        props.ReadDefaults(new CyDialogDefaultsEventArgs(props, true));
                    }
                    props.ObjectName = ResourceHelper.GetString("strDefaultStoryName");
                    // The story takes its base level from the building's properties.
                    var story = new BStory(Document, building, props, building.Props.BaseLevel, true);

                    Document.Insert(story, foil);

                    // Objects are first inserted into the document on the model foil and only then
                    // linked: building to environment, story to building, terrain to environment.
                    environment.AddBuilding(building);

                    building.AddStory(story);

                    var terrain = new BTerrain(Document, environment);
                    Document.Insert(terrain, foil);

                    environment.Terrain = terrain;
                }
            }
            catch 
            { 
                throw;
            }

            InitializeERC();
        }

        /// <summary>
        /// Call once per control: handlers are added with += and only the timer creation is
        /// guarded, so a second call would forward every event twice.
        /// </summary>
        private void InitializeERC()
        {
            viewGuid = (formID == Guid.Empty) ? Guid.NewGuid() : formID;
            if (zoomTimer == null)
            {
                zoomTimer = new Timer();
                zoomTimer.Tick += new EventHandler(ZoomTimer_Tick);
            }
            viewMap.ZoomThresholdPermissive = true;
            viewGuid = (formID == Guid.Empty) ? Guid.NewGuid() : formID;
            // With opaque user painting, the control draws nothing itself; the view map's OnPaint,
            // reached through the Paint handler, draws everything, and the empty OnPaintBackground
            // skips the background erase.
            SetStyle(ControlStyles.UserPaint | ControlStyles.Opaque | ControlStyles.AllPaintingInWmPaint, true);
            UpdateStyles();
            DragEnter += new DragEventHandler(UserControl2DERC_DragEnter);
            DragDrop += new DragEventHandler(UserControl2DERC_DragDrop);
            DragOver += new DragEventHandler(UserControl2DERC_DragOver);
            DragLeave += new EventHandler(UserControl2DERC_DragLeave);
            Resize += new EventHandler(ConstructionView2D_Resize);
            Paint += new PaintEventHandler(UserControl2DERC_Paint);
            KeyUp += new KeyEventHandler(EditorView2D_PreviewKeyUp);
            KeyDown += new KeyEventHandler(EditorView2D_KeyDown);
            MouseUp += new MouseEventHandler(EditorView2D_MouseUp);
            MouseMove += new MouseEventHandler(EditorView2D_MouseMove);
            MouseDown += new MouseEventHandler(EditorView2D_MouseDown);
            MouseWheel += new MouseEventHandler(View2DExtendedControl_MouseWheel);
            DoubleClick += new EventHandler(EditorView2D_DoubleClick);


        }

        /// <summary>
        /// Forwards the wheel to the view map, then repaints at once with Refresh.
        /// </summary>
        private void View2DExtendedControl_MouseWheel(object sender, MouseEventArgs e)
        {
            viewMap.OnMouseWheel(sender, e);
            Refresh();
        }

        public Guid ViewGuid => viewGuid;

        public bool IsGraphicView
        {
            get { return true; }
        }

        public Document Document
        {
            get => document;
            set => document = value;
        }
        /// <summary>
        /// The getter reads the view map's ViewFoil but the setter writes its ActiveFoil; these are
        /// separate properties of the map.
        /// </summary>
        public BFoil ActiveFoil
        {
            get { return viewMap.ViewFoil; }
            set { viewMap.ActiveFoil = value; }
        }

        /// <summary>
        /// A value that is not a ViewMap2D is stored as null through the as cast.
        /// </summary>
        public IViewMap ViewMap
        {
            get => viewMap;
            set => viewMap = value as ViewMap2D;
        }

        public ViewMap2D ViewMap2D
        {
            get => viewMap;
        }

        public string ViewName
        {
            get => viewName;
            set => viewName = value;
        }

        public ICyPersistFormProps FormProps
        {
            get => formProps;
        }

        public Timer FormTimer
        {
            get => formTimer;
        }

        public ViewMapHookDelegate ViewMapHook { get => viewMapHook; set => viewMapHook = value; }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            if (Loaded != null)
                Loaded(this, null);
        }
        #region event handler
        /// <summary>
        /// Picks the initial view window. A stored coordinate transform on the view foil comes
        /// first; a section view uses its total section line, or the box (-1, -1, -1) to (7, 7, 7)
        /// when it has no section data; any other view gets (-1, -1, 0) to (7, 7, 0).
        /// </summary>
        private void ConstructionView2D_Load(object sender, System.EventArgs e)
        {
            var view = viewMap.ViewFoil as BView2D;
            if (view != null && !view.PersistentCoordTrans.Equals(ViewMap2D.CoordTrans.Empty))
            {
                viewMap?.InitViewMap(view.PersistentCoordTrans);
                return;
            }

            if (ViewMap.ViewMan is ViewManSection)
            {
                var section = ViewMap.ViewMan as ViewManSection;
                if (section != null && section.SectionData != null)
                {
                    var sectionLine = section.SectionData.TotalSectionLine;
                    viewMap.InitViewMap(sectionLine.p1, sectionLine.p2);
                    return;
                }
                viewMap.InitViewMap(new Vector3(-1, -1, -1), new Vector3(7, 7, 7));
                return;
            }

            viewMap.InitViewMap(new Vector3(-1, -1, 0), new Vector3(7, 7, 0));
        }

        private void ConstructionView2D_Activated(object sender, System.EventArgs e)
        {
            viewMap?.OnActivated(sender, e);
            // Activation and deactivation of the view map are paired with the document's undo
            // manager.
            Document.DocUndoManager.Activate();
        }

        private void ConstructionView2D_Deactivate(object sender, System.EventArgs e)
        {
            viewMap?.OnDeactivated(sender, e);
            Document.DocUndoManager.Deactivate();
        }

        private void UserControl2DERC_Paint(object sender, PaintEventArgs e)
        {
            viewMap?.OnPaint(sender, e);
        }

        private void ConstructionView2D_Resize(object sender, System.EventArgs e)
        {
            // The dummy form is resized before the view map handles the resize.
            if (dummyView != null)
                dummyView.ClientSize = ClientSize;
            viewMap?.OnSizeChanged(sender, e);
        }

        private void ConstructionView2D_SizeChanged(object sender, System.EventArgs e)
        {
        }

        private void ConstructionView2D_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            viewMap?.OnClosing(sender, e);
        }

        private void ConstructionView2D_Closed(object sender, System.EventArgs e)
        {
            viewMap?.OnClosed(sender, e);

            viewMap = null;
        }

        /// <summary>
        /// Ctrl+Space opens the common settings dialog and ends handling. For any other key, the
        /// view map gets it only when AllowAllKeys is set, and the PreviewKeyUp event gets it only
        /// when it is not, never both.
        /// </summary>
        private void EditorView2D_PreviewKeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Space && e.Control)
            {
                Torvolio.CyCore.Application.Settings.ShowCommon = true;
                Torvolio.CyCore.Application.Settings.ShowDialog(Torvolio.CyCore.Application.MDIWindow, DialogCreateFlags.FloatingCaption, 2);
                e.Handled = true;
                return;
            }
            if (AllowAllKeys)
                viewMap?.OnKeyUp(sender, e);
            else
                if (PreviewKeyUp != null)
                PreviewKeyUp(sender, e);
        }

        private void EditorView2D_KeyDown(object sender, KeyEventArgs e)
        {
            viewMap?.OnKeyDown(sender, e);
            Refresh();
        }

        private void UserControl2DERC_DragDrop(object sender, DragEventArgs e)
        {
            viewMap?.OnDragDrop(sender, e);
            // After a drop, keyboard focus is put back on this control through the Win32 SetFocus
            // call.
            User32Api.SetFocus(Handle);
        }

        private void UserControl2DERC_DragEnter(object sender, DragEventArgs e)
        {
            if (!Focused)
                Focus();
            viewMap?.OnDragEnter(sender, e);
        }

        private void UserControl2DERC_DragLeave(object sender, System.EventArgs e)
        {
            viewMap?.OnDragLeave(sender, e);
        }

        private void UserControl2DERC_DragOver(object sender, DragEventArgs e)
        {
            viewMap?.OnDragOver(sender, e);
        }

        private void UserControl2DERC_DragGiveFeedback(object sender, GiveFeedbackEventArgs e)
        {
            viewMap?.OnDragGiveFeedback(sender, e);
        }

        private void UserControl2DERC_DragQueryContinue(object sender, QueryContinueDragEventArgs e)
        {
            viewMap?.OnQueryContinueDrag(sender, e);
        }

        /// <summary>
        /// Order is PreviewBeforeMouseDown, then the view map unless SupressMouseDown is set, then
        /// PreviewAfterMouseDown, then a repaint; both events get this control as sender, while the
        /// view map gets the original sender.
        /// </summary>
        private void EditorView2D_MouseDown(object sender, MouseEventArgs e)
        {
            if (PreviewBeforeMouseDown != null)
                PreviewBeforeMouseDown(this, e);
            if (!SupressMouseDown)
                viewMap.OnMouseDown(sender, e);
            if (PreviewAfterMouseDown != null)
                PreviewAfterMouseDown(this, e);
            Refresh();
        }
        private void EditorView2D_DoubleClick(object sender, System.EventArgs e)
        {
            viewMap.OnDoubleClick(sender, e);
        }

        private void ZoomTimer_Tick(object sender, EventArgs e)
        {
            if (viewMap != null)
            {
                viewMap.OnFormTimer(sender, e);
            }
        }

        /// <summary>
        /// While a tool is active, every dialog key goes to the tool stack as a key-down and counts
        /// as handled. With no tool, the view map gets first chance; if it declines, Delete removes
        /// the selected objects and other keys go to the base. A key handled by a tool or the view
        /// map also triggers a repaint, Delete does not.
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            if (viewMap == null)
            {
                return base.ProcessDialogKey(keyData);
            }

            if (!document.ToolStack.IsEmpty)
                document.ToolStack.OnKeyDown(this, new KeyEventArgs(keyData), viewMap);
            else if (!viewMap.ProcessDialogKey(keyData))
            {
                if (keyData == Keys.Delete)
                {
                    Document.DeleteSelectedObjects();
                    return true;
                }
                return base.ProcessDialogKey(keyData);
            }
            Refresh();
            return true;
        }

        protected override void OnPaintBackground(PaintEventArgs pevent)
        {

        }

        private void EditorView2D_MouseMove(object sender, MouseEventArgs e)
        {
            viewMap.OnMouseMove(sender, e);
            // A repaint on every move happens only while the tool stack is not empty.
            if (!Document.ToolStack.IsEmpty)
                Refresh();
        }

        private void EditorView2D_MouseUp(object sender, MouseEventArgs e)
        {
            // The view map handles the release before PreviewMouseUp is raised.
            viewMap.OnMouseUp(sender, e, null);
            if (PreviewMouseUp != null)
                PreviewMouseUp(this, e);
        }

        private void EditorView2D_MouseEnter(object sender, EventArgs e)
        {

        }
        #endregion // eigene Event-Handler

        public void NewDocument()
        {
        }

        #region KeyPress
        private void View2DExtendedControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {

        }

        private void EditorView2D_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
        }
        #endregion

        private void View2DExtendedControl_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {

        }

        /// <summary>
        /// Disposes the zoom timer and the dummy form created here; the document and view map are
        /// not disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            if (disposing)
            {
                zoomTimer?.Dispose();
                dummyView?.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // View2DExtendedControl
            // 
            this.Name = "View2DExtendedControl";
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.View2DExtendedControl_KeyDown);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.EditorView2D_KeyPress);
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.View2DExtendedControl_MouseDown);
            this.MouseEnter += new System.EventHandler(this.EditorView2D_MouseEnter);
            this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.EditorView2D_MouseMove);
            this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.EditorView2D_MouseUp);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Invisible form that implements IView for the view map and foil, placed and sized like
        /// the hosting control when created. It has its own Guid, holds document, foil and map only
        /// as the host sets them, and borrows the host's zoom timer for FormTimer when the host is
        /// a View2DExtendedControl, returning null otherwise.
        /// </summary>
        internal class DummyView : Form, IView
        {
            private Document document;
            private BFoil activeFoil;
            private ViewMap2D viewMap;
            private readonly Control hostingControl;
            private string viewName = "View2DPanel";
            private readonly Guid viewGuid = Guid.NewGuid();

            public DummyView(Control hostingControl)
            {
                this.hostingControl = hostingControl;
                Location = hostingControl.Location;
                ClientSize = hostingControl.ClientSize;
                Visible = false;
                Name = "Dummy";
            }

            public Guid ViewGuid
            {
                get { return viewGuid; }
            }

            public bool IsGraphicView
            {
                get { return true; }
            }

            public Document Document
            {
                get { return document; }
                set { document = value; }
            }

            public BFoil ActiveFoil
            {
                get { return activeFoil; }
                set { activeFoil = value; }
            }

            public IViewMap ViewMap
            {
                get { return viewMap; }
                set { viewMap = value as ViewMap2D; }
            }

            public string ViewName
            {
                get { return viewName; }
                set { viewName = value; }
            }

            public ICyPersistFormProps FormProps
            {
                // Returns null: the dummy has no persisted form properties.
                get { return null; }
            }

            public Timer FormTimer
            {
                get
                {
                    var hostingView = hostingControl as View2DExtendedControl;
                    if (hostingView != null)
                    {
                        return hostingView.zoomTimer;
                    }
                    return null;
                }
            }

            public ViewMapHookDelegate ViewMapHook
            {
                set { }
            }

            public Control HostingControl
            {
                get { return hostingControl; }
            }
        }
    }
}
