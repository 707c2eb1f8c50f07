// Stand-in for the Eyeshot model control (devDept.Eyeshot: Workspace, Design, viewports, materials, work units):
// it keeps blocks, entities, layers and materials and answers picks from the geometry it holds; it draws nothing (no
// renderer), so nothing lies under the mouse cursor; the IFC reader reads no file and ends with an error result.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;
using devDept.Eyeshot.Entities;
using devDept.Geometry;
using devDept.Eyeshot.Control;

namespace devDept
{
    /// <summary>A piece of work that the model runs (StartWork) and reports when done.</summary>
    public class WorkUnit
    {
        public bool Cancelled { get; protected set; }
        public Exception Error { get; protected set; }

        /// <summary>The work itself; none by default.</summary>
        protected virtual void DoWorkCore() { }

        internal void Run()
        {
            try { DoWorkCore(); }
            catch (Exception e) { Error = e; }
        }
    }
}

namespace devDept.Graphics
{
    public partial class Camera
    {
        public Camera() { ViewNormal = new Vector3D(0, 0, -1); }
        /// <summary>The direction the camera looks in.</summary>
        public Vector3D ViewNormal { get; set; }
    }
}

namespace devDept.Eyeshot
{
    public enum selectionFilterType { None, Entity, Face, Edge, Vertex, Block, FullAssembly }

    public enum actionType { None, SelectByPick, SelectByBox, SelectVisibleByPick, SelectVisibleByBox, Rotate, Pan, Zoom, SelectVisibleByPickDynamic }

    public class Material
    {
        public Material(string name, Color diffuse)
        {
            Name = name;
            Diffuse = diffuse;
        }

        public string Name { get; private set; }
        public Color Diffuse { get; set; }
    }

    public class MaterialKeyedCollection : KeyedCollection<string, Material>
    {
        protected override string GetKeyForItem(Material item) { return item.Name; }

        public new int Add(Material material)
        {
            base.Add(material);
            return Count - 1;
        }
    }

    public class EntityCollection : EntityList
    {
        /// <summary>The pieces of the composite entities (the curves of composite curves), as new entities on their
        /// composite's layer; the composites stay. What the two flags select is not known from the callers (both pass
        /// false).</summary>
        public Entity[] Explode(bool first, bool second)
        {
            var pieces = new List<Entity>();
            foreach (Entity e in this)
            {
                var composite = e as CompositeCurve;
                if (composite == null)
                    continue;
                foreach (Entity curve in composite.CurveList)
                {
                    var piece = (Entity)curve.Clone();
                    piece.LayerName = composite.LayerName;
                    piece.Color = composite.Color;
                    pieces.Add(piece);
                }
            }
            return pieces.ToArray();
        }

        public void ClearSelection()
        {
            foreach (Entity e in this)
                e.Selected = false;
        }

        public void DeleteSelected()
        {
            RemoveAll(e => e.Selected);
        }
    }

    /// <summary>A drawing layer: name, colour and whether its entities show.</summary>
    public class Layer
    {
        public Layer(string name) { Name = name; Visible = true; Color = Color.Black; }
        public string Name { get; private set; }
        public bool Visible { get; set; }
        public Color Color { get; set; }
    }

    public class LayerKeyedCollection : KeyedCollection<string, Layer>
    {
        public LayerKeyedCollection() : base(StringComparer.OrdinalIgnoreCase) { }
        protected override string GetKeyForItem(Layer item) { return item.Name; }
    }
}

namespace devDept.Eyeshot.Control
{

    public class Viewport
    {
        public Viewport() { Camera = new Graphics.Camera(); }

        /// <summary>A viewport as the designer lays it out: its display settings draw nothing here, so only the
        /// camera is kept.</summary>
        public Viewport(Point location, Size size, BackgroundSettings background, Graphics.Camera camera, ToolBar[] toolBars, Legend[] legends, Histogram histogram, displayType displayMode, bool showHiddenLines, bool lighting, bool autoHideToolBars, bool autoHideLegend, Grid[] grids, OriginSymbol[] originSymbols, bool showOriginSymbol, RotateSettings rotate, ZoomSettings zoom, PanSettings pan, NavigationSettings navigation, CoordinateSystemIcon coordinateSystemIcon, ViewCubeIcon viewCube, viewType initialView)
        {
            Camera = camera;
        }

