/*
 * A chunk editor page for the outline of an opening. It reads the opening chunk's contour list and
 * edits the first contour as a 2D polygon, either point by point or by taking the convex hull of
 * the previewed object, then writes the list back. The field poly is the working copy. After each
 * change, the point list is refilled, UpdateContourList copies poly into the first contour, and
 * the opening solid in the parent dialog's preview is rebuilt if it is shown. A semi-transparent
 * opening solid and a green reference plane at y = 0 can be toggled in that preview.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa.Collections;
using Torvolio.CyCatalog;
using Torvolio.CyCatalog.ChunkData;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.CaltaRa.Elements.Openings
{
    public class OpeningChunkPage : ChunkDataPage
    {
        /// <summary>
        /// Provides the preview control and the object node used for the automatic contour. It is
        /// null when the parameterless constructor is used.
        /// </summary>
        private ChunkEditDialog parentDialog;

        /// <summary>
        /// Chunk data as read and written. Only element 0 is changed here; any further contours are
        /// written back as they were read.
        /// </summary>
        private BaseOpeningContourList contourList;

        /// <summary>
        /// Working polygon for contour 0. It stays null until a chunk with contours is read, a
        /// point is added or an automatic contour is accepted.
        /// </summary>
        private Poly2 poly;

        /// <summary>
        /// The preview node currently in the scene, or null when hidden. It is kept so it can be
        /// removed before a rebuild.
        /// </summary>
        private ISceneNode openingObject;

        private ISceneNode parentPlaneObject;

        /// <summary>
        /// Holds the single material the opening solid is drawn with.
        /// </summary>
        private MaterialList materialList = new MaterialList(1);

        private ListBox contourPointList;

        private UltraCheckEditor chkShowOpeningSolid;

        private UltraCheckEditor chkShowParentPlane;

        private UltraButton btnNew;

        private UltraButton btnEdit;

        private UltraButton btnDelete;

        private UltraButton btnAutoContour;

        private Label lblContourPoints;

        private void chkShowOpeningSolid_CheckedChanged(object sender, EventArgs e)
        {
            if (sender is UltraCheckEditor ultraCheckEditor)
            {
                ShowOpening(ultraCheckEditor.Checked);
            }
        }

        private void chkShowParentPlane_CheckedChanged(object sender, EventArgs e)
        {
            if (sender is UltraCheckEditor ultraCheckEditor)
            {
                ShowParentPlane(ultraCheckEditor.Checked);
            }
        }

        private void contourPointList_SelectedIndexChanged(object sender, EventArgs e)
        {
            EnableButtons();
        }

        private void contourPointList_DoubleClick(object sender, EventArgs e)
        {
            btnEdit_Click(sender, e);
        }

        private void btnNew_Click(object sender, EventArgs e)
        {
            Vector2 value = new Vector2();
            EditPointDialog editPointDialog = new EditPointDialog(value);
            editPointDialog.Title = ResourceHelper.GetString("strNewContourPointTitle");
            if (DialogResult.OK != editPointDialog.ShowDialog(this))
            {
                return;
            }
            // If nothing was read from the chunk and no contour was created, poly is null here,
            // so a new contour is started.
            if (poly == null)
            {
                poly = new Poly2();
            }
            // With a row selected, the new point goes in front of it; otherwise it is appended.
            // For example, with three points and row 1 selected, the new point becomes index 1 and
            // the old points 1 and 2 move to 2 and 3.
            int selectedIndex = contourPointList.SelectedIndex;
            if (selectedIndex >= 0 && selectedIndex < poly.PointCount)
            {
                poly.Points.Insert(selectedIndex, value);
            }
            else
            {
                poly.Points.Add(value);
            }
            FillContourPointList();
            UpdateContourList();
            // Passing whether a solid exists now means it is rebuilt only if it was already
            // visible.
            ShowOpening(openingObject != null);
            EnableButtons();
        }

        private void btnEdit_Click(object sender, EventArgs e)
        {
            if (!(poly == null))
            {
                int selectedIndex = contourPointList.SelectedIndex;
                // The dialog receives the stored point itself, and the views are refreshed only
                // after OK.
                if (selectedIndex >= 0 && selectedIndex < poly.PointCount && DialogResult.OK == new EditPointDialog(poly[selectedIndex])
                {
                    Title = ResourceHelper.GetString("strEditContourPointTitle")
                }.ShowDialog(this))
                {
                    FillContourPointList();
                    UpdateContourList();
                    ShowOpening(openingObject != null);
                    EnableButtons();
                }
            }
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            if (!(poly == null))
            {
                int selectedIndex = contourPointList.SelectedIndex;
                if (selectedIndex >= 0 && selectedIndex < poly.PointCount)
                {
                    poly.Points.RemoveAt(selectedIndex);
                    FillContourPointList();
                    UpdateContourList();
                    ShowOpening(openingObject != null);
                    EnableButtons();
                }
            }
        }

        /// <summary>
        /// Builds a contour from the preview object. Every vertex in its scene tree is moved to
        /// world space and projected onto x and z. The convex hull is then taken and cleaned with
        /// RemoveUnnecessaryPoints. The hull replaces poly only if it is closed and has at least
        /// three points; otherwise the current contour stays.
        /// </summary>
        private void btnAutoContour_Click(object sender, EventArgs e)
        {
            if (parentDialog == null || parentDialog.ObjectNode == null)
            {
                return;
            }
            Vector2List vector2List = new Vector2List();
            CollectProjectedVertices(parentDialog.ObjectNode, vector2List);
            if (vector2List.Count < 1)
            {
                return;
            }
            // This local shadows the field and is assigned to it only after the check below.
            Poly2 poly = Poly2.ConvexHull(vector2List);
            poly.RemoveUnnecessaryPoints();
            if (poly.PointCount > 2 && poly.Closed)
            {
                this.poly = poly;
                FillContourPointList();
                UpdateContourList();
                ShowOpening(openingObject != null);
                EnableButtons();
            }
        }

        public override void Initialize()
        {
            FillContourPointList();
            EnableButtons();
        }

        /// <summary>
        /// Only the first contour's polygon becomes editable. A null or empty list leaves poly as
        /// it was.
        /// </summary>
        public override void ReadChunk(FileChunk fileChunk)
        {
            contourList = BaseOpening.ReadOpeningChunk(fileChunk);
            if (contourList != null && contourList.Count > 0)
            {
                poly = contourList[0].GetPolygon();
            }
        }

        /// <summary>
        /// Syncs poly into contour 0 first, so the written chunk matches the points shown.
        /// </summary>
        public override FileChunk WriteChunk()
        {
            UpdateContourList();
            return BaseOpening.WriteOpeningChunk(contourList);
        }

        private void FillContourPointList()
        {
            contourPointList.Items.Clear();
            if (poly == null)
            {
                return;
            }
            foreach (Vector2 point in poly.Points)
            {
                // Each point is shown as x, y with five decimals; for example, (1.5, 0.25) becomes
                // 1.50000, 0.25000.
                contourPointList.Items.Add($"{point.x.ToString("f5")}, {point.y.ToString("f5")}");
            }
        }

        /// <summary>
        /// Does nothing while poly is null or empty. Otherwise it makes sure contour 0 exists,
        /// clears it, sets its origin to the first point and adds the whole polygon.
        /// </summary>
        private void UpdateContourList()
        {
            if (poly != null && poly.PointCount > 0)
            {
                if (contourList == null)
                {
                    contourList = new BaseOpeningContourList(1);
                }
                if (contourList.Count == 0)
                {
                    contourList.Add(new BaseOpeningContour());
                }
                contourList[0].Clear();
                contourList[0].Origin.CopyValuesFrom(poly[0]);
                contourList[0].AddPoly(poly);
            }
        }

        private void EnableButtons()
        {
            // Edit and delete need a selected row. Refilling the list clears its items, so both
            // are disabled until a row is picked again.
            if (contourPointList.SelectedIndex >= 0)
            {
                btnEdit.Enabled = true;
                btnDelete.Enabled = true;
            }
            else
            {
                btnEdit.Enabled = false;
                btnDelete.Enabled = false;
            }
        }

        /// <summary>
        /// Always removes the old solid first. Then, if asked and a contour exists, it builds a
        /// wall hole from the contour list with Vector3.negativeUnitY as its direction argument,
        /// constructs the solid geometry and adds its visualization. The preview refreshes in every
        /// case.
        /// </summary>
        private void ShowOpening(bool show)
        {
            if (openingObject != null)
            {
                parentDialog.PreviewControl.Scene.RemoveObject(openingObject);
                openingObject = null;
            }
            if (show && contourList != null && contourList.Count > 0)
            {
                BaseHole baseHole = new BaseHole(null, null, contourList, null, Vector3.negativeUnitY, null, HoleType.Wall, true);
                baseHole.ConstructSolidGeometry();
                openingObject = baseHole.OpeningSolid.VisualizationObject(materialList);
                parentDialog.PreviewControl.Scene.AddObject(openingObject);
            }
            parentDialog.PreviewControl.Refresh();
        }

        /// <summary>
        /// The plane is a square from −2 to 2 in x and z at y = 0, built as two faces. One face has
        /// normals along −Y, the other along +Y in reversed vertex order, and texture coordinates
        /// run from 0 to 1 across it.
        /// </summary>
        private void ShowParentPlane(bool show)
        {
            if (parentPlaneObject != null)
            {
                parentDialog.PreviewControl.Scene.RemoveObject(parentPlaneObject);
                parentPlaneObject = null;
            }
            if (show)
            {
                IGeometryNode geometryNode = SceneManager.CreateGeometryNode();
                geometryNode.Material.BaseColor.CopyValuesFrom(Color.Green);
                geometryNode.Material.Transparency = 0.8;
                geometryNode.AddVertex(-2.0, 0.0, -2.0, 0.0, -1.0, 0.0, 0.0, 0.0);
                geometryNode.AddVertex(-2.0, 0.0, 2.0, 0.0, -1.0, 0.0, 0.0, 1.0);
                geometryNode.AddVertex(2.0, 0.0, 2.0, 0.0, -1.0, 0.0, 1.0, 1.0);
                geometryNode.AddVertex(2.0, 0.0, -2.0, 0.0, -1.0, 0.0, 1.0, 0.0);
                geometryNode.AddFace();
                geometryNode.AddVertex(-2.0, 0.0, -2.0, 0.0, 1.0, 0.0, 0.0, 0.0);
                geometryNode.AddVertex(2.0, 0.0, -2.0, 0.0, 1.0, 0.0, 1.0, 0.0);
                geometryNode.AddVertex(2.0, 0.0, 2.0, 0.0, 1.0, 0.0, 1.0, 1.0);
                geometryNode.AddVertex(-2.0, 0.0, 2.0, 0.0, 1.0, 0.0, 0.0, 1.0);
                geometryNode.AddFace();
                parentPlaneObject = geometryNode;
                parentDialog.PreviewControl.Scene.AddObject(parentPlaneObject);
            }
            parentDialog.PreviewControl.Refresh();
        }

        /// <summary>
        /// Walks the node and its children depth-first, appending to the one shared list. After the
        /// world transform, y is dropped, which projects each vertex onto the x/z plane.
        /// </summary>
        private void CollectProjectedVertices(ISceneNode node, Vector2List points)
        {
            if (points == null)
            {
                return;
            }
            IDisplayList displayList = node.DisplayList;
            if (displayList != null)
            {
                Matrix4 matrix = node.WorldTransform.Matrix;
                Vector3 value = new Vector3();
                VertexArray vertices = displayList.Vertices;
                for (int i = 0; i < displayList.VertexCount; i++)
                {
                    Vertex item = vertices.GetItem(i);
                    value.SetValues(item.x, item.y, item.z);
                    value.Transform(matrix);
                    points.Add(new Vector2(value.x, value.z));
                }
            }
            for (int i = 0; i < node.ChildCount; i++)
            {
                CollectProjectedVertices(node.GetChild(i), points);
            }
        }

        /// <summary>
        /// Creates the page with no parent dialog, in which case the auto contour button returns
        /// without doing anything.
        /// </summary>
        public OpeningChunkPage()
            : this((ChunkEditDialog)null)
        {
        }

        /// <summary>
        /// Builds the controls, keeps the parent dialog and adds the single material for the
        /// opening solid: salmon at 0.4 transparency.
        /// </summary>
        public OpeningChunkPage(ChunkEditDialog parentDialog)
            : base(TorvolioChunkIDs.CYG_CHUNK_ID_OPENING, ResourceHelper.GetString("strChunkOpeningDescription"))
        {
            InitializeComponent();
            this.parentDialog = parentDialog;
            IMaterial material = SceneManager.CreateBaseMaterial();
            material.BaseColor.CopyValuesFrom(Color.Salmon);
            material.Transparency = 0.4;
            materialList.Add(material);
        }

        /// <summary>
        /// Creates the controls, applies their layout and text from the page's resources, and wires
        /// each control's events to the handlers above.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Torvolio.CaltaRa.Elements.Openings.OpeningChunkPage));
            this.lblContourPoints = new System.Windows.Forms.Label();
            this.contourPointList = new System.Windows.Forms.ListBox();
            this.chkShowOpeningSolid = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.chkShowParentPlane = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.btnNew = new Infragistics.Win.Misc.UltraButton();
            this.btnEdit = new Infragistics.Win.Misc.UltraButton();
            this.btnDelete = new Infragistics.Win.Misc.UltraButton();
            this.btnAutoContour = new Infragistics.Win.Misc.UltraButton();
            ((System.ComponentModel.ISupportInitialize)(this.chkShowOpeningSolid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkShowParentPlane)).BeginInit();
            this.SuspendLayout();
            // 
            // lblContourPoints
            // 
            resources.ApplyResources(this.lblContourPoints, "lblContourPoints");
            this.lblContourPoints.Name = "lblContourPoints";
            // 
            // contourPointList
            // 
            resources.ApplyResources(this.contourPointList, "contourPointList");
            this.contourPointList.Name = "contourPointList";
            this.contourPointList.SelectedIndexChanged += new System.EventHandler(this.contourPointList_SelectedIndexChanged);
            this.contourPointList.DoubleClick += new System.EventHandler(this.contourPointList_DoubleClick);
            // 
            // chkShowOpeningSolid
            // 
            resources.ApplyResources(this.chkShowOpeningSolid, "chkShowOpeningSolid");
            this.chkShowOpeningSolid.Name = "chkShowOpeningSolid";
            this.chkShowOpeningSolid.CheckedChanged += new System.EventHandler(this.chkShowOpeningSolid_CheckedChanged);
            // 
            // chkShowParentPlane
            // 
            resources.ApplyResources(this.chkShowParentPlane, "chkShowParentPlane");
            this.chkShowParentPlane.Name = "chkShowParentPlane";
            this.chkShowParentPlane.CheckedChanged += new System.EventHandler(this.chkShowParentPlane_CheckedChanged);
            // 
            // btnNew
            // 
            resources.ApplyResources(this.btnNew, "btnNew");
            this.btnNew.Name = "btnNew";
            this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
            // 
            // btnEdit
            // 
            resources.ApplyResources(this.btnEdit, "btnEdit");
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // btnDelete
            // 
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnAutoContour
            // 
            resources.ApplyResources(this.btnAutoContour, "btnAutoContour");
            this.btnAutoContour.Name = "btnAutoContour";
            this.btnAutoContour.Click += new System.EventHandler(this.btnAutoContour_Click);
            // 
            // OpeningChunkPage
            // 
            this.Controls.Add(this.btnAutoContour);
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.btnEdit);
            this.Controls.Add(this.btnNew);
            this.Controls.Add(this.chkShowParentPlane);
            this.Controls.Add(this.chkShowOpeningSolid);
            this.Controls.Add(this.contourPointList);
            this.Controls.Add(this.lblContourPoints);
            this.Name = "OpeningChunkPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.chkShowOpeningSolid)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkShowParentPlane)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
