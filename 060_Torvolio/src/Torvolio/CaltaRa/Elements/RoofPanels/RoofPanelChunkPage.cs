/*
 * Edits a roof panel's base contour and panel details as one page of a chunk editing dialog, and
 * previews the result in that dialog's 3D scene. ReadChunk loads a contour and its polygon. The
 * user then edits the polygon point by point, replaces it with the convex hull of the parent
 * object's vertices, or rounds its values. After each change the point list, the contour, the
 * preview and the buttons are refreshed in that order. moContourPoly is the edited form and
 * moBaseContour is rebuilt from it, also in WriteChunk before saving. Initialize pushes the
 * contour's values into the controls while mbInitializing keeps their change handlers from writing
 * back.
 */
namespace Torvolio.CaltaRa.Elements.RoofPanels
{
	using System;
	using System.ComponentModel;
	using System.Windows.Forms;

	using Torvolio.CyCatalog;
	using Torvolio.CyCatalog.ChunkData;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Collections;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.PrilaZo.IO;
	using Torvolio.CyVisu;
	using Torvolio.CyVisu.Collections;
	using Torvolio.CyVisu.Geometry;
	using Torvolio.CyVisu.Public;
	using Torvolio.CyGUI;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Controls;
	using Torvolio.CaltaRa.Elements.Openings;
	using System.Drawing;
	using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;

	public class RoofPanelChunkPage : ChunkDataPage
	{
		/// <summary>
		/// True only while Initialize sets the combo boxes and the peak power editor, so
		/// cbo_SelectedIndexChanged ignores those programmatic changes.
		/// </summary>
		private bool							mbInitializing;
		private readonly ChunkEditDialog		moParentDialog;

		/// <summary>
		/// Chunk data that ReadChunk loads and WriteChunk saves; its points are rebuilt from
		/// moContourPoly after every edit, while the combo boxes and the peak power editor write
		/// their values into it directly.
		/// </summary>
		private BaseRoofPanelContour			moBaseContour;
		private Poly2							moContourPoly;
		/// <summary>
		/// Nodes currently in the preview scene, null when not shown; each update removes the old
		/// node before adding a new one, and the edit handlers read a non-null moOpeningSolidVisu
		/// as meaning the solid preview is switched on.
		/// </summary>
		private ISceneNode						moPlaneGrid;
		private ISceneNode						moOpeningSolidVisu;

		private GroupBox grpBaseContour;
		private GroupBox grpPreview;
		private CheckBox chkShowParentPlane;
		private CheckBox chkShowOpeningSolid;
		private Button btnNew;
		private Button btnDelete;
		private Button btnEdit;
		private ListBox contourPointList;
		private Label lblContourPoints;
		private Button btnAutoContour;
		private GroupBox grpObjectDetails;
		private ComboBox cboPanelType;
		private Label lblPeakPower;
		private ComboBox cboPositionType;
		private NumericEditor numPeakPower;
		private Button btnRoundValues;

		/// <summary>
		/// With a null parent dialog, btnAutoContour_Click returns at once.
		/// </summary>
		public RoofPanelChunkPage()
			: this(null)
		{
		}

		/// <summary>
		/// Holds the translucent salmon material added in the constructor, which is used to draw
		/// the preview solid.
		/// </summary>
		private readonly MaterialList MaterialListWindowClipping = new MaterialList(1);

		public RoofPanelChunkPage(ChunkEditDialog parentDialog)
			: base(TorvolioChunkIDs.CYG_CHUNK_ID_ROOF_PANEL, ResourceHelper.GetString("strChunkRoofPanelDescription"))
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			moParentDialog = parentDialog;

