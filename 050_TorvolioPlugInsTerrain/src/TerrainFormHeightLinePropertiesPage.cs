/*
 * Dialog page that shows a height line's points as text rows and applies one height to every row
 * or only to the selected rows. It also edits the segment count and the line's appearance.
 * OnInitDialogPage fills the list from the properties and selects the first row. UpdateDialogData
 * moves values between the controls and the properties in either direction, and the selection
 * handler keeps the height editor on the current row. The shared updatingDialogData flag stops the
 * control events raised by these writes from re-entering the page.
 */
using System;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;

using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;      
using Torvolio.CyCore.Collections; 
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.Plugins.Terrain
{
    public class TerrainFormHeightLinePropertiesPage : CyUserDialogPage
    {
        private Infragistics.Win.Misc.UltraGroupBox groupBox1;
        private Infragistics.Win.Misc.UltraGroupBox groupBox2;
        private Label lblLineProperties;
        private LinePropertiesPreview prvLineProperties;
        /// <summary>
        /// One row per point, in the order of data.Points, so row i belongs to point i; extended
        /// multi-selection is on.
        /// </summary>
        private ListBox lstCoordinates;
        private NumericEditor numHeight;
        private Label lblHeight;
        private NumericEditor numSegments;
        private Label lblSegments;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Row whose point height numHeight shows; only the primary selected row is tracked, not
        /// the whole multi-selection.
        /// </summary>
        private int _Cur_Point_Select;
        /// <summary>
        /// Has two items: index 0 applies the height to every row, any other index only to the
        /// selected rows.
        /// </summary>
        private Infragistics.Win.UltraWinEditors.UltraOptionSet optTransferHeight;

        public TerrainFormHeightLinePropertiesPage()
        {
            InitializeComponent();
            InitializeEvents();
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // Each opening starts in apply-to-all mode.
            optTransferHeight.CheckedIndex = 0;
            TerrainFormHeightLineProperties data = Data as TerrainFormHeightLineProperties;
            if (data != null)
            {
                prvLineProperties.LineProperties = data.LineProps;

                foreach (Vector3 point in data.Points)
                {
                    // Two decimals per coordinate in the current culture, e.g. (1, 2.5, -3)
                    // becomes "1.00 2.50 -3.00"; UpdateDialogData rebuilds rows in the same
                    // format.
                    String str = String.Format("{0:F2} {1:F2} {2:F2}", point.x, point.y, point.z);
                    lstCoordinates.Items.Add(str);
                }
                if (data.Points.Count > 0)
                {
                    // The guard is set so that selecting row 0 and setting the height here do not
                    // run the selection and value handlers.
                    updatingDialogData = true;
                    numHeight.Value = data.Points[0].z;
                    lstCoordinates.SelectedIndex = _Cur_Point_Select = 0;
                    updatingDialogData = false;
                }
            }
            base.OnInitDialogPage(sender, e);
        }
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Setting numHeight or numSegments below raises ValueChanged, which calls back here;
            // NoOperation ends that recursion.
            if (updatingDialogData)
                return UpdateDialogDataResult.NotUpdated;

            updatingDialogData = true;

            TerrainFormHeightLineProperties props = Data as TerrainFormHeightLineProperties;
            if (props == null)
            {
                updatingDialogData = false;
                return UpdateDialogDataResult.Failed;
            }
            UpdateDialogDataResult result;
            if (updateDialogData == false)
            {
                // Controls direction: shows the stored segment count and the height of the
                // remembered row.
                numSegments.Value = props.Segments;
                if (props.Points.Count > 0)
                {
                    Vector3 ptold = props.Points[_Cur_Point_Select];
                    numHeight.Value = ptold.z;
                }
                result = UpdateDialogDataResult.Updated;
            }
            else
            {
                // Properties direction: the segment value is cast to int, which drops any
                // fraction; the editor's minimum is 3.
                props.Segments = (int)numSegments.Value;
                if (props.Points.Count > 0)
                {
                    for (int i = 0; i < lstCoordinates.Items.Count; i++)
                    {
                        // Example: with three rows, option 1 and rows 0 and 2 selected, a height
                        // of 4 makes rows 0 and 2 show z as 4.00 and leaves row 1 as it was; with
                        // option 0 all three rows change.
                        if (optTransferHeight.CheckedIndex == 0 || (optTransferHeight.CheckedIndex != 0 && lstCoordinates.SelectedIndices.Contains(i)))
                        {
                            Vector3 pt = props.Points[i];
                            pt.z = numHeight.Value;
                            String str = String.Format("{0:F2} {1:F2} {2:F2}", pt.x, pt.y, pt.z);
                            lstCoordinates.Items[i] = str;
                        }
                    }
                }
                // Recomputed is returned whenever the properties direction runs, even when there
                // are no points.
                result = UpdateDialogDataResult.Recomputed;
            }

            ModifyGroupBoxParameters();

            updatingDialogData = false;

            return result;
        }
        private void ModifyGroupBoxParameters()
        {
        }
        private void prvLineProperties_PropertiesChanged(object sender, PropertiesPreviewEventArgs e)
        {
            OnNonVisualParamChanged(sender, e);
        }
        private void lstHeights_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!updatingDialogData)
            {
                updatingDialogData = true;
                // A cleared selection snaps back to row 0, so numHeight always belongs to a row;
                // the guard stops this reassignment from re-entering the handler.
                if (lstCoordinates.SelectedIndex == -1)
                    lstCoordinates.SelectedIndex = 0;
                _Cur_Point_Select = lstCoordinates.SelectedIndex;
                TerrainFormHeightLineProperties data = Data as TerrainFormHeightLineProperties;
                // Shows 0 when Data is not height line properties.
                numHeight.Value = (data != null && _Cur_Point_Select > -1) ? data.Points[_Cur_Point_Select].z : 0;
                updatingDialogData = false;
            }
        }
        private void InitializeEvents()
        {
            // Height and segment edits go to the visual handler, and line appearance changes go to
            // the non-visual one.
            numHeight.ValueChanged += new EventHandler(OnVisualParamChanged);
            lstCoordinates.SelectedIndexChanged += new EventHandler(lstHeights_SelectedIndexChanged);
            numSegments.ValueChanged += new EventHandler(OnVisualParamChanged);
            prvLineProperties.PropertiesChanged += new PropertiesChangedEventHandler(prvLineProperties_PropertiesChanged);
        }
        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TerrainFormHeightLinePropertiesPage));
            Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
            this.groupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblHeight = new System.Windows.Forms.Label();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lstCoordinates = new System.Windows.Forms.ListBox();
            this.groupBox2 = new Infragistics.Win.Misc.UltraGroupBox();
            this.numSegments = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSegments = new System.Windows.Forms.Label();
            this.lblLineProperties = new System.Windows.Forms.Label();
            this.prvLineProperties = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.optTransferHeight = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox1)).BeginInit();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox2)).BeginInit();
            this.groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSegments)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.optTransferHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.optTransferHeight);
            this.groupBox1.Controls.Add(this.lblHeight);
            this.groupBox1.Controls.Add(this.numHeight);
            this.groupBox1.Controls.Add(this.lstCoordinates);
            resources.ApplyResources(this.groupBox1, "grpCoordinates");
            this.groupBox1.Name = "grpCoordinates";
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MinValue = -100D;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // lstCoordinates
            // 
            resources.ApplyResources(this.lstCoordinates, "lstCoordinates");
            this.lstCoordinates.Name = "lstCoordinates";
            this.lstCoordinates.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.numSegments);
            this.groupBox2.Controls.Add(this.lblSegments);
            this.groupBox2.Controls.Add(this.lblLineProperties);
            this.groupBox2.Controls.Add(this.prvLineProperties);
            resources.ApplyResources(this.groupBox2, "grpAppearance");
            this.groupBox2.Name = "grpAppearance";
            // 
            // numSegments
            // 
            this.numSegments.BackColor = System.Drawing.Color.Transparent;
            this.numSegments.DecimalPlaces = 0;
            resources.ApplyResources(this.numSegments, "numSegments");
            this.numSegments.MinValue = 3D;
            this.numSegments.Name = "numSegments";
            this.numSegments.Value = 5D;
            // 
            // lblSegments
            // 
            resources.ApplyResources(this.lblSegments, "lblSegments");
            this.lblSegments.Name = "lblSegments";
            // 
            // lblLineProperties
            // 
            resources.ApplyResources(this.lblLineProperties, "lblLineProperties");
            this.lblLineProperties.Name = "lblLineProperties";
            // 
            // prvLineProperties
            // 
            this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.prvLineProperties, "prvLineProperties");
            this.prvLineProperties.Name = "prvLineProperties";
            // 
            // optTransferHeight
            // 
            this.optTransferHeight.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem1.DataValue = "Default Item";
            resources.ApplyResources(valueListItem1, "valueListItem1");
            valueListItem1.ForceApplyResources = "";
            valueListItem2.DataValue = "itemSelect";
            resources.ApplyResources(valueListItem2, "valueListItem2");
            valueListItem2.ForceApplyResources = "";
            this.optTransferHeight.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2});
            this.optTransferHeight.ItemSpacingVertical = 2;
            resources.ApplyResources(this.optTransferHeight, "optTransferHeight");
            this.optTransferHeight.Name = "optTransferHeight";
            // 
            // TerrainFormHeightLinePropertiesPage
            // 
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Name = "TerrainFormHeightLinePropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.groupBox1)).EndInit();
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox2)).EndInit();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSegments)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.optTransferHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
