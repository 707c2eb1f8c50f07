/*
 * Lets the user view and edit the snap points of one 3D object, which is loaded from a file path
 * into an embedded preview control. The preview holds the real points. After every add, edit or
 * delete, UpdateDialogData(false) copies them into snapPoints and refills the list box, so list
 * row, snapPoints index and preview index stay in step. Two context-menu items toggle bits 1 and 2
 * of the preview's SnapsOn flags. OnInitDialog loads the object and shows its extents, and on OK
 * the object is saved back to the same path.
 */
using Torvolio.CyCore.Settings;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;
using Infragistics.Win.Misc;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime;
using System.Windows.Forms;

namespace Torvolio.CyCatalog
{
    public class SnapEditDialog : CyDialog
    {
        /// <summary>
        /// File the object is loaded from in OnInitDialog and saved back to on OK; it is empty when
        /// the parameterless constructor is used.
        /// </summary>
        private string objectPath;

        /// <summary>
        /// Copy of the preview's snap points, rebuilt by UpdateDialogData; index i here is row i of
        /// snapPointList and point i in the preview.
        /// </summary>
        private Vector3List snapPoints;

        /// <summary>
        /// Display settings built from the preview, edited through the View dialog and applied back
        /// to the preview.
        /// </summary>
        private VisuSettings visuSettings;

        private System.Windows.Forms.Button btnNew;

        private System.Windows.Forms.Button btnNewSnap;

        private System.Windows.Forms.Button btnEdit;

        private System.Windows.Forms.Button btnDelete;

        private System.Windows.Forms.Button btnSnapOn;

        private Torvolio.Preview.TorvolioPreview previewControl;

        private System.Windows.Forms.Panel previewPanel;

        private System.Windows.Forms.ListBox snapPointList;

        private Infragistics.Win.Misc.UltraGroupBox grpObject;

        private Torvolio.CyGUI.Controls.NumericEditor numDepth;

        private Torvolio.CyGUI.Controls.NumericEditor numHeight;

        private Torvolio.CyGUI.Controls.NumericEditor numWidth;

        private Torvolio.CyGUI.Controls.PathLabel lblPathValue;

        private System.Windows.Forms.Label lblPath;

        private System.Windows.Forms.Label lblDepth;

        private System.Windows.Forms.Label lblHeight;

        private System.Windows.Forms.Label lblWidth;

        private System.Windows.Forms.Button btnView;

        private System.ComponentModel.IContainer components;

        private Infragistics.Win.Misc.UltraGroupBox grpSnapPoints;

        public SnapEditDialog()
            : this(string.Empty)
        {
        }