			// Items are added in enum order, and cbo_SelectedIndexChanged and Initialize convert
			// between item index and enum value by a plain cast, so this order must keep matching
			// the enum's numeric values starting at 0. Each text is looked up under "str" plus the
			// value's name.
			cboPositionType.Items.Clear();
			foreach (BaseRoofPanelProperties.RoofPanelPositionType type in Enum.GetValues(typeof(BaseRoofPanelProperties.RoofPanelPositionType)))
			{
				cboPositionType.Items.Add(ResourceHelper.GetString(string.Format("str{0}", type)));
			}
			cboPanelType.Items.Clear();
			foreach (BaseRoofPanelProperties.RoofPanelType type in Enum.GetValues(typeof(BaseRoofPanelProperties.RoofPanelType)))
			{
				cboPanelType.Items.Add(ResourceHelper.GetString(string.Format("str{0}", type)));
			}

			IMaterial material = SceneManager.CreateBaseMaterial();
			material.BaseColor.CopyValuesFrom(Color.Salmon);
			material.Transparency = 0.4;
			MaterialListWindowClipping.Add(material);
		}

		private void chkShowOpeningSolid_CheckedChanged(object sender, EventArgs e)
		{
			CheckBox checkBox = sender as CheckBox;
			if (checkBox != null)
			{
				UpdateRoofPanelPreview(checkBox.Checked);
			}
		}

		private void chkShowParentPlane_CheckedChanged(object sender, EventArgs e)
		{
			CheckBox checkBox = sender as CheckBox;
			if(checkBox != null)
			{
                UpdateParentPlane(checkBox.Checked);
			}
		}

		private void contourPointList_SelectedIndexChanged(object sender, EventArgs e)
		{
			UpdateContourPointButtons();
		}

		/// <summary>
		/// Double-clicking a point opens the same edit dialog as the Edit button.
		/// </summary>
		private void contourPointList_DoubleClick(object sender, EventArgs e)
		{
			btnEdit_Click(sender, e);
		}

		private void btnNew_Click(object sender, EventArgs e)
		{
			Vector2 newPoint = new Vector2();
			EditPointDialog editDialog = new EditPointDialog(newPoint);
			editDialog.Title = ResourceHelper.GetString("strNewContourPointTitle");
			if(editDialog.ShowDialog(this) == DialogResult.OK)
			{
				// The new point goes before the selected one, or at the end when nothing is
				// selected; e.g. with four points and index 1 selected, the new point becomes
				// index 1 and the former one moves to 2.
				int itemIndex = contourPointList.SelectedIndex;
				// A missing polygon is created here, so the first point can be added.
				if (moContourPoly == null)
				{
					moContourPoly = new Poly2();
				}
				if (itemIndex >= 0 && itemIndex < moContourPoly.PointCount)
				{
					moContourPoly.Points.Insert(itemIndex, newPoint);
				}
				else
				{
					moContourPoly.Points.Add(newPoint);
				}

				UpdateContourPointList();
				UpdateBaseContourFromContourPoly();
				// Passing whether a preview node exists keeps the solid preview on or off as it
				// was before the edit.
				UpdateRoofPanelPreview(moOpeningSolidVisu != null);
				UpdateContourPointButtons();
			}
		}

		private void btnEdit_Click(object sender, EventArgs e)
		{
			if (moContourPoly == null) return;

			int itemIndex = contourPointList.SelectedIndex;
			if (itemIndex >= 0 && itemIndex < moContourPoly.PointCount)
			{
				// The polygon's own point object is handed to the dialog and nothing is copied
				// back after OK, so only changes the dialog makes to that object reach the
				// polygon.
				EditPointDialog editDialog = new EditPointDialog(moContourPoly[itemIndex]);
				editDialog.Title = ResourceHelper.GetString("strEditContourPointTitle");
				if(editDialog.ShowDialog(this) == DialogResult.OK)
				{
					UpdateContourPointList();
					UpdateBaseContourFromContourPoly();
					UpdateRoofPanelPreview(moOpeningSolidVisu != null);
					UpdateContourPointButtons();
				}
			}
		}

		private void btnDelete_Click(object sender, EventArgs e)
		{
			if (moContourPoly == null) return;

			int itemIndex = contourPointList.SelectedIndex;
			if (itemIndex >= 0 && itemIndex < moContourPoly.PointCount)
			{
				moContourPoly.Points.RemoveAt(itemIndex);
				UpdateContourPointList();
				UpdateBaseContourFromContourPoly();
				UpdateRoofPanelPreview(moOpeningSolidVisu != null);
				UpdateContourPointButtons();
			}
		}

