/*
 * Dialog page for a single terrain height point, with X, Y and height editors and a text selector
 * for the point's text. On opening, text settings are copied from a height point text object
 * attached to the same point, if one exists. UpdateDialogData then moves the coordinates between
 * the editors and the properties' Point in either direction. The updatingDialogData flag guards
 * these writes so they do not re-enter through the editor events.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Text;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;

namespace Torvolio.Plugins.Terrain
{
    public class TerrainFormHeightPointPropertiesPage : CyUserDialogPage
    {
        private Infragistics.Win.Misc.UltraGroupBox groupBox1;
        private Torvolio.CyGUI.Controls.NumericEditor numHeight;
        private Label lblHeight;
        private Torvolio.CyGUI.Controls.NumericEditor numY;
        private Label lblY;
        /// <summary>
        /// X may range from -1000 to 1000 in the designer settings; Y and height have only a lower
        /// bound of -100.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numX;
        private Label lblX;
        private System.ComponentModel.IContainer components;
        private Torvolio.CyGUI.Controls.TextDataSelector textDataSelector;
        private Label label1;

        public TerrainFormHeightPointPropertiesPage()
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
            TerrainFormHeightPointProperties props = Data as TerrainFormHeightPointProperties;
            if (props != null)
            {
                // Only properties whose parent is a height point search for text; otherwise
                // TextProps keep their current values.
                TerrainFormHeightPoint hp = props.Parent as TerrainFormHeightPoint;
                if( hp != null )
                {
                    System.Collections.Generic.List <BHeightPointText > arrhpt = hp.Document.FindBaseObjectsByType<BHeightPointText>(false);
                    foreach( BHeightPointText obhpt in arrhpt )
                    {
                        // Matched by the parent's ObjectGuid; the first match wins and any later
                        // ones are ignored.
                        if (obhpt.Parent != null && obhpt.Parent.ObjectGuid == hp.ObjectGuid )
                        {
                            props.TextProps.CopyValuesFrom( obhpt.TextProps );
                            break;
                        }
                    }
                }
                // The selector gets the TextData of the properties whether or not text values were
                // copied.
                textDataSelector.TextData = props.TextProps.TextData;
            }
            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
                return UpdateDialogDataResult.NotUpdated;

            updatingDialogData = true;

            TerrainFormHeightPointProperties props = Data as TerrainFormHeightPointProperties;
            if (props == null)
            {
                updatingDialogData = false;
                return UpdateDialogDataResult.Failed;
            }
            UpdateDialogDataResult result;
            // With false the editors are filled from Point; with true the three editor values are
            // written back into Point and Recomputed is returned.
            if (updateDialogData == false)
            {
                numX.Value = props.Point.x;
                numY.Value = props.Point.y;
                numHeight.Value = props.Point.z;
                result = UpdateDialogDataResult.Updated;
            }
            else
            {
                props.Point.x = numX.Value;
                props.Point.y = numY.Value;
                props.Point.z = numHeight.Value;
                result = UpdateDialogDataResult.Recomputed;
            }

            updatingDialogData = false;

            return result;
        }

        private void InitializeEvents()
        {
            // Each editor feeds the same handler from both ValueChanging and ValueChanged, so one
            // edit can run it more than once.
            numHeight.ValueChanging += new EventHandler(OnVisualParamChanged);
            numY.ValueChanging += new EventHandler(OnVisualParamChanged);
            numX.ValueChanging += new EventHandler(OnVisualParamChanged);
            numHeight.ValueChanged += new EventHandler(OnVisualParamChanged);
            numY.ValueChanged += new EventHandler(OnVisualParamChanged);
            numX.ValueChanged += new EventHandler(OnVisualParamChanged);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TerrainFormHeightPointPropertiesPage));
            this.groupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.numX = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblX = new System.Windows.Forms.Label();
            this.numY = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblY = new System.Windows.Forms.Label();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHeight = new System.Windows.Forms.Label();
            this.textDataSelector = new Torvolio.CyGUI.Controls.TextDataSelector();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox1)).BeginInit();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numX)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.textDataSelector);
            this.groupBox1.Controls.Add(this.numX);
            this.groupBox1.Controls.Add(this.lblX);
            this.groupBox1.Controls.Add(this.numY);
            this.groupBox1.Controls.Add(this.lblY);
            this.groupBox1.Controls.Add(this.numHeight);
            this.groupBox1.Controls.Add(this.lblHeight);
            resources.ApplyResources(this.groupBox1, "grpDimensions");
            this.groupBox1.Name = "grpDimensions";
            // 
            // numX
            // 
            this.numX.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numX, "numX");
            this.numX.MaxValue = 1000D;
            this.numX.MinValue = -1000D;
            this.numX.Name = "numX";
            this.numX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // lblX
            // 
            resources.ApplyResources(this.lblX, "lblX");
            this.lblX.Name = "lblX";
            // 
            // numY
            // 
            this.numY.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numY, "numY");
            this.numY.MinValue = -100D;
            this.numY.Name = "numY";
            this.numY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // lblY
            // 
            resources.ApplyResources(this.lblY, "lblY");
            this.lblY.Name = "lblY";
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MinValue = -100D;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // textDataSelector
            // 
            resources.ApplyResources(this.textDataSelector, "textDataSelector");
            this.textDataSelector.Name = "textDataSelector";
            this.textDataSelector.TextPositionControlsEnabled = true;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // TerrainFormHeightPointPropertiesPage
            // 
            this.Controls.Add(this.groupBox1);
            this.Name = "TerrainFormHeightPointPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.groupBox1)).EndInit();
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numX)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