        public SnapEditDialog(string path)
            : base(CyGUI.Base.DialogCreateFlags.None)
        {
            // Must run first, because the tooltips, the context menu and VisuSettings below all
            // use controls it creates.
            this.InitializeComponent();
            this.objectPath = path;
            this.snapPoints = new Torvolio.CyMath.Collections.Vector3List();
            base.ToolTips.SetToolTip(this.btnNew, ResourceHelper.GetString("tipSnapEditNew"));
            base.ToolTips.SetToolTip(this.btnNewSnap, ResourceHelper.GetString("tipSnapEditNewSnap"));
            base.ToolTips.SetToolTip(this.btnEdit, ResourceHelper.GetString("tipSnapEditEdit"));
            base.ToolTips.SetToolTip(this.btnDelete, ResourceHelper.GetString("tipSnapEditDelete"));
            base.ToolTips.SetToolTip(this.btnSnapOn, ResourceHelper.GetString("tipSnapOptions"));
            base.ToolTips.SetToolTip(this.btnView, ResourceHelper.GetString("tipVisuSettings"));
            // Item order matters: index 0 is the snap-points toggle (SnapsOn bit 1) and index 1 is
            // the edge toggle (bit 2), as OnInitDialog and both menu handlers assume.
            this.btnSnapOn.ContextMenu = new System.Windows.Forms.ContextMenu();
            this.btnSnapOn.ContextMenu.MenuItems.Add(ResourceHelper.GetString("strSnapPoints"), new System.EventHandler(this.OnSnapPointsMenuClick));
            this.btnSnapOn.ContextMenu.MenuItems.Add(ResourceHelper.GetString("strSnapEdge"), new System.EventHandler(this.OnSnapEdgeMenuClick));
            this.visuSettings = new Torvolio.CyCore.Settings.VisuSettings(this.previewControl);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
        {
            // These override the designer values (radius 16, points hidden) for this dialog.
            this.previewControl.SnapEnabled = true;
            this.previewControl.SnapPointsVisible = true;
            this.previewControl.SnapPointRadius = 10;
            this.previewControl.SnapPointColor = System.Drawing.Color.Blue;
            this.previewControl.SnapPointHighlightColor = System.Drawing.Color.Red;
            // The object is loaded here rather than in the constructor; the extents block below is
            // skipped when CurrentObject is null.
            this.previewControl.CurrentObject = this.previewControl.AddObject(this.objectPath);
            this.previewControl.ShowAll();
            // Each menu check mark is synced with the preview's current flags; for example,
            // SnapsOn 3 checks both items and 2 checks only the edge item.
            if (((int)this.previewControl.SnapsOn & 1) == 1)
            {
                ((System.Windows.Forms.MenuItem)this.btnSnapOn.ContextMenu.MenuItems[0]).Checked = true;
            }
            else
            {
                ((System.Windows.Forms.MenuItem)this.btnSnapOn.ContextMenu.MenuItems[0]).Checked = false;
            }
            if (((int)this.previewControl.SnapsOn & 2) == 2)
            {
                ((System.Windows.Forms.MenuItem)this.btnSnapOn.ContextMenu.MenuItems[1]).Checked = true;
            }
            else
            {
                ((System.Windows.Forms.MenuItem)this.btnSnapOn.ContextMenu.MenuItems[1]).Checked = false;
            }
            if (this.previewControl.CurrentObject != null)
            {
                // Axis mapping: x is shown as width, z as height and y as depth.
                Torvolio.CyMath.Vector3 worldExtends = this.previewControl.CurrentObject.GetWorldExtends();
                this.numWidth.Value = (double)worldExtends.x;
                this.numHeight.Value = (double)worldExtends.z;
                this.numDepth.Value = (double)worldExtends.y;
            }
            this.lblPathValue.Text = this.objectPath;
            base.ToolTips.SetToolTip(this.lblPathValue, this.lblPathValue.Text);
            // Passing false pulls the preview's snap points into the list.
            this.UpdateDialogData(false);
        }

        protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
        {
            // Cancel, or any other result, leaves the file untouched.
            if (e.Result != System.Windows.Forms.DialogResult.OK)
            {
                return;
            }
            // Overwrites the file the object was loaded from.
            this.previewControl.SaveObject(this.previewControl.CurrentObject, this.objectPath);
        }

        private void OnNewClick(object sender, System.EventArgs e)
        {
            // The dialog works on this instance, which is passed to the preview only after OK.
            Torvolio.CyMath.Vector3 vector3 = new Torvolio.CyMath.Vector3();
            using (Torvolio.CyGUI.EditPointDialog editPointDialog = new Torvolio.CyGUI.EditPointDialog(vector3))
            {
                editPointDialog.Title = ResourceHelper.GetString("strNewSnapPointTitle");
                if (System.Windows.Forms.DialogResult.OK == editPointDialog.ShowDialog(this))
                {
                    this.previewControl.AddSnapPoint(vector3);
                    this.UpdateDialogData(false);
                }
            }
        }

        private void OnNewSnapClick(object sender, System.EventArgs e)
        {
            this.previewControl.SnapEditing = true;
        }

        private void OnEditClick(object sender, System.EventArgs e)
        {
            if (this.snapPointList.SelectedItems.Count == 0)
            {
                return;
            }
            // The dialog works on the snapPoints entry itself, and that same instance is what
            // UpdateSnapPoint sends to the preview after OK.
            using (Torvolio.CyGUI.EditPointDialog editPointDialog = new Torvolio.CyGUI.EditPointDialog(this.snapPoints[this.snapPointList.SelectedIndex]))
            {
                editPointDialog.Title = ResourceHelper.GetString("strEditSnapPointTitle");
                if (System.Windows.Forms.DialogResult.OK == editPointDialog.ShowDialog(this))
                {
                    this.previewControl.UpdateSnapPoint(this.snapPointList.SelectedIndex, this.snapPoints[this.snapPointList.SelectedIndex]);
                    this.UpdateDialogData(false);
                }
            }
        }

        private void OnDeleteClick(object sender, System.EventArgs e)
        {
            if (this.snapPointList.SelectedItems.Count == 0)
            {
                return;
            }
            // The refresh that follows rebuilds the list, so later rows shift up to match the
            // preview's new indices.
            this.previewControl.DeleteSnapPoint(this.snapPointList.SelectedIndex);
            this.UpdateDialogData(false);
        }

        private void OnSnapOnClick(object sender, System.EventArgs e)
        {
            // Opens the menu just below the button's lower-left corner.
            this.btnSnapOn.ContextMenu.Show(this.btnSnapOn, new System.Drawing.Point(0, this.btnSnapOn.Height));
        }

        private void OnViewClick(object sender, System.EventArgs e)
        {
            using (CyListDialog cyListDialog = new CyListDialog(CyGUI.Base.DialogCreateFlags.MaximizeButton))
            {
                if (System.Windows.Forms.DialogResult.OK == cyListDialog.ShowDialog(this, this.visuSettings))
                {
                    // Changes reach the preview only on OK.
                    this.visuSettings.ApplyToPreview(this.previewControl);
                }
            }
        }

        private void OnSnapPointsMenuClick(object sender, System.EventArgs e)
        {
            // Subtracting 1 only after confirming bit 1 is set clears exactly that bit, and the
            // other path adds it only when it is clear; for example, 3 becomes 2, then 3 again.
            if (((int)this.previewControl.SnapsOn & 1) == 1)
            {
                Torvolio.Preview.TorvolioPreview torvolioPreview = this.previewControl;
                torvolioPreview.SnapsOn = torvolioPreview.SnapsOn - 1;
                ((System.Windows.Forms.MenuItem)this.btnSnapOn.ContextMenu.MenuItems[0]).Checked = false;
                return;
            }
            Torvolio.Preview.TorvolioPreview torvolioPreview2 = this.previewControl;
            torvolioPreview2.SnapsOn = torvolioPreview2.SnapsOn + 1;
            ((System.Windows.Forms.MenuItem)this.btnSnapOn.ContextMenu.MenuItems[0]).Checked = true;
        }

        private void OnSnapEdgeMenuClick(object sender, System.EventArgs e)
        {
            // Same toggle for bit 2: 3 becomes 1, and 1 becomes 3.
            if (((int)this.previewControl.SnapsOn & 2) == 2)
            {
                Torvolio.Preview.TorvolioPreview torvolioPreview = this.previewControl;
                torvolioPreview.SnapsOn = torvolioPreview.SnapsOn - 2;
                ((System.Windows.Forms.MenuItem)this.btnSnapOn.ContextMenu.MenuItems[1]).Checked = false;
                return;
            }
            Torvolio.Preview.TorvolioPreview torvolioPreview2 = this.previewControl;
            torvolioPreview2.SnapsOn = torvolioPreview2.SnapsOn + 2;
            ((System.Windows.Forms.MenuItem)this.btnSnapOn.ContextMenu.MenuItems[1]).Checked = true;
        }

        private void OnSnapPointAdded(object sender, Torvolio.Preview.ISnapPointAddedEventArgs e)
        {
            // Ends the interactive mode started by New Snap, so each click of that button adds one
            // point.
            if (this.previewControl.SnapEditing)
            {
                this.previewControl.SnapEditing = false;
            }
            this.UpdateDialogData(false);
        }

        private void OnSnapPointListMouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == System.Windows.Forms.MouseButtons.Right)
            {
                // Clearing the selection raises SelectedIndexChanged, which removes the highlight
                // and disables Edit and Delete.
                this.snapPointList.ClearSelected();
            }
        }