		private void btnAutoContour_Click(object sender, EventArgs e)
		{
			if (moParentDialog == null || moParentDialog.ObjectNode == null) return;

			// Collects the vertices of the parent dialog's object and all its descendants,
			// projected to world X and Y.
			Vector2List points = new Vector2List();
			GetNodePoints(moParentDialog.ObjectNode, points);
			if (points.Count < 1) return;

			Poly2 contourPoly = Poly2.ConvexHull(points);
			contourPoly.RemoveUnnecessaryPoints();
			// The hull replaces the contour only if at least three points remain and it is closed;
			// otherwise the current contour is left untouched.
			if (contourPoly.PointCount > 2 && contourPoly.Closed)
			{
				moContourPoly = contourPoly;
				UpdateContourPointList();
				UpdateBaseContourFromContourPoly();
				UpdateRoofPanelPreview(moOpeningSolidVisu != null);
				UpdateContourPointButtons();
			}
		}

		private void btnRoundValues_Click(object sender, EventArgs e)
		{
			if (moContourPoly == null) return;

			// Assigning fields of the loop variable changes the stored points, because Vector2 is
			// a reference type here; a struct iteration variable could not be assigned.
			foreach (Vector2 point in moContourPoly.Points)
			{
				point.x = Util.Round(point.x, 4);
				point.y = Util.Round(point.y, 4);
			}
			UpdateContourPointList();
			UpdateBaseContourFromContourPoly();
			UpdateRoofPanelPreview(moOpeningSolidVisu != null);
			UpdateContourPointButtons();
		}

		/// <summary>
		/// Shared by both combo boxes and both value events of the peak power editor; every call
		/// copies all three values, creating a contour first if none was read.
		/// </summary>
		private void cbo_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (mbInitializing) return;

