/*
 * Edits one opening-element chunk inside a chunk edit dialog. ReadChunk loads a contour object and
 * a separate 2D point polygon; the buttons edit that polygon, and WriteChunk rebuilds the contour
 * from it before serializing. The type, side-part, thickness and depth controls write straight
 * into the contour. The initializing flag lets Initialize fill those controls without the handlers
 * echoing the values back. The preview checkboxes add or remove scene nodes in the parent dialog's
 * preview control, and every polygon edit rebuilds the opening solid if it is currently shown.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCatalog;
using Torvolio.CyCatalog.ChunkData;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.Openings
{
    /// <summary>
    /// A ChunkDataPage tied to the opening-element chunk ID. The polygon field holds the editable
    /// points, and the contour field holds everything else; the points are copied into the contour
    /// on each edit and on write.
    /// </summary>
    public class OpeningElementChunkPage : ChunkDataPage
    {
        /// <summary>
        /// Null when the parameterless constructor is used. The Show* preview methods read
        /// PreviewControl from it without a null check, so they need a real dialog; the
        /// auto-contour button returns early instead.
        /// </summary>
        private readonly ChunkEditDialog parentDialog;

        /// <summary>
        /// Null until ReadChunk returns a contour or UpdateContourFromPolygon creates an empty one.
        /// </summary>
        private BaseOpeningElementContour contour;

        /// <summary>
        /// Kept one-to-one with contourPointList items, because FillContourPointList adds exactly
        /// one item per point in order. List indices can therefore be used directly as polygon
        /// indices.
        /// </summary>
        private Poly2 polygon;

        /// <summary>
        /// Non-null only while the plane is in the preview scene; ShowParentPlane removes the old
        /// node before adding a new one.
        /// </summary>
        private ISceneNode parentPlaneNode;

        /// <summary>
        /// Non-null only while the solid is shown. Callers pass openingSolidNode != null to rebuild
        /// the solid only when it is already visible.
        /// </summary>
        private ISceneNode openingSolidNode;

        /// <summary>
        /// Non-null only while the base contour lines are in the preview scene.
        /// </summary>
        private ISceneNode baseContourNode;

        private GroupBox grpBaseContour;

        private GroupBox grpPreview;

        private CheckBox chkShowParentPlane;

        private CheckBox chkShowOpeningSolid;

        private SketchStatic sketch;

        private Label lblFrameThickness;

        private NumericEditor numFrameThickness;

        private Button btnAutoContour;

        private Button btnDelete;

        private Button btnEdit;

        private Button btnNew;

        private ListBox contourPointList;

        private Label lblDepthCorrection;

        private Label lblDepthCorrectionText;

        private GroupBox grpParams;

        private GroupBox grpObjectDetails;

        private ComboBox cboOpeningElementType;

        private Button btnRoundValues;

        private Label lblSideParts;

        private Label lblOpeningElementType;

        private Label lblSidePartRight;

        private NumericEditor numSidePartRight;

        private CheckBox chkSidePartRight;

        private Label lblSidePartLeft;

        private NumericEditor numSidePartLeft;

        private CheckBox chkSidePartLeft;

        private Label lblPredefinedPresentation;

        private ComboBox cboPredefinedPresentation;

        private CheckBox chkShowBaseContour;

        private NumericEditor numDepthCorrection;

        /// <summary>
        /// Set only inside Initialize, so control values assigned there do not flow back into the
        /// contour through the change handlers.
        /// </summary>
        private bool initializing;

        private CheckBox chkOutsideWall;
        private CheckBox chkThickness;

        /// <summary>
        /// Colour of the vertical line for the point currently selected in the list; all other
        /// points use LineColor.
        /// </summary>
        private static readonly Color4 SelectedLineColor = new Color4(1.0, 0.0, 0.0);

        /// <summary>
        /// Holds the single salmon, 0.4-transparency material added in the constructor, used to
        /// render the opening-solid preview.
        /// </summary>
        private readonly MaterialList previewMaterials = new MaterialList(1);

        private static readonly Color4 LineColor = new Color4(0.0, 1.0, 0.0);

        /// <summary>
        /// Parameterless form passes a null dialog, so the preview features are unusable on a page
        /// built this way.
        /// </summary>
        public OpeningElementChunkPage()
            : this(null)
        {
        }

        public OpeningElementChunkPage(ChunkEditDialog parentDialog)
            : base(TorvolioChunkIDs.CYG_CHUNK_ID_OPENING_ELEMENT, ResourceHelper.GetString("strChunkOpeningElementDescription"))
        {
            // Must run first because it creates the combo boxes that the loops below fill.
            InitializeComponent();
            this.parentDialog = parentDialog;
            // Items are added in enum value order. The casts between SelectedIndex and the enum
            // therefore assume each value's integer equals its position, for example the third
            // value being 2.
            cboOpeningElementType.Items.Clear();
            foreach (object value in Enum.GetValues(typeof(BaseOpeningObject.OpeningObjectType)))
            {
                cboOpeningElementType.Items.Add(ResourceHelper.GetString($"str{value}"));
            }

            cboPredefinedPresentation.Items.Clear();
            foreach (object value2 in Enum.GetValues(typeof(PredefinedRepresentationType)))
            {
                cboPredefinedPresentation.Items.Add(ResourceHelper.GetString($"strPredef{value2}"));
            }

            // Built once here and reused for every opening-solid preview.
            IMaterial material = SceneManager.CreateBaseMaterial();
            material.BaseColor.CopyValuesFrom(Color.Salmon);
            material.Transparency = 0.4;
            previewMaterials.Add(material);
        }

        private void ChkShowOpeningSolid_CheckedChanged(object sender, EventArgs e)
        {
            if (sender is CheckBox checkBox)
            {
                ShowOpeningSolid(checkBox.Checked);
            }
        }

        private void ChkShowParentPlane_CheckedChanged(object sender, EventArgs e)
        {
            if (sender is CheckBox checkBox)
            {
                ShowParentPlane(checkBox.Checked);
            }
        }

        private void ChkShowBaseContour_CheckedChanged(object sender, EventArgs e)
        {
            if (sender is CheckBox checkBox)
            {
                ShowBaseContour(checkBox.Checked);
            }
        }

        /// <summary>
        /// Redraws the contour lines so the newly selected point turns red; when the box is
        /// unchecked this only removes any existing node.
        /// </summary>
        private void ContourPointList_SelectedIndexChanged(object sender, EventArgs e)
        {
            UpdateButtons();
            ShowBaseContour(chkShowBaseContour.Checked);
        }

        private void ContourPointList_DoubleClick(object sender, EventArgs e)
        {
            BtnEdit_Click(sender, e);
        }

        private void BtnNew_Click(object sender, EventArgs e)
        {
            // A page whose chunk had no contour starts a new point list.
            if (polygon == null)
            {
                polygon = new Poly2();
            }

            // This same instance is given to the dialog and then stored in the polygon, so the new
            // point is whatever the dialog leaves in it.
            Vector2 vector = new Vector2();
            EditPointDialog editPointDialog = new EditPointDialog(vector)
            {
                Title = ResourceHelper.GetString("strNewContourPointTitle")
            };
            if (DialogResult.OK == editPointDialog.ShowDialog(this))
            {
                int selectedIndex = contourPointList.SelectedIndex;
                // Inserts before the selected point, otherwise appends. Example: with 4 points and
                // index 1 selected, the new point becomes index 1 and the old index 1 moves to 2.
                // With no selection (-1) it goes to the end.
                if (selectedIndex >= 0 && selectedIndex < polygon.PointCount)
                {
                    polygon.Points.Insert(selectedIndex, vector);
                }
                else
                {
                    polygon.Points.Add(vector);
                }

                // Refilling clears the list and with it the selection, so UpdateButtons then
                // disables Edit and Delete.
                FillContourPointList();
                UpdateContourFromPolygon();
                ShowOpeningSolid(openingSolidNode != null);
                UpdateButtons();
            }
        }

        private void BtnEdit_Click(object sender, EventArgs e)
        {
            if (polygon == null)
            {
                return;
            }

            int selectedIndex = contourPointList.SelectedIndex;
            if (selectedIndex >= 0 && selectedIndex < polygon.PointCount)
            {
                // The stored point itself is handed to the dialog and nothing is reassigned after
                // OK, so a change only reaches the polygon through that instance.
                EditPointDialog editPointDialog = new EditPointDialog(polygon[selectedIndex])
                {
                    Title = ResourceHelper.GetString("strEditContourPointTitle")
                };
                if (DialogResult.OK == editPointDialog.ShowDialog(this))
                {
                    FillContourPointList();
                    UpdateContourFromPolygon();
                    ShowOpeningSolid(openingSolidNode != null);
                    UpdateButtons();
                }
            }
        }

        private void BtnDelete_Click(object sender, EventArgs e)
        {
            if (polygon == null)
            {
                return;
            }

            int selectedIndex = contourPointList.SelectedIndex;
            // The range check also covers a list left out of step or with no selection (-1).
            if (selectedIndex >= 0 && selectedIndex < polygon.PointCount)
            {
                polygon.Points.RemoveAt(selectedIndex);
                FillContourPointList();
                UpdateContourFromPolygon();
                ShowOpeningSolid(openingSolidNode != null);
                UpdateButtons();
            }
        }

        private void BtnAutoContour_Click(object sender, EventArgs e)
        {
            if (parentDialog == null || parentDialog.ObjectNode == null)
            {
                return;
            }

            // A nonzero ParentOrigSize makes the user confirm first, and answering No cancels. It
            // is reset to zero only after a usable hull replaces the polygon.
            if (!contour.ParentOrigSize.NearEqual(Vector3.zeroVector) && MessageBox.Show(Torvolio.CaltaRa.Resources.Strings.msgRemoveSpecialMutatorChunk, Torvolio.CaltaRa.Resources.Strings.strRemoveMutatorChunk, MessageBoxButtons.YesNo) == DialogResult.No)
            {
                return;
            }

            Vector2List vector2List = new Vector2List();
            // Gathers every display-list vertex of the object node and its descendants, in world
            // space, as (x, z) pairs.
            CollectProjectedVertices(parentDialog.ObjectNode, vector2List);
            if (vector2List.Count >= 1)
            {
                // Example: the 8 corners of an axis-aligned box project to 4 distinct XZ points,
                // giving a 4-point hull once redundant points are removed.
                Poly2 poly = Poly2.ConvexHull(vector2List);
                poly.RemoveUnnecessaryPoints();
                // A hull with 2 or fewer points, or one that is not closed, is discarded and the
                // current polygon stays as it was.
                if (poly.PointCount > 2 && poly.Closed)
                {
                    polygon = poly;
                    FillContourPointList();
                    UpdateContourFromPolygon();
                    ShowOpeningSolid(openingSolidNode != null);
                    UpdateButtons();
                    contour.ParentOrigSize.CopyValuesFrom(Vector3.zeroVector);
                }
            }
        }

        private void BtnRoundValues_Click(object sender, EventArgs e)
        {
            if (polygon == null)
            {
                return;
            }

            // Points are changed in place, so the polygon keeps the same instances; the list,
            // contour and preview are then rebuilt from them.
            foreach (Vector2 point in polygon.Points)
            {
                point.x = Util.Round(point.x, 4);
                point.y = Util.Round(point.y, 4);
            }

            FillContourPointList();
            UpdateContourFromPolygon();
            ShowOpeningSolid(openingSolidNode != null);
            UpdateButtons();
        }

        private void ChkSidePartLeft_CheckedChanged(object sender, EventArgs e)
        {
            // Besides storing the flag, this enables or disables the matching width editor, so
            // Initialize calls UpdateSidePartEditors itself because this handler is skipped during
            // initialization.
            if (!initializing)
            {
                if (contour != null)
                {
                    contour.SidePartLeft = chkSidePartLeft.Checked;
                }

                UpdateSidePartEditors();
            }
        }

        private void NumSidePartLeft_ValueChanged(object sender, EventArgs e)
        {
            if (!initializing && contour != null)
            {
                contour.SidePartLeftWidth = numSidePartLeft.Value;
            }
        }

        private void ChkSidePartRight_CheckedChanged(object sender, EventArgs e)
        {
            if (!initializing)
            {
                if (contour != null)
                {
                    contour.SidePartRight = chkSidePartRight.Checked;
                }

                UpdateSidePartEditors();
            }
        }

        private void NumSidePartRight_ValueChanged(object sender, EventArgs e)
        {
            if (!initializing && contour != null)
            {
                contour.SidePartRightWidth = numSidePartRight.Value;
            }
        }

        private void NumFrameThickness_ValueChanged(object sender, EventArgs e)
        {
            if (!initializing && contour != null)
            {
                contour.ElementThickness = numFrameThickness.Value;
            }
        }

        private void NumDepthCorrection_ValueChanged(object sender, EventArgs e)
        {
            if (!initializing && contour != null)
            {
                contour.DepthCorrection = numDepthCorrection.Value;
            }
        }

        private void CboOpeningElementType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!initializing && contour != null)
            {
                // The index maps straight to the enum value, the same order the constructor used
                // to fill the list.
                contour.ElementType = (BaseOpeningObject.OpeningObjectType)cboOpeningElementType.SelectedIndex;
            }
        }

        private void CboPredefinedPresentation_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!initializing && contour != null)
            {
                contour.PredefinedRepresentation = (PredefinedRepresentationType)cboPredefinedPresentation.SelectedIndex;
            }
        }

        public override void Initialize()
        {
            // Every control assignment below fires its change handler; the flag makes those
            // handlers skip writing back into the contour.
            initializing = true;
            try
            {
                FillContourPointList();
                if (contour != null)
                {
                    numFrameThickness.Value = contour.ElementThickness;
                    chkThickness.Checked = contour.UseThickness;
                    numDepthCorrection.Value = contour.DepthCorrection;
                    chkOutsideWall.Checked = contour.IsOutside;
                    chkSidePartLeft.Checked = contour.SidePartLeft;
                    numSidePartLeft.Value = contour.SidePartLeftWidth;
                    chkSidePartRight.Checked = contour.SidePartRight;
                    numSidePartRight.Value = contour.SidePartRightWidth;
                    // The enum's integer value is used as the list index, which matches the order
                    // the constructor added the items.
                    cboOpeningElementType.SelectedIndex = (int)contour.ElementType;
                    cboPredefinedPresentation.SelectedIndex = (int)contour.PredefinedRepresentation;
                }

                UpdateButtons();
                // Needed here because the checkbox handlers skip this step while initializing is
                // true.
                UpdateSidePartEditors();
            }
            catch (Exception ex)
            {
                // Failures are logged, not rethrown, so the page can show partly filled controls;
                // finally still clears the flag.
                Logging.Log(this, "Initialize", ex.Message, LoggingType.Error);
            }
            finally
            {
                initializing = false;
            }
        }

        public override void ReadChunk(FileChunk fileChunk)
        {
            // When no contour comes back, polygon keeps its previous value (null on a fresh page).
            contour = BaseOpening.ReadOpeningElementChunk(fileChunk);
            if (contour != null)
            {
                polygon = contour.GetPolygon();
            }
        }

        public override FileChunk WriteChunk()
        {
            // Copies the edited polygon into the contour first. This also creates an empty contour
            // when none was read, so the writer is not given null.
            UpdateContourFromPolygon();
            return BaseOpening.WriteOpeningElementChunk(contour);
        }

        private void FillContourPointList()
        {
            contourPointList.Items.Clear();
            if (polygon != null)
            {
                foreach (Vector2 point in polygon.Points)
                {
                    // Each coordinate is shown with 16 decimal places, in polygon order.
                    contourPointList.Items.Add($"{point.x.ToString("f16")}, {point.y.ToString("f16")}");
                }
            }
        }

        private void UpdateContourFromPolygon()
        {
            if (contour == null)
            {
                contour = new BaseOpeningElementContour();
            }

            // Clears the old points first, so calling this repeatedly never duplicates them. An
            // empty or null polygon leaves the contour with no points.
            contour.Clear();
            if (polygon != null && polygon.PointCount > 0)
            {
                // The first point becomes the contour origin before the whole polygon, that point
                // included, is added.
                contour.Origin.CopyValuesFrom(polygon[0]);
                contour.AddPoly(polygon);
            }
        }

        private void UpdateButtons()
        {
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

        private void UpdateSidePartEditors()
        {
            numSidePartLeft.Enabled = chkSidePartLeft.Checked;
            numSidePartRight.Enabled = chkSidePartRight.Checked;
        }

        private void ShowOpeningSolid(bool show)
        {
            if (openingSolidNode != null)
            {
                parentDialog.PreviewControl.Scene.RemoveObject(openingSolidNode);
                openingSolidNode = null;
            }

            if (show && contour != null)
            {
                // Works on a clone, so preview-only changes to ParentOrigSize never reach the
                // contour that WriteChunk saves.
                var baseOpeningElementContour = (BaseOpeningElementContour)contour.Clone();
                if (!contour.ParentOrigSize.NearEqual(Vector3.zeroVector))
                {
                    // Example: a polygon bounding box 1.2 wide and 2.0 high gives the clone a
                    // ParentOrigSize of (1.2, 0, 2.0).
                    BBox2 bBox = contour.GetPolygon().GetBBox();
                    baseOpeningElementContour.ParentOrigSize = new Vector3(bBox.Width, 0.0, bBox.Height);
                }

                // Builds a wall hole from the cloned contour along negative Y, constructs its
                // solid, and turns it into a scene node with the preview material.
                BaseHole baseHole = new BaseHole(null, null, baseOpeningElementContour, null, Vector3.negativeUnitY, null, HoleType.Wall, true);
                baseHole.ConstructSolidGeometry();
                openingSolidNode = baseHole.OpeningSolid.VisualizationObject(previewMaterials);
                parentDialog.PreviewControl.Scene.AddObject(openingSolidNode);
            }

            parentDialog.PreviewControl.Refresh();
        }

        private void ShowParentPlane(bool show)
        {
            if (parentPlaneNode != null)
            {
                parentDialog.PreviewControl.Scene.RemoveObject(parentPlaneNode);
                parentPlaneNode = null;
            }

            if (show)
            {
                IGeometryNode geometryNode = SceneManager.CreateGeometryNode();
                geometryNode.Material.BaseColor.CopyValuesFrom(Color.Green);
                geometryNode.Material.Transparency = 0.8;
                // A 4 by 4 square at y = 0 centred on the origin, added twice: this quad has
                // normals along -Y, and the next lists the same corners in reverse order with
                // normals along +Y.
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
                parentPlaneNode = geometryNode;
                parentDialog.PreviewControl.Scene.AddObject(parentPlaneNode);
            }

            parentDialog.PreviewControl.Refresh();
        }

        private void ShowBaseContour(bool show)
        {
            if (baseContourNode != null)
            {
                parentDialog.PreviewControl.Scene.RemoveObject(baseContourNode);
                baseContourNode = null;
            }

            if (show && polygon != null)
            {
                int selectedIndex = contourPointList.SelectedIndex;
                IGeometryNode geometryNode = SceneManager.CreateGeometryNode();
                // Each point becomes an endless line parallel to Y through (x, 0, y). Polygon y
                // maps to world z, the same axis CollectProjectedVertices keeps when projecting.
                for (int i = 0; i < polygon.Points.Count; i++)
                {
                    Vector2 vector = polygon.Points[i];
                    ColoredLine3 coloredLine = new ColoredLine3();
                    coloredLine.Color = ((i == selectedIndex) ? SelectedLineColor : LineColor);
                    coloredLine.Line.p1.x = vector.x;
                    coloredLine.Line.p1.y = 0.0;
                    coloredLine.Line.p1.z = vector.y;
                    coloredLine.Line.p2.x = vector.x;
                    coloredLine.Line.p2.y = 1.0;
                    coloredLine.Line.p2.z = vector.y;
                    coloredLine.Endless = true;
                    coloredLine.ParentNode = geometryNode;
                    geometryNode.Lines3D.Add(coloredLine);
                }

                baseContourNode = geometryNode;
                parentDialog.PreviewControl.Scene.AddObject(baseContourNode);
            }

            parentDialog.PreviewControl.Refresh();
        }

        /// <summary>
        /// Recurses depth-first through the node tree. A node without a display list adds nothing
        /// but its children are still visited, and a null point list stops the whole walk.
        /// </summary>
        private static void CollectProjectedVertices(ISceneNode node, Vector2List points)
        {
            if (points != null)
            {
                IDisplayList displayList = node.DisplayList;
                if (displayList != null)
                {
                    Matrix4 matrix = node.WorldTransform.Matrix;
                    Vector3 vector = new Vector3();
                    VertexArray vertices = displayList.Vertices;
                    for (int i = 0; i < displayList.VertexCount; i++)
                    {
                        Vertex item = vertices.GetItem(i);
                        vector.SetValues(item.x, item.y, item.z);
                        // Applies the node's world matrix before dropping y, so nested and moved
                        // children land in the same XZ frame as the contour.
                        vector.Transform(matrix);
                        points.Add(new Vector2(vector.x, vector.z));
                    }
                }

                for (int j = 0; j < node.ChildCount; j++)
                {
                    CollectProjectedVertices(node.GetChild(j), points);
                }
            }
        }

        /// <summary>
        /// Designer-style layout and event wiring. It sets the numeric ranges: depth correction -10
        /// to 10, side-part widths 0.01 to 10, and a frame thickness maximum of 10.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(OpeningElementChunkPage));
            this.grpBaseContour = new System.Windows.Forms.GroupBox();
            this.btnRoundValues = new System.Windows.Forms.Button();
            this.btnAutoContour = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.btnNew = new System.Windows.Forms.Button();
            this.contourPointList = new System.Windows.Forms.ListBox();
            this.grpParams = new System.Windows.Forms.GroupBox();
            this.chkOutsideWall = new System.Windows.Forms.CheckBox();
            this.numDepthCorrection = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numFrameThickness = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDepthCorrectionText = new System.Windows.Forms.Label();
            this.lblDepthCorrection = new System.Windows.Forms.Label();
            this.lblFrameThickness = new System.Windows.Forms.Label();
            this.sketch = new Torvolio.CyGUI.Sketches.SketchStatic();
            this.grpPreview = new System.Windows.Forms.GroupBox();
            this.chkShowBaseContour = new System.Windows.Forms.CheckBox();
            this.chkShowParentPlane = new System.Windows.Forms.CheckBox();
            this.chkShowOpeningSolid = new System.Windows.Forms.CheckBox();
            this.grpObjectDetails = new System.Windows.Forms.GroupBox();
            this.lblPredefinedPresentation = new System.Windows.Forms.Label();
            this.cboPredefinedPresentation = new System.Windows.Forms.ComboBox();
            this.lblSidePartRight = new System.Windows.Forms.Label();
            this.numSidePartRight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkSidePartRight = new System.Windows.Forms.CheckBox();
            this.lblSidePartLeft = new System.Windows.Forms.Label();
            this.numSidePartLeft = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkSidePartLeft = new System.Windows.Forms.CheckBox();
            this.lblSideParts = new System.Windows.Forms.Label();
            this.lblOpeningElementType = new System.Windows.Forms.Label();
            this.cboOpeningElementType = new System.Windows.Forms.ComboBox();
            this.chkThickness = new System.Windows.Forms.CheckBox();
            this.grpBaseContour.SuspendLayout();
            this.grpParams.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numDepthCorrection)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFrameThickness)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.sketch)).BeginInit();
            this.grpPreview.SuspendLayout();
            this.grpObjectDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSidePartRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSidePartLeft)).BeginInit();
            base.SuspendLayout();
            this.grpBaseContour.Controls.Add(this.btnRoundValues);
            this.grpBaseContour.Controls.Add(this.btnAutoContour);
            this.grpBaseContour.Controls.Add(this.btnDelete);
            this.grpBaseContour.Controls.Add(this.btnEdit);
            this.grpBaseContour.Controls.Add(this.btnNew);
            this.grpBaseContour.Controls.Add(this.contourPointList);
            resources.ApplyResources(this.grpBaseContour, "grpBaseContour");
            this.grpBaseContour.Name = "grpBaseContour";
            this.grpBaseContour.TabStop = false;
            resources.ApplyResources(this.btnRoundValues, "btnRoundValues");
            this.btnRoundValues.Name = "btnRoundValues";
            this.btnRoundValues.Click += new System.EventHandler(BtnRoundValues_Click);
            resources.ApplyResources(this.btnAutoContour, "btnAutoContour");
            this.btnAutoContour.Name = "btnAutoContour";
            this.btnAutoContour.Click += new System.EventHandler(BtnAutoContour_Click);
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Click += new System.EventHandler(BtnDelete_Click);
            resources.ApplyResources(this.btnEdit, "btnEdit");
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Click += new System.EventHandler(BtnEdit_Click);
            resources.ApplyResources(this.btnNew, "btnNew");
            this.btnNew.Name = "btnNew";
            this.btnNew.Click += new System.EventHandler(BtnNew_Click);
            resources.ApplyResources(this.contourPointList, "contourPointList");
            this.contourPointList.Name = "contourPointList";
            this.contourPointList.SelectedIndexChanged += new System.EventHandler(ContourPointList_SelectedIndexChanged);
            this.contourPointList.DoubleClick += new System.EventHandler(ContourPointList_DoubleClick);
            resources.ApplyResources(this.grpParams, "grpParams");
            this.grpParams.Controls.Add(this.chkThickness);
            this.grpParams.Controls.Add(this.chkOutsideWall);
            this.grpParams.Controls.Add(this.numDepthCorrection);
            this.grpParams.Controls.Add(this.numFrameThickness);
            this.grpParams.Controls.Add(this.lblDepthCorrectionText);
            this.grpParams.Controls.Add(this.lblDepthCorrection);
            this.grpParams.Controls.Add(this.lblFrameThickness);
            this.grpParams.Controls.Add(this.sketch);
            this.grpParams.Name = "grpParams";
            this.grpParams.TabStop = false;
            resources.ApplyResources(this.chkOutsideWall, "chkOutsideWall");
            this.chkOutsideWall.Name = "chkOutsideWall";
            this.chkOutsideWall.UseVisualStyleBackColor = true;
            this.chkOutsideWall.CheckedChanged += new System.EventHandler(ChkOutsideWall_CheckedChanged);
            this.numDepthCorrection.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numDepthCorrection, "numDepthCorrection");
            this.numDepthCorrection.MaxValue = 10.0;
            this.numDepthCorrection.MinValue = -10.0;
            this.numDepthCorrection.Name = "numDepthCorrection";
            this.numDepthCorrection.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numDepthCorrection.ValueChanged += new System.EventHandler(NumDepthCorrection_ValueChanged);
            this.numFrameThickness.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numFrameThickness, "numFrameThickness");
            this.numFrameThickness.MaxValue = 10.0;
            this.numFrameThickness.Name = "numFrameThickness";
            this.numFrameThickness.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numFrameThickness.ValueChanged += new System.EventHandler(NumFrameThickness_ValueChanged);
            resources.ApplyResources(this.lblDepthCorrectionText, "lblDepthCorrectionText");
            this.lblDepthCorrectionText.Name = "lblDepthCorrectionText";
            resources.ApplyResources(this.lblDepthCorrection, "lblDepthCorrection");
            this.lblDepthCorrection.Name = "lblDepthCorrection";
            resources.ApplyResources(this.lblFrameThickness, "lblFrameThickness");
            this.lblFrameThickness.Name = "lblFrameThickness";
            this.sketch.BackColor = System.Drawing.Color.White;
            this.sketch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.sketch, "sketch");
            this.sketch.Name = "sketch";
            this.sketch.TabStop = false;
            resources.ApplyResources(this.grpPreview, "grpPreview");
            this.grpPreview.Controls.Add(this.chkShowBaseContour);
            this.grpPreview.Controls.Add(this.chkShowParentPlane);
            this.grpPreview.Controls.Add(this.chkShowOpeningSolid);
            this.grpPreview.Name = "grpPreview";
            this.grpPreview.TabStop = false;
            resources.ApplyResources(this.chkShowBaseContour, "chkShowBaseContour");
            this.chkShowBaseContour.Name = "chkShowBaseContour";
            this.chkShowBaseContour.CheckedChanged += new System.EventHandler(ChkShowBaseContour_CheckedChanged);
            resources.ApplyResources(this.chkShowParentPlane, "chkShowParentPlane");
            this.chkShowParentPlane.Name = "chkShowParentPlane";
            this.chkShowParentPlane.CheckedChanged += new System.EventHandler(ChkShowParentPlane_CheckedChanged);
            resources.ApplyResources(this.chkShowOpeningSolid, "chkShowOpeningSolid");
            this.chkShowOpeningSolid.Name = "chkShowOpeningSolid";
            this.chkShowOpeningSolid.CheckedChanged += new System.EventHandler(ChkShowOpeningSolid_CheckedChanged);
            this.grpObjectDetails.Controls.Add(this.lblPredefinedPresentation);
            this.grpObjectDetails.Controls.Add(this.cboPredefinedPresentation);
            this.grpObjectDetails.Controls.Add(this.lblSidePartRight);
            this.grpObjectDetails.Controls.Add(this.numSidePartRight);
            this.grpObjectDetails.Controls.Add(this.chkSidePartRight);
            this.grpObjectDetails.Controls.Add(this.lblSidePartLeft);
            this.grpObjectDetails.Controls.Add(this.numSidePartLeft);
            this.grpObjectDetails.Controls.Add(this.chkSidePartLeft);
            this.grpObjectDetails.Controls.Add(this.lblSideParts);
            this.grpObjectDetails.Controls.Add(this.lblOpeningElementType);
            this.grpObjectDetails.Controls.Add(this.cboOpeningElementType);
            resources.ApplyResources(this.grpObjectDetails, "grpObjectDetails");
            this.grpObjectDetails.Name = "grpObjectDetails";
            this.grpObjectDetails.TabStop = false;
            resources.ApplyResources(this.lblPredefinedPresentation, "lblPredefinedPresentation");
            this.lblPredefinedPresentation.Name = "lblPredefinedPresentation";
            this.cboPredefinedPresentation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboPredefinedPresentation, "cboPredefinedPresentation");
            this.cboPredefinedPresentation.Name = "cboPredefinedPresentation";
            this.cboPredefinedPresentation.SelectedIndexChanged += new System.EventHandler(CboPredefinedPresentation_SelectedIndexChanged);
            resources.ApplyResources(this.lblSidePartRight, "lblSidePartRight");
            this.lblSidePartRight.Name = "lblSidePartRight";
            this.numSidePartRight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numSidePartRight, "numSidePartRight");
            this.numSidePartRight.MaxValue = 10.0;
            this.numSidePartRight.MinValue = 0.01;
            this.numSidePartRight.Name = "numSidePartRight";
            this.numSidePartRight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numSidePartRight.ValueChanged += new System.EventHandler(NumSidePartRight_ValueChanged);
            resources.ApplyResources(this.chkSidePartRight, "chkSidePartRight");
            this.chkSidePartRight.Name = "chkSidePartRight";
            this.chkSidePartRight.UseVisualStyleBackColor = true;
            this.chkSidePartRight.CheckedChanged += new System.EventHandler(ChkSidePartRight_CheckedChanged);
            resources.ApplyResources(this.lblSidePartLeft, "lblSidePartLeft");
            this.lblSidePartLeft.Name = "lblSidePartLeft";
            this.numSidePartLeft.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numSidePartLeft, "numSidePartLeft");
            this.numSidePartLeft.MaxValue = 10.0;
            this.numSidePartLeft.MinValue = 0.01;
            this.numSidePartLeft.Name = "numSidePartLeft";
            this.numSidePartLeft.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numSidePartLeft.ValueChanged += new System.EventHandler(NumSidePartLeft_ValueChanged);
            resources.ApplyResources(this.chkSidePartLeft, "chkSidePartLeft");
            this.chkSidePartLeft.Name = "chkSidePartLeft";
            this.chkSidePartLeft.UseVisualStyleBackColor = true;
            this.chkSidePartLeft.CheckedChanged += new System.EventHandler(ChkSidePartLeft_CheckedChanged);
            resources.ApplyResources(this.lblSideParts, "lblSideParts");
            this.lblSideParts.Name = "lblSideParts";
            resources.ApplyResources(this.lblOpeningElementType, "lblOpeningElementType");
            this.lblOpeningElementType.Name = "lblOpeningElementType";
            this.cboOpeningElementType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboOpeningElementType, "cboOpeningElementType");
            this.cboOpeningElementType.Name = "cboOpeningElementType";
            this.cboOpeningElementType.SelectedIndexChanged += new System.EventHandler(CboOpeningElementType_SelectedIndexChanged);
            resources.ApplyResources(this.chkThickness, "chkThickness");
            this.chkThickness.Name = "chkThickness";
            this.chkThickness.UseVisualStyleBackColor = true;
            this.chkThickness.CheckedChanged += new System.EventHandler(ChkThickness_CheckedChanged);
            base.Controls.Add(this.grpObjectDetails);
            base.Controls.Add(this.grpPreview);
            base.Controls.Add(this.grpParams);
            base.Controls.Add(this.grpBaseContour);
            base.Name = "OpeningElementChunkPage";
            resources.ApplyResources(this, "$this");
            this.grpBaseContour.ResumeLayout(false);
            this.grpParams.ResumeLayout(false);
            this.grpParams.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numDepthCorrection)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFrameThickness)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.sketch)).EndInit();
            this.grpPreview.ResumeLayout(false);
            this.grpObjectDetails.ResumeLayout(false);
            this.grpObjectDetails.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSidePartRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSidePartLeft)).EndInit();
            base.ResumeLayout(false);
        }

        /// <summary>
        /// Unlike the other parameter handlers, this one and ChkThickness_CheckedChanged do not
        /// check initializing. During Initialize they write back the value just read from the
        /// contour.
        /// </summary>
        private void ChkOutsideWall_CheckedChanged(object sender, EventArgs e)
        {
            if (contour != null)
            {
                contour.IsOutside = chkOutsideWall.Checked;
            }
        }

        private void ChkThickness_CheckedChanged(object sender, EventArgs e)
        {
            if (contour != null)
            {
                contour.UseThickness = chkThickness.Checked;
            }
        }
    }
}