        public Graphics.Camera Camera { get; private set; }

        /// <summary>The model point under a screen point: there is no rendered view to project through.</summary>
        public Point3D ScreenToWorld(Point location) { return null; }
    }

    /// <summary>The model's current block (units of its lengths).</summary>
    public class CurrentBlockInfo
    {
        public linearUnitsType Units { get; set; }
    }

    public class ViewportList : List<Viewport>
    {
        public new int Add(Viewport viewport)
        {
            base.Add(viewport);
            return Count - 1;
        }
    }

    public class Workspace : UserControl
    {
        public Workspace()
        {
            Blocks = new BlockKeyedCollection();
            Entities = new EntityCollection();
            Materials = new MaterialKeyedCollection();
            CurrentBlock = new CurrentBlockInfo { Units = linearUnitsType.Millimeters };
            ActiveViewport = new Viewport();
            Layers = new LayerKeyedCollection();
            Viewports = new ViewportList();
        }

        public enum assemblySelectionType { Leaf, Branch, Entity }

        public assemblySelectionType AssemblySelectionMode { get; set; }
        public LayerKeyedCollection Layers { get; private set; }

        /// <summary>The viewports that the designer adds (the first is the active one).</summary>
        public ViewportList Viewports { get; private set; }

        public BlockKeyedCollection Blocks { get; private set; }
        public EntityCollection Entities { get; private set; }
        public MaterialKeyedCollection Materials { get; private set; }
        public CurrentBlockInfo CurrentBlock { get; private set; }

        /// <summary>Empties the model: entities and blocks.</summary>
        public void Clear()
        {
            Entities.Clear();
            Blocks.Clear();
        }
        public Viewport ActiveViewport { get; private set; }

        /// <summary>Raised when a work unit started with StartWork has finished.</summary>
        public event EventHandler<WorkCompletedEventArgs> WorkCompleted;

        /// <summary>Raised when a work unit ended with an error.</summary>
        public event EventHandler<WorkFailedEventArgs> WorkFailed;

        /// <summary>Runs a work unit (at once, on the calling thread) and reports its end.</summary>
        public void StartWork(WorkUnit work)
        {
            work.Run();
            if (work.Error != null)
                WorkFailed?.Invoke(this, new WorkFailedEventArgs(work, work.Error.Message));
            else
                WorkCompleted?.Invoke(this, new WorkCompletedEventArgs(work));
        }
    }

    public class WorkCompletedEventArgs : EventArgs
    {
        public WorkCompletedEventArgs(WorkUnit work) { WorkUnit = work; }
        public WorkUnit WorkUnit { get; private set; }
    }

    public class WorkFailedEventArgs : EventArgs
    {
        public WorkFailedEventArgs(WorkUnit work, string error) { WorkUnit = work; Error = error; }
        public WorkUnit WorkUnit { get; private set; }
        public string Error { get; private set; }
    }

    /// <summary>The model control: holds what the workspace holds; draws nothing.</summary>
    public class Design : Workspace, System.ComponentModel.ISupportInitialize
    {
        public ProgressBar ProgressBar { get; set; }
        public DisplayModeSettingsRendered Rendered { get; set; }

        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>Turns the camera to a standard view: nothing is drawn, so nothing changes.</summary>
        public void SetView(viewType view) { }

        /// <summary>Fits the camera to the model: nothing is drawn, so nothing changes.</summary>
        public void ZoomFit() { }

        public selectionFilterType SelectionFilterMode { get; set; }
        public actionType ActionMode { get; set; }

        /// <summary>Index of the entity under the mouse cursor: nothing is drawn, so none (-1).</summary>
        public int GetEntityUnderMouseCursor(Point location) { return -1; }

        /// <summary>The item under the mouse cursor: nothing is drawn, so none.</summary>
        public object GetItemUnderMouseCursor(Point location, bool firstOnly) { return null; }

        /// <summary>The triangle of a face under a screen point: nothing is drawn, so none (0).</summary>
        public int FindClosestTriangle(IFace face, Point location, ref Point3D intersection, ref int triangleIndex) { return 0; }
    }
}
