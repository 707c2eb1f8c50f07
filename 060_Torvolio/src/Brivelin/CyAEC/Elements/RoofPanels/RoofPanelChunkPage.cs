/*
 * Edits a roof panel as one page of a chunk dialog: its contour polygon, position type, panel type
 * and peak power. ReadChunk loads the panel and takes its polygon. Each contour action (new, edit,
 * delete, auto contour, rounding) changes _panelPolygon and then runs the same refresh: the point
 * list first, then the panel rebuilt from the polygon, then the preview solid if one is shown,
 * then the buttons. The combo boxes and the peak power editor write into _basePanel through
 * OnValueChanged, which Initialize silences while it fills the controls. WriteChunk rebuilds the
 * panel from the polygon before serializing it.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Brivelin.CyCatalog;
using Brivelin.CyCatalog.ChunkData;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Controls;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.PrilaZo.IO;
using Brivelin.CyVisu.Collections;
using Brivelin.CyVisu.Geometry;
using Brivelin.CyVisu.Public;

namespace Brivelin.CyAEC.Elements.RoofPanels
{
    #region RoofPanelChunkPage

    /// <summary>
    /// Chunk data page for roof panels.
    /// </summary>
    public class RoofPanelChunkPage : ChunkDataPage
    {
        #region Fields

        /// <summary>
        /// Holds the single translucent salmon material built in the constructor; the preview solid
        /// is visualized with it.
        /// </summary>
        readonly MaterialList _previewMatList = new MaterialList(1);

        /// <summary>
        /// True while Initialize pushes panel values into the controls, so the change events they
        /// fire do not write the same values back into _basePanel.
        /// </summary>
        private bool _isInitializing;
        /// <summary>
        /// Null when the page is made through the parameterless constructor; OnAutoContour then
        /// returns without doing anything.
        /// </summary>
        private readonly ChunkEditDialog _parentDialog;
        /// <summary>
        /// Panel data read from and written to the chunk; it stays null until ReadChunk finds a
        /// panel, a value is edited, or UpdateChunkFromControls runs.
        /// </summary>
        private BaseRoofPanelContour _basePanel;
        /// <summary>
        /// Working contour, listed in the same order in _contourPointList, so a list index is also
        /// a polygon index.
        /// </summary>
        private Poly2 _panelPolygon;

        /// <summary>
        /// Preview node currently in the scene, or null; the contour handlers pass its non-null
        /// state on, so the preview stays shown or hidden across a rebuild.
        /// </summary>
        private ISceneNode _previewSolid;
        /// <summary>
        /// Reference plane node currently in the preview scene, or null when hidden.
        /// </summary>
        private ISceneNode _previewPlane;

        private GroupBox _grpBaseContour;
        private GroupBox _grpPreview;
        private CheckBox _chkShowParentPlane;
        private CheckBox _chkShowOpeningSolid;
        private Button _btnAutoContour;
        private Button _btnDelete;
        private Button _btnEdit;
        private Button _btnNew;
        private ListBox _contourPointList;
        private Label _lblContourPoints;
        private GroupBox _grpObjectDetails;
        private ComboBox _cboPositionType;
        private Label _lblPeakPower;
        private ComboBox _cboPanelType;
        private NumericEditor _numPeakPower;
        private Button _btnRoundValues;
        #endregion

        #region Ctor, Dtor

        /// <summary>
        /// Initializes a new instance of the 
        /// <see cref="RoofPanelChunkPage"/> class.
        /// </summary>
        public RoofPanelChunkPage()
            : this(null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RoofPanelChunkPage"/> 
        /// class with the specified parent <see cref="ChunkEditDialog"/>.
        /// </summary>
        /// <param name="parentDialog">The parent <see cref="ChunkEditDialog"/>.
        /// </param>
        public RoofPanelChunkPage(ChunkEditDialog parentDialog)
            : base(BrivelinChunkIDs.CYG_CHUNK_ID_ROOF_PANEL,
                ResourceHelper.GetString("strChunkRoofPanelDescription"))
        {
            // Must run first: the combo boxes filled below are created here.
            InitializeComponent();

            _parentDialog = parentDialog;

            _cboPositionType.Items.Clear();
            // OnValueChanged casts the selected index straight to this enum and Initialize casts
            // back, so the items must be added in the order of the enum's numeric values.
            foreach (object type in Enum.GetValues(typeof(BaseRoofPanelProperties.RoofPanelPositionType)))
            {
                // Each label is looked up under "str" followed by the enum member's name.
                _cboPositionType.Items.Add(ResourceHelper.GetString(String.Format("str{0}", type)));
            }

            _cboPanelType.Items.Clear();
            foreach (object type in Enum.GetValues(typeof(BaseRoofPanelProperties.RoofPanelType)))
            {
                _cboPanelType.Items.Add(ResourceHelper.GetString(String.Format("str{0}", type)));
            }

            // Preview material: salmon base colour with transparency 0.4.
            IMaterial mat = SceneManager.CreateBaseMaterial();
            mat.BaseColor.CopyValuesFrom(System.Drawing.Color.Salmon);
            mat.Transparency = 0.4;
            _previewMatList.Add(mat);
        }

        #endregion

        #region Methods

        /// <summary>
        /// CheckedChanged handler; checking rebuilds the preview solid from the current panel,
        /// unchecking only removes it.
        /// </summary>
        private void OnShowOpeningSolid(object sender, EventArgs e)
        {
            CheckBox cbox = sender as CheckBox;
            if (cbox != null)
                UpdatePreviewOpeningSolid(cbox.Checked);
        }

        private void OnShowParentPlane(object sender, EventArgs e)
        {
            CheckBox cbox = sender as CheckBox;
            if (cbox != null)
                UpdatePreviewParentPlane(cbox.Checked);
        }

        /// <summary>
        /// Edit and Delete need a selected point, so their enabled state follows the selection.
        /// </summary>
        private void OnSelectedContourPointChanged(object sender, EventArgs e)
        {
            UpdateButtons();
        }

        /// <summary>
        /// On OK the new point goes before the selected point, or is appended when nothing is
        /// selected.
        /// </summary>
        private void OnContourPointNew(object sender, EventArgs e)
        {
            Vector2 newPoint = new Vector2();
            EditPointDialog dialog = new EditPointDialog(newPoint);
            dialog.Title = ResourceHelper.GetString("strNewContourPointTitle");

            if (DialogResult.OK == dialog.ShowDialog(this))
            {
                // Example: with three points and the second one selected (idx 1), the new point
                // takes index 1 and the old one moves to 2; with no selection idx is -1 and the
                // point is appended.
                int idx = _contourPointList.SelectedIndex;
                // A missing polygon is created here, so the first point can be added.
                if (_panelPolygon == null)
                    _panelPolygon = new Poly2();
                if (idx >= 0 && idx < _panelPolygon.PointCount)
                    _panelPolygon.Points.Insert(idx, newPoint);
                else
                    _panelPolygon.Points.Add(newPoint);

                UpdateContourPoints();
                UpdateChunkFromControls();
                // Passing whether a solid exists keeps the preview's on/off state and rebuilds it
                // from the new contour.
                UpdatePreviewOpeningSolid(_previewSolid != null);
                UpdateButtons();
            }
        }

        private void OnContourPointDoubleClick(object sender, EventArgs e)
        {
            OnContourPointEdit(sender, e);
        }

        /// <summary>
        /// Opens the point editor on the selected polygon point; after OK the list, panel and
        /// preview are rebuilt from _panelPolygon.
        /// </summary>
        private void OnContourPointEdit(object sender, EventArgs e)
        {
            if (_panelPolygon == null)
                return;

            int idx = _contourPointList.SelectedIndex;
            // Rejects no selection (-1) and an index beyond the polygon.
            if (idx >= 0 && idx < _panelPolygon.PointCount)
            {
                EditPointDialog dialog = new EditPointDialog(_panelPolygon[idx]);
                dialog.Title = ResourceHelper.GetString("strEditContourPointTitle");

                if (DialogResult.OK == dialog.ShowDialog(this))
                {
                    UpdateContourPoints();
                    UpdateChunkFromControls();
                    UpdatePreviewOpeningSolid(_previewSolid != null);
                    UpdateButtons();
                }
            }
        }

        private void OnContourPointDelete(object sender, EventArgs e)
        {
            if (_panelPolygon == null)
                return;

            int idx = _contourPointList.SelectedIndex;
            if (idx >= 0 && idx < _panelPolygon.PointCount)
            {
                _panelPolygon.Points.RemoveAt(idx);
                UpdateContourPoints();
                UpdateChunkFromControls();
                UpdatePreviewOpeningSolid(_previewSolid != null);
                UpdateButtons();
            }
        }

        /// <summary>
        /// Collects every vertex of the dialog's object node tree, projected onto XY, and takes
        /// their convex hull. The hull replaces the contour only if it is closed and keeps more
        /// than two points after redundant points are removed; otherwise the current contour stays.
        /// </summary>
        private void OnAutoContour(object sender, EventArgs e)
        {
            if (_parentDialog == null || _parentDialog.ObjectNode == null)
                return;

            Vector2List points = new Vector2List();
            GetProjectedVertexFromNode(_parentDialog.ObjectNode, points);
            // No vertices means there is nothing to build a hull from.
            if (points.Count < 1)
                return;

            Poly2 poly = Poly2.ConvexHull(points);
            poly.RemoveUnnecessaryPoints();
            if (poly.PointCount > 2 && poly.Closed)
            {
                _panelPolygon = poly;
                UpdateContourPoints();
                UpdateChunkFromControls();
                UpdatePreviewOpeningSolid(_previewSolid != null);
                UpdateButtons();
            }
        }

        /// <summary>
        /// Changes the polygon's points in place, so the refresh that follows rebuilds the list,
        /// panel and preview from the rounded values.
        /// </summary>
        private void OnRoundContourValues(object sender, EventArgs e)
        {
            if (_panelPolygon == null)
                return;

            foreach (Vector2 point in _panelPolygon.Points)
            {
                point.x = Util.Round(point.x, 4);
                point.y = Util.Round(point.y, 4);
            }
            UpdateContourPoints();
            UpdateChunkFromControls();
            UpdatePreviewOpeningSolid(_previewSolid != null);
            UpdateButtons();
        }


        /// <summary>
        /// Shared by both combo boxes and by ValueChanging and ValueChanged of the peak power
        /// editor; each call writes all three values at once, so the panel always matches the
        /// controls.
        /// </summary>
        private void OnValueChanged(Object sender, EventArgs e)
        {
            if (_isInitializing)
                return;

            // Creates a panel when none was read, so an edit made before any chunk was loaded
            // still has a target.
            if (_basePanel == null)
                _basePanel = new BaseRoofPanelContour();

            {
                _basePanel.PositionType = (BaseRoofPanelProperties.RoofPanelPositionType)_cboPositionType.SelectedIndex;
                _basePanel.PanelType = (BaseRoofPanelProperties.RoofPanelType)_cboPanelType.SelectedIndex;
                _basePanel.PeakPower = _numPeakPower.Value;
            }
        }

        /// <summary>
        /// Initializes the controls on the page.
        /// </summary>
        public override void Initialize()
        {
            // Filled before the flag is set; clearing the list drops the selection, and
            // UpdateButtons at the end then disables Edit and Delete.
            UpdateContourPoints();
            // The SelectedIndex and Value setters below fire OnValueChanged; the flag makes it
            // return early, and finally resets the flag even if a setter throws.
            _isInitializing = true;
            try
            {
                if (_basePanel != null)
                {
                    _cboPositionType.SelectedIndex = (int)_basePanel.PositionType;
                    _cboPanelType.SelectedIndex = (int)_basePanel.PanelType;
                    _numPeakPower.Value = _basePanel.PeakPower;
                }
                else
                {
                    // Without a panel the controls show the first entries and zero power, while
                    // _basePanel stays null until a value or the contour changes.
                    _cboPositionType.SelectedIndex = 0;
                    _cboPanelType.SelectedIndex = 0;
                    _numPeakPower.Value = 0;
                }
            }
            finally
            {
                _isInitializing = false;
            }

            UpdateButtons();
        }

        /// <summary>
        /// Reads the extended chunk data.
        /// </summary>
        /// <param name="fileChunk">The chunk which must be read.</param>
        public override void ReadChunk(FileChunk fileChunk)
        {
            // Returns null when the chunk holds no roof panel; in that case _panelPolygon is left
            // as it was.
            _basePanel = BaseRoofPanel.ReadRoofPanelChunk(fileChunk);
            if (_basePanel == null)
                return; // no RoofPanel chunk found

            // Contour edits work on this polygon, and the panel is rebuilt from it afterwards.
            _panelPolygon = _basePanel.GetPolygon();
        }

        /// <summary>
        /// Writes the new extended chunk data.
        /// </summary>
        /// <returns>The new extended chunk data.</returns>
        public override FileChunk WriteChunk()
        {
            // Rebuilding first puts the latest contour into the panel and creates an empty panel
            // when none exists, so the writer never gets null from here.
            UpdateChunkFromControls();

            return BaseRoofPanel.WriteRoofPanelChunk(_basePanel);
        }

        /// <summary>
        /// Shows each point as "x, y" with 16 fixed decimals; clearing the items also clears the
        /// selection.
        /// </summary>
        private void UpdateContourPoints()
        {
            _contourPointList.Items.Clear();

            if (_panelPolygon == null)
                return;

            foreach (Vector2 point in _panelPolygon.Points)
            {
                _contourPointList.Items.Add(String.Format("{0}, {1}",
                    point.x.ToString("f16"), point.y.ToString("f16")));
            }
        }

        /// <summary>
        /// Rebuilds the panel's geometry from the polygon: clear, set the origin to the first
        /// point, add the polygon. An empty or missing polygon leaves the panel cleared.
        /// </summary>
        private void UpdateChunkFromControls()
        {
            if (_basePanel == null)
                _basePanel = new BaseRoofPanelContour();

            _basePanel.Clear();

            if (_panelPolygon != null && _panelPolygon.PointCount > 0)
            {
                _basePanel.Origin.CopyValuesFrom(_panelPolygon[0]);

                _basePanel.AddPoly(_panelPolygon);
            }
        }

        private void UpdateButtons()
        {
            if (_contourPointList.SelectedIndex >= 0)
            {
                _btnDelete.Enabled = true;
                _btnEdit.Enabled = true;
            }
            else
            {
                _btnDelete.Enabled = false;
                _btnEdit.Enabled = false;
            }
        }

        /// <summary>
        /// Any existing solid is removed first, so at most one is in the scene. When requested and
        /// a panel exists, its contour is copied into an opening contour, a wall hole is built from
        /// it with direction negative Y, and its solid is visualized with the preview material,
        /// rotated by π/2 about X and added. The preview refreshes even when the solid was only
        /// removed.
        /// </summary>
        private void UpdatePreviewOpeningSolid(bool createAndVisible)
        {
            if (_previewSolid != null)
            {
                _parentDialog.PreviewControl.Scene.RemoveObject(_previewSolid);
                _previewSolid = null;
            }

            if (createAndVisible && _basePanel != null)
            {
                BaseOpeningElementContour tmp = new BaseOpeningElementContour();
                tmp.CopyValuesFrom(_basePanel);

                BaseHole hole = new BaseHole(null, null, tmp, null,
                    CyMath.Vector3.negativeUnitY, null, Openings.HoleType.Wall, true);
                hole.ConstructSolidGeometry();
                _previewSolid = hole.OpeningSolid.VisualizationObject(_previewMatList);
                _previewSolid.TransformControl.RotateX(Math.PI / 2);
                _parentDialog.PreviewControl.Scene.AddObject(_previewSolid);
            }

            _parentDialog.PreviewControl.Refresh();
        }

        /// <summary>
        /// The square spans ±2 in its first two coordinates at zero in the third. The second face
        /// repeats the four corners in reverse order with the opposite sign in the sixth argument,
        /// so there is one face for each winding.
        /// </summary>
        private void UpdatePreviewParentPlane(bool createAndVisible)
        {
            if (_previewPlane != null)
            {
                _parentDialog.PreviewControl.Scene.RemoveObject(_previewPlane);
                _previewPlane = null;
            }

            if (createAndVisible)
            {
                IGeometryNode node = SceneManager.CreateGeometryNode();
                node.Material.BaseColor.CopyValuesFrom(System.Drawing.Color.Green);
                node.Material.Transparency = 0.8;

                node.AddVertex(-2, -2, 0, 0, -1, 0, 0, 0);
                node.AddVertex(-2, 2, 0, 0, -1, 0, 0, 1);
                node.AddVertex(2, 2, 0, 0, -1, 0, 1, 1);
                node.AddVertex(2, -2, 0, 0, -1, 0, 1, 0);
                node.AddFace();

                node.AddVertex(-2, -2, 0, 0, 1, 0, 0, 0);
                node.AddVertex(2, -2, 0, 0, 1, 0, 1, 0);
                node.AddVertex(2, 2, 0, 0, 1, 0, 1, 1);
                node.AddVertex(-2, 2, 0, 0, 1, 0, 0, 1);
                node.AddFace();

                _previewPlane = node;
                _parentDialog.PreviewControl.Scene.AddObject(_previewPlane);
            }

            _parentDialog.PreviewControl.Refresh();
        }

        /// <summary>
        /// Depth-first: for each node that has a display list, every vertex is transformed by that
        /// node's world matrix and its z is dropped. Children are visited whether or not their
        /// parent has a display list, and a null result list stops the walk.
        /// </summary>
        private static void GetProjectedVertexFromNode(ISceneNode node, Vector2List resultingPoints)
        {
            if (resultingPoints == null)
                return;

            IDisplayList drawData = node.DisplayList;
            if (drawData != null)
            {
                // The world matrix puts points from nested nodes into one common coordinate space.
                Matrix4 transform = node.WorldTransform.Matrix;

                // One Vector3 is reused for every vertex; each result is added as a new Vector2,
                // so the reuse does not change points already collected.
                Vector3 vert = new Vector3();
                VertexArray vertices = drawData.Vertices;
                for (int i = 0; i < drawData.VertexCount; ++i)
                {
                    Vertex vertex = vertices.GetItem(i);
                    vert.SetValues(vertex.x, vertex.y, vertex.z);
                    vert.Transform(transform);
                    resultingPoints.Add(new Vector2(vert.x, vert.y));
                }
            }

            // process the childs
            for (int i = 0; i < node.ChildCount; ++i)
            {
                GetProjectedVertexFromNode(node.GetChild(i), resultingPoints);
            }
        }

        #endregion

        #region Designer code

        #region Vom Komponenten-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofPanelChunkPage));
            this._grpBaseContour = new System.Windows.Forms.GroupBox();
            this._btnRoundValues = new System.Windows.Forms.Button();
            this._btnAutoContour = new System.Windows.Forms.Button();
            this._btnDelete = new System.Windows.Forms.Button();
            this._btnEdit = new System.Windows.Forms.Button();
            this._btnNew = new System.Windows.Forms.Button();
            this._contourPointList = new System.Windows.Forms.ListBox();
            this._lblContourPoints = new System.Windows.Forms.Label();
            this._grpPreview = new System.Windows.Forms.GroupBox();
            this._chkShowParentPlane = new System.Windows.Forms.CheckBox();
            this._chkShowOpeningSolid = new System.Windows.Forms.CheckBox();
            this._grpObjectDetails = new System.Windows.Forms.GroupBox();
            this._lblPeakPower = new System.Windows.Forms.Label();
            this._cboPanelType = new System.Windows.Forms.ComboBox();
            this._cboPositionType = new System.Windows.Forms.ComboBox();
            this._numPeakPower = new Brivelin.CyGUI.Controls.NumericEditor();
            this._grpBaseContour.SuspendLayout();
            this._grpPreview.SuspendLayout();
            this._grpObjectDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._numPeakPower)).BeginInit();
            this.SuspendLayout();
            // 
            // _grpBaseContour
            // 
            this._grpBaseContour.Controls.Add(this._btnRoundValues);
            this._grpBaseContour.Controls.Add(this._btnAutoContour);
            this._grpBaseContour.Controls.Add(this._btnDelete);
            this._grpBaseContour.Controls.Add(this._btnEdit);
            this._grpBaseContour.Controls.Add(this._btnNew);
            this._grpBaseContour.Controls.Add(this._contourPointList);
            this._grpBaseContour.Controls.Add(this._lblContourPoints);
            resources.ApplyResources(this._grpBaseContour, "grpBaseContour");
            this._grpBaseContour.Name = "grpBaseContour";
            this._grpBaseContour.TabStop = false;
            // 
            // _btnRoundValues
            // 
            resources.ApplyResources(this._btnRoundValues, "btnRoundValues");
            this._btnRoundValues.Name = "btnRoundValues";
            this._btnRoundValues.Click += new System.EventHandler(this.OnRoundContourValues);
            // 
            // _btnAutoContour
            // 
            resources.ApplyResources(this._btnAutoContour, "btnAutoContour");
            this._btnAutoContour.Name = "btnAutoContour";
            this._btnAutoContour.Click += new System.EventHandler(this.OnAutoContour);
            // 
            // _btnDelete
            // 
            resources.ApplyResources(this._btnDelete, "btnDelete");
            this._btnDelete.Name = "btnDelete";
            this._btnDelete.Click += new System.EventHandler(this.OnContourPointDelete);
            // 
            // _btnEdit
            // 
            resources.ApplyResources(this._btnEdit, "btnEdit");
            this._btnEdit.Name = "btnEdit";
            this._btnEdit.Click += new System.EventHandler(this.OnContourPointEdit);
            // 
            // _btnNew
            // 
            resources.ApplyResources(this._btnNew, "btnNew");
            this._btnNew.Name = "btnNew";
            this._btnNew.Click += new System.EventHandler(this.OnContourPointNew);
            // 
            // _contourPointList
            // 
            resources.ApplyResources(this._contourPointList, "contourPointList");
            this._contourPointList.Name = "contourPointList";
            this._contourPointList.SelectedIndexChanged += new System.EventHandler(this.OnSelectedContourPointChanged);
            this._contourPointList.DoubleClick += new System.EventHandler(this.OnContourPointDoubleClick);
            // 
            // _lblContourPoints
            // 
            resources.ApplyResources(this._lblContourPoints, "lblContourPoints");
            this._lblContourPoints.Name = "lblContourPoints";
            // 
            // _grpPreview
            // 
            this._grpPreview.Controls.Add(this._chkShowParentPlane);
            this._grpPreview.Controls.Add(this._chkShowOpeningSolid);
            resources.ApplyResources(this._grpPreview, "grpPreview");
            this._grpPreview.Name = "grpPreview";
            this._grpPreview.TabStop = false;
            // 
            // _chkShowParentPlane
            // 
            resources.ApplyResources(this._chkShowParentPlane, "chkShowParentPlane");
            this._chkShowParentPlane.Name = "chkShowParentPlane";
            this._chkShowParentPlane.CheckedChanged += new System.EventHandler(this.OnShowParentPlane);
            // 
            // _chkShowOpeningSolid
            // 
            resources.ApplyResources(this._chkShowOpeningSolid, "chkShowOpeningSolid");
            this._chkShowOpeningSolid.Name = "chkShowOpeningSolid";
            this._chkShowOpeningSolid.CheckedChanged += new System.EventHandler(this.OnShowOpeningSolid);
            // 
            // _grpObjectDetails
            // 
            this._grpObjectDetails.Controls.Add(this._numPeakPower);
            this._grpObjectDetails.Controls.Add(this._lblPeakPower);
            this._grpObjectDetails.Controls.Add(this._cboPanelType);
            this._grpObjectDetails.Controls.Add(this._cboPositionType);
            resources.ApplyResources(this._grpObjectDetails, "grpObjectDetails");
            this._grpObjectDetails.Name = "grpObjectDetails";
            this._grpObjectDetails.TabStop = false;
            // 
            // _lblPeakPower
            // 
            resources.ApplyResources(this._lblPeakPower, "lblPeakPower");
            this._lblPeakPower.Name = "lblPeakPower";
            // 
            // _cboPanelType
            // 
            this._cboPanelType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this._cboPanelType, "cboPanelType");
            this._cboPanelType.Name = "cboPanelType";
            this._cboPanelType.SelectedIndexChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // _cboPositionType
            // 
            this._cboPositionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this._cboPositionType, "cboPositionType");
            this._cboPositionType.Name = "cboPositionType";
            this._cboPositionType.SelectedIndexChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // _numPeakPower
            // 
            this._numPeakPower.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this._numPeakPower, "numPeakPower");
            this._numPeakPower.MaxValue = 10000D;
            this._numPeakPower.Name = "numPeakPower";
            this._numPeakPower.ValueType = NumericValueType.Power;
            this._numPeakPower.ValueChanging += new System.EventHandler(this.OnValueChanged);
            this._numPeakPower.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // RoofPanelChunkPage
            // 
            this.Controls.Add(this._grpObjectDetails);
            this.Controls.Add(this._grpPreview);
            this.Controls.Add(this._grpBaseContour);
            this.Name = "RoofPanelChunkPage";
            resources.ApplyResources(this, "$this");
            this._grpBaseContour.ResumeLayout(false);
            this._grpBaseContour.PerformLayout();
            this._grpPreview.ResumeLayout(false);
            this._grpObjectDetails.ResumeLayout(false);
            this._grpObjectDetails.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._numPeakPower)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
        #endregion
    }
    #endregion
}