			if (moBaseContour == null)
			{
				moBaseContour = new BaseRoofPanelContour();
			}
			{
				// The index-to-enum casts rely on the item order built in the constructor.
				moBaseContour.PositionType	= (BaseRoofPanelProperties.RoofPanelPositionType)cboPositionType.SelectedIndex;
				moBaseContour.PanelType		= (BaseRoofPanelProperties.RoofPanelType)cboPanelType.SelectedIndex;
				moBaseContour.PeakPower		= numPeakPower.Value;
			}
		}


		public override void Initialize()
		{
			UpdateContourPointList();
			mbInitializing = true;
			// The try/finally resets the flag even if a setter throws, so later user edits are
			// still recorded.
			try
			{
				if (moBaseContour != null)
				{
					cboPositionType.SelectedIndex = (int)moBaseContour.PositionType;
					cboPanelType.SelectedIndex = (int)moBaseContour.PanelType;
					numPeakPower.Value = moBaseContour.PeakPower;
				}
				else
				{
					// Without a loaded contour the controls show the first enum entries and zero
					// power; because of the flag, this creates no contour yet.
					cboPositionType.SelectedIndex = 0;
					cboPanelType.SelectedIndex = 0;
					numPeakPower.Value = 0;
				}
			}
			finally
			{
				mbInitializing = false;
			}

			UpdateContourPointButtons();
		}

		public override void ReadChunk(FileChunk fileChunk)
		{
			// If reading returns null, moContourPoly keeps whatever it held before.
			moBaseContour = BaseRoofPanel.ReadRoofPanelChunk(fileChunk);
			if (moBaseContour != null)
			{
				moContourPoly = moBaseContour.GetPolygon();
			}
		}

		public override FileChunk WriteChunk()
		{
			// The contour is rebuilt from the edited polygon first, so a contour object, possibly
			// without points, is written even when nothing was read.
			UpdateBaseContourFromContourPoly();

			return BaseRoofPanel.WriteRoofPanelChunk(moBaseContour);
		}

		private void UpdateContourPointList()
		{
			contourPointList.Items.Clear();
			if (moContourPoly != null)
			{
				foreach (Vector2 point in moContourPoly.Points)
				{
					// Both coordinates use 16 fixed decimals, e.g. 0.5 shows as
					// 0.5000000000000000.
					contourPointList.Items.Add(String.Format("{0}, {1}", point.x.ToString("f16"), point.y.ToString("f16")));
				}
			}
		}

		private void UpdateBaseContourFromContourPoly()
		{
			if (moBaseContour == null)
			{
				moBaseContour = new BaseRoofPanelContour();
			}
			// The contour is cleared before the polygon is added, so it keeps no points from an
			// earlier state; its origin is the polygon's first point, e.g. (1, 2) for points (1,
			// 2), (3, 2), (3, 4).
			moBaseContour.Clear();
			if (moContourPoly != null && moContourPoly.PointCount > 0)
			{
				moBaseContour.Origin.CopyValuesFrom(moContourPoly[0]);
				moBaseContour.AddPoly(moContourPoly);
			}
		}

		private void UpdateContourPointButtons()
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

		private void UpdateRoofPanelPreview(bool showPreview)
		{
			// Any earlier preview solid is removed first, so at most one is in the scene.
			if (moOpeningSolidVisu != null)
			{
				moParentDialog.PreviewControl.Scene.RemoveObject(moOpeningSolidVisu);
				moOpeningSolidVisu = null;
			}

			if(showPreview && moBaseContour != null)
			{
				// The panel contour is copied into an opening contour so that a hole solid can be
				// built from it with direction negative Y; that solid, drawn with the salmon
				// material, is turned a quarter turn about X before it is added.
				BaseOpeningElementContour viewContour = new BaseOpeningElementContour();
				viewContour.CopyValuesFrom(moBaseContour);
				BaseHole hole = new BaseHole(null, null, viewContour, null, Vector3.negativeUnitY, null, HoleType.Wall, true);
				hole.ConstructSolidGeometry();
				moOpeningSolidVisu = hole.OpeningSolid.VisualizationObject(MaterialListWindowClipping);
				moOpeningSolidVisu.TransformControl.RotateX(Math.PI / 2);
				moParentDialog.PreviewControl.Scene.AddObject(moOpeningSolidVisu);
			}

			moParentDialog.PreviewControl.Refresh();
		}

		private void UpdateParentPlane(bool showPlane)
		{
			if (moPlaneGrid != null)
			{
				moParentDialog.PreviewControl.Scene.RemoveObject(moPlaneGrid);
				moPlaneGrid = null;
			}

			if (showPlane)
			{
				// Builds a 4 by 4 square centred on the origin in the plane z = 0, made of two
				// faces with reversed vertex order and opposite normals, first -Y and then +Y.
				IGeometryNode planeGrid = SceneManager.CreateGeometryNode();
				planeGrid.Material.BaseColor.CopyValuesFrom(Color.Green);
				planeGrid.Material.Transparency = 0.8;
				planeGrid.AddVertex(-2,-2, 0,  0,-1, 0,  0,0);
				planeGrid.AddVertex(-2, 2, 0,  0,-1, 0,  0,1);
				planeGrid.AddVertex( 2, 2, 0,  0,-1, 0,  1,1);
				planeGrid.AddVertex( 2,-2, 0,  0,-1, 0,  1,0);
				planeGrid.AddFace();
				planeGrid.AddVertex(-2,-2, 0,  0, 1, 0,  0,0);
				planeGrid.AddVertex( 2,-2, 0,  0, 1, 0,  1,0);
				planeGrid.AddVertex( 2, 2, 0,  0, 1, 0,  1,1);
				planeGrid.AddVertex(-2, 2, 0,  0, 1, 0,  0,1);
				planeGrid.AddFace();

				moPlaneGrid = planeGrid;
				moParentDialog.PreviewControl.Scene.AddObject(moPlaneGrid);
			}
			moParentDialog.PreviewControl.Refresh();
		}

		/// <summary>
		/// Walks the node tree depth first: each vertex is transformed by its own node's world
		/// matrix and its Z is dropped, and children are visited even when a node has no display
		/// list.
		/// </summary>
		private static void GetNodePoints(ISceneNode node, Vector2List points)
		{
			if (points == null) return;
			IDisplayList displayList = node.DisplayList;
			if (displayList != null)
			{
				Matrix4 matWorld = node.WorldTransform.Matrix;
				Vector3 worldPoint = new Vector3();
				VertexArray vertexArray = displayList.Vertices;
				for (int vertexIndex = 0; vertexIndex < displayList.VertexCount; vertexIndex++)
				{
					Vertex vertex = vertexArray.GetItem(vertexIndex);
					worldPoint.SetValues(vertex.x, vertex.y, vertex.z);
					worldPoint.Transform(matWorld);
					points.Add(new Vector2(worldPoint.x, worldPoint.y));
				}
			}
			for (int childIndex = 0; childIndex < node.ChildCount; childIndex++)
			{
				GetNodePoints(node.GetChild(childIndex), points);
			}
		}

		/// <summary>
		/// Lays out the controls from resources and wires every event handler used above, including
		/// both value events of the peak power editor to cbo_SelectedIndexChanged.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new ComponentResourceManager(typeof(RoofPanelChunkPage));
			this.grpBaseContour = new System.Windows.Forms.GroupBox();
			this.btnRoundValues = new System.Windows.Forms.Button();
			this.btnAutoContour = new System.Windows.Forms.Button();
			this.btnDelete = new System.Windows.Forms.Button();
			this.btnEdit = new System.Windows.Forms.Button();
			this.btnNew = new System.Windows.Forms.Button();
			this.contourPointList = new System.Windows.Forms.ListBox();
			this.lblContourPoints = new System.Windows.Forms.Label();
			this.grpPreview = new System.Windows.Forms.GroupBox();
			this.chkShowParentPlane = new System.Windows.Forms.CheckBox();
			this.chkShowOpeningSolid = new System.Windows.Forms.CheckBox();
			this.grpObjectDetails = new System.Windows.Forms.GroupBox();
			this.lblPeakPower = new System.Windows.Forms.Label();
			this.cboPanelType = new System.Windows.Forms.ComboBox();
			this.cboPositionType = new System.Windows.Forms.ComboBox();
			this.numPeakPower = new NumericEditor();
			this.grpBaseContour.SuspendLayout();
			this.grpPreview.SuspendLayout();
			this.grpObjectDetails.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).BeginInit();
			this.SuspendLayout();
			// 
			// grpBaseContour
			// 
			this.grpBaseContour.Controls.Add(this.btnRoundValues);
			this.grpBaseContour.Controls.Add(this.btnAutoContour);
			this.grpBaseContour.Controls.Add(this.btnDelete);
			this.grpBaseContour.Controls.Add(this.btnEdit);
			this.grpBaseContour.Controls.Add(this.btnNew);
			this.grpBaseContour.Controls.Add(this.contourPointList);
			this.grpBaseContour.Controls.Add(this.lblContourPoints);
			resources.ApplyResources(this.grpBaseContour, "grpBaseContour");
			this.grpBaseContour.Name = "grpBaseContour";
			this.grpBaseContour.TabStop = false;
			// 
			// btnRoundValues
			// 
			resources.ApplyResources(this.btnRoundValues, "btnRoundValues");
			this.btnRoundValues.Name = "btnRoundValues";
			this.btnRoundValues.Click += new System.EventHandler(this.btnRoundValues_Click);
			// 
			// btnAutoContour
			// 
			resources.ApplyResources(this.btnAutoContour, "btnAutoContour");
			this.btnAutoContour.Name = "btnAutoContour";
			this.btnAutoContour.Click += new System.EventHandler(this.btnAutoContour_Click);
			// 
			// btnDelete
			// 
			resources.ApplyResources(this.btnDelete, "btnDelete");
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnEdit
			// 
			resources.ApplyResources(this.btnEdit, "btnEdit");
			this.btnEdit.Name = "btnEdit";
			this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
			// 
			// btnNew
			// 
			resources.ApplyResources(this.btnNew, "btnNew");
			this.btnNew.Name = "btnNew";
			this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
			// 
			// contourPointList
			// 
			resources.ApplyResources(this.contourPointList, "contourPointList");
			this.contourPointList.Name = "contourPointList";
			this.contourPointList.SelectedIndexChanged += new System.EventHandler(this.contourPointList_SelectedIndexChanged);
			this.contourPointList.DoubleClick += new System.EventHandler(this.contourPointList_DoubleClick);
			// 
			// lblContourPoints
			// 
			resources.ApplyResources(this.lblContourPoints, "lblContourPoints");
			this.lblContourPoints.Name = "lblContourPoints";
			// 
			// grpPreview
			// 
			this.grpPreview.Controls.Add(this.chkShowParentPlane);
			this.grpPreview.Controls.Add(this.chkShowOpeningSolid);
			resources.ApplyResources(this.grpPreview, "grpPreview");
			this.grpPreview.Name = "grpPreview";
			this.grpPreview.TabStop = false;
			// 
			// chkShowParentPlane
			// 
			resources.ApplyResources(this.chkShowParentPlane, "chkShowParentPlane");
			this.chkShowParentPlane.Name = "chkShowParentPlane";
			this.chkShowParentPlane.CheckedChanged += new EventHandler(this.chkShowParentPlane_CheckedChanged);
			// 
			// chkShowOpeningSolid
			// 
			resources.ApplyResources(this.chkShowOpeningSolid, "chkShowOpeningSolid");
			this.chkShowOpeningSolid.Name = "chkShowOpeningSolid";
			this.chkShowOpeningSolid.CheckedChanged += new EventHandler(this.chkShowOpeningSolid_CheckedChanged);
			// 
			// grpObjectDetails
			// 
			this.grpObjectDetails.Controls.Add(this.numPeakPower);
			this.grpObjectDetails.Controls.Add(this.lblPeakPower);
			this.grpObjectDetails.Controls.Add(this.cboPanelType);
			this.grpObjectDetails.Controls.Add(this.cboPositionType);
			resources.ApplyResources(this.grpObjectDetails, "grpObjectDetails");
			this.grpObjectDetails.Name = "grpObjectDetails";
			this.grpObjectDetails.TabStop = false;
			// 
			// lblPeakPower
			// 
			resources.ApplyResources(this.lblPeakPower, "lblPeakPower");
			this.lblPeakPower.Name = "lblPeakPower";
			// 
			// cboPanelType
			// 
			this.cboPanelType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboPanelType, "cboPanelType");
			this.cboPanelType.Name = "cboPanelType";
			this.cboPanelType.SelectedIndexChanged += new EventHandler(this.cbo_SelectedIndexChanged);
			// 
			// cboPositionType
			// 
			this.cboPositionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboPositionType, "cboPositionType");
			this.cboPositionType.Name = "cboPositionType";
			this.cboPositionType.SelectedIndexChanged += new EventHandler(this.cbo_SelectedIndexChanged);
			// 
			// numPeakPower
			// 
			this.numPeakPower.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numPeakPower, "numPeakPower");
			this.numPeakPower.MaxValue = 10000d;
			this.numPeakPower.Name = "numPeakPower";
			this.numPeakPower.ValueType = NumericValueType.Power;
			this.numPeakPower.ValueChanging += new EventHandler(this.cbo_SelectedIndexChanged);
			this.numPeakPower.ValueChanged += new System.EventHandler(this.cbo_SelectedIndexChanged);
			// 
			// RoofPanelChunkPage
			// 
			this.Controls.Add(this.grpObjectDetails);
			this.Controls.Add(this.grpPreview);
			this.Controls.Add(this.grpBaseContour);
			this.Name = "RoofPanelChunkPage";
			resources.ApplyResources(this, "$this");
			this.grpBaseContour.ResumeLayout(false);
			this.grpBaseContour.PerformLayout();
			this.grpPreview.ResumeLayout(false);
			this.grpObjectDetails.ResumeLayout(false);
			this.grpObjectDetails.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