        private void OnSnapPointListSelectedIndexChanged(object sender, System.EventArgs e)
        {
            // SelectedIndex is -1 when nothing is selected, the same value FillSnapPointList uses
            // to clear the highlight.
            this.previewControl.HighlightSnapPoint(this.snapPointList.SelectedIndex);
            this.UpdateButtons();
        }

        protected override Torvolio.CyGUI.Base.UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Nested calls return None while an update is in progress.
            if (this.updatingDialogData)
            {
                return Torvolio.CyGUI.Base.UpdateDialogDataResult.None;
            }
            this.updatingDialogData = true;
            Torvolio.CyGUI.Base.UpdateDialogDataResult updateDialogDataResult;
            // true means the caller wants values taken from the controls. Nothing here is
            // editable, so it only reports DataValidated.
            if (updateDialogData)
            {
                updateDialogDataResult = Torvolio.CyGUI.Base.UpdateDialogDataResult.ChildExchanged;
            }
            else
            {
                // The local list is rebuilt from the preview each time, so it never keeps points
                // the preview has removed.
                this.snapPoints.Clear();
                for (int i = 0; i < this.previewControl.SnapPointCount; i++)
                {
                    Torvolio.CyMath.Vector3 vector3 = new Torvolio.CyMath.Vector3();
                    this.previewControl.GetSnapPoint(i, vector3);
                    this.snapPoints.Add(vector3);
                }
                this.FillSnapPointList();
                updateDialogDataResult = Torvolio.CyGUI.Base.UpdateDialogDataResult.Internal;
            }
            // Runs after the refill, which leaves nothing selected, so Edit and Delete end up
            // disabled on that path.
            this.UpdateButtons();
            this.updatingDialogData = false;
            return updateDialogDataResult;
        }

        private void FillSnapPointList()
        {
            this.snapPointList.Items.Clear();
            foreach (Torvolio.CyMath.Vector3 vector3 in this.snapPoints)
            {
                // Each row shows x, y, z in fixed-point form with the culture's default decimal
                // count, padded to at least 2 characters; for example, 1.5 shows as 1.50 where
                // that default is two.
                this.snapPointList.Items.Add(string.Format("{0,2:F}, {1,2:F}, {2,2:F}", vector3.x, vector3.y, vector3.z));
            }
            this.previewControl.HighlightSnapPoint(-1);
        }

        private void UpdateButtons()
        {
            if (this.snapPointList.SelectedItems.Count == 0)
            {
                this.btnEdit.Enabled = false;
                this.btnDelete.Enabled = false;
                return;
            }
            this.btnEdit.Enabled = true;
            this.btnDelete.Enabled = true;
        }

        /// <summary>
        /// Designer layout, which also wires every event handler, including the preview's
        /// SnapPointAdded. Moving each control to child index 0 in turn leaves btnView at the front
        /// of the z-order.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(SnapEditDialog));
            this.grpSnapPoints = new Infragistics.Win.Misc.UltraGroupBox();
            this.snapPointList = new System.Windows.Forms.ListBox();
            this.previewPanel = new System.Windows.Forms.Panel();
            this.previewControl = new Torvolio.Preview.TorvolioPreview();
            this.btnNew = new System.Windows.Forms.Button();
            this.btnNewSnap = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnSnapOn = new System.Windows.Forms.Button();
            this.grpObject = new Infragistics.Win.Misc.UltraGroupBox();
            this.numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblPathValue = new Torvolio.CyGUI.Controls.PathLabel();
            this.lblPath = new System.Windows.Forms.Label();
            this.lblDepth = new System.Windows.Forms.Label();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.btnView = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)this.grpSnapPoints).BeginInit();
            this.grpSnapPoints.SuspendLayout();
            this.previewPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.grpObject).BeginInit();
            this.grpObject.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.numDepth).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.numHeight).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.numWidth).BeginInit();
            base.SuspendLayout();
            componentResourceManager.ApplyResources(this.grpSnapPoints, "grpSnapPoints");
            this.grpSnapPoints.Controls.Add(this.snapPointList);
            this.grpSnapPoints.Name = "grpSnapPoints";
            componentResourceManager.ApplyResources(this.snapPointList, "snapPointList");
            this.snapPointList.Name = "snapPointList";
            this.snapPointList.SelectedIndexChanged += new System.EventHandler(this.OnSnapPointListSelectedIndexChanged);
            this.snapPointList.MouseUp += new System.Windows.Forms.MouseEventHandler(this.OnSnapPointListMouseUp);
            componentResourceManager.ApplyResources(this.previewPanel, "previewPanel");
            this.previewPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.previewPanel.Controls.Add(this.previewControl);
            this.previewPanel.Name = "previewPanel";
            this.previewControl.AllowDrop = true;
            this.previewControl.BackgroundBottomColor = System.Drawing.Color.FromArgb(127, 255, 127, 0);
            this.previewControl.BackgroundColor = System.Drawing.Color.FromArgb(236, 233, 216, 255);
            this.previewControl.BackgroundHighColor = System.Drawing.Color.FromArgb(127, 127, 255, 0);
            this.previewControl.BackgroundLowColor = System.Drawing.Color.FromArgb(0, 102, 0, 0);
            this.previewControl.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.Color;
            this.previewControl.BackgroundTopColor = System.Drawing.Color.FromArgb(0, 0, 102, 0);
            this.previewControl.BackpicURL = "";
            this.previewControl.CurrentObject = null;
            this.previewControl.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.Shaded;
            componentResourceManager.ApplyResources(this.previewControl, "previewControl");
            this.previewControl.DrawSnapGhost = true;
            this.previewControl.FixedLineColor = System.Drawing.Color.Black;
            this.previewControl.FixedLines = false;
            this.previewControl.InternalLightsOn = true;
            this.previewControl.MeasurementFactor = 1.0;
            this.previewControl.MeasurementLabel = "m";
            this.previewControl.MeasurementsVisible = true;
            this.previewControl.MenuEnabled = true;
            this.previewControl.Name = "previewControl";
            this.previewControl.ObjectBasePath = "";
            this.previewControl.ObjectsLightsOn = false;
            this.previewControl.ObjectURL = "";
            this.previewControl.Ortho = false;
            this.previewControl.PhiPsiLocked = false;
            this.previewControl.PickRadius = 7.5;
            this.previewControl.RayAntialias = Torvolio.Preview.AntialiasMode.Standard;
            this.previewControl.ShowFaceNormals = false;
            this.previewControl.ShowVertexNormals = false;
            this.previewControl.SnapEditing = false;
            this.previewControl.SnapEnabled = true;
            this.previewControl.SnapPointColor = System.Drawing.Color.FromArgb(127, 0, 0, 0);
            this.previewControl.SnapPointHighlightColor = System.Drawing.Color.FromArgb(255, 0, 0);
            this.previewControl.SnapPointRadius = 16;
            this.previewControl.SnapPointsVisible = false;
            this.previewControl.SnapPointTransparency = 0.25;
            this.previewControl.SnapRadius = 0.3;
            this.previewControl.SnapsOn = Torvolio.CyVisu.Public.SnapFlags.SnapPointsChecked | Torvolio.CyVisu.Public.SnapFlags.SnapPoints | Torvolio.CyVisu.Public.SnapFlags.SnapEdgeChecked | Torvolio.CyVisu.Public.SnapFlags.SnapEdge;
            this.previewControl.TextureBasePath = "";
            this.previewControl.UIEnabled = true;
            this.previewControl.Zoom = 100.0;
            this.previewControl.SnapPointAdded += new Torvolio.Preview.SnapPointAddedEventFunc(this.OnSnapPointAdded);
            componentResourceManager.ApplyResources(this.btnNew, "btnNew");
            this.btnNew.Name = "btnNew";
            this.btnNew.Click += new System.EventHandler(this.OnNewClick);
            componentResourceManager.ApplyResources(this.btnNewSnap, "btnNewSnap");
            this.btnNewSnap.Name = "btnNewSnap";
            this.btnNewSnap.Click += new System.EventHandler(this.OnNewSnapClick);
            componentResourceManager.ApplyResources(this.btnEdit, "btnEdit");
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Click += new System.EventHandler(this.OnEditClick);
            componentResourceManager.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Click += new System.EventHandler(this.OnDeleteClick);
            componentResourceManager.ApplyResources(this.btnSnapOn, "btnSnapOn");
            this.btnSnapOn.Name = "btnSnapOn";
            this.btnSnapOn.Click += new System.EventHandler(this.OnSnapOnClick);
            componentResourceManager.ApplyResources(this.grpObject, "grpObject");
            this.grpObject.BackColorInternal = System.Drawing.Color.Transparent;
            this.grpObject.Controls.Add(this.numDepth);
            this.grpObject.Controls.Add(this.numHeight);
            this.grpObject.Controls.Add(this.numWidth);
            this.grpObject.Controls.Add(this.lblPathValue);
            this.grpObject.Controls.Add(this.lblPath);
            this.grpObject.Controls.Add(this.lblDepth);
            this.grpObject.Controls.Add(this.lblHeight);
            this.grpObject.Controls.Add(this.lblWidth);
            this.grpObject.Name = "grpObject";
            this.numDepth.BackColor = System.Drawing.Color.Transparent;
            this.numDepth.Editable = false;
            this.numDepth.LabelWidth = 24;
            componentResourceManager.ApplyResources(this.numDepth, "numDepth");
            this.numDepth.Name = "numDepth";
            this.numDepth.Value = 1.0;
            this.numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Floating;
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            this.numHeight.Editable = false;
            this.numHeight.LabelWidth = 24;
            componentResourceManager.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.Name = "numHeight";
            this.numHeight.Value = 1.0;
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Floating;
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            this.numWidth.Editable = false;
            this.numWidth.LabelWidth = 24;
            componentResourceManager.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.Name = "numWidth";
            this.numWidth.Value = 1.0;
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Floating;
            this.lblPathValue.BackColor = System.Drawing.Color.Transparent;
            this.lblPathValue.ForeColor = System.Drawing.SystemColors.ControlText;
            componentResourceManager.ApplyResources(this.lblPathValue, "lblPathValue");
            this.lblPathValue.Name = "lblPathValue";
            this.lblPath.BackColor = System.Drawing.Color.Transparent;
            componentResourceManager.ApplyResources(this.lblPath, "lblPath");
            this.lblPath.Name = "lblPath";
            this.lblDepth.BackColor = System.Drawing.Color.Transparent;
            componentResourceManager.ApplyResources(this.lblDepth, "lblDepth");
            this.lblDepth.Name = "lblDepth";
            this.lblHeight.BackColor = System.Drawing.Color.Transparent;
            componentResourceManager.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            this.lblWidth.BackColor = System.Drawing.Color.Transparent;
            componentResourceManager.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            componentResourceManager.ApplyResources(this.btnView, "btnView");
            this.btnView.Name = "btnView";
            this.btnView.Click += new System.EventHandler(this.OnViewClick);
            componentResourceManager.ApplyResources(this, "$this");
            base.Controls.Add(this.btnView);
            base.Controls.Add(this.grpObject);
            base.Controls.Add(this.grpSnapPoints);
            base.Controls.Add(this.btnNew);
            base.Controls.Add(this.btnNewSnap);
            base.Controls.Add(this.btnEdit);
            base.Controls.Add(this.btnDelete);
            base.Controls.Add(this.btnSnapOn);
            base.Controls.Add(this.previewPanel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
            base.Name = "SnapEditDialog";
            base.Controls.SetChildIndex(this.previewPanel, 0);
            base.Controls.SetChildIndex(this.btnSnapOn, 0);
            base.Controls.SetChildIndex(this.btnDelete, 0);
            base.Controls.SetChildIndex(this.btnEdit, 0);
            base.Controls.SetChildIndex(this.btnNewSnap, 0);
            base.Controls.SetChildIndex(this.btnNew, 0);
            base.Controls.SetChildIndex(this.grpSnapPoints, 0);
            base.Controls.SetChildIndex(this.grpObject, 0);
            base.Controls.SetChildIndex(this.btnView, 0);
            ((System.ComponentModel.ISupportInitialize)this.grpSnapPoints).EndInit();
            this.grpSnapPoints.ResumeLayout(false);
            this.previewPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.grpObject).EndInit();
            this.grpObject.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.numDepth).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.numHeight).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.numWidth).EndInit();
            base.ResumeLayout(false);
        }
    }
}
