/*
 * Designer layout of the display page: one group box with labelled line previews for elements,
 * mounting, anchors, area and holes, and fill previews under the element, area and hole rows. All
 * previews are 280 pixels wide and stacked 29 pixels apart, from y 20 to y 223. Fill previews
 * start with null FillProperties; OnInitDialogPage later gives every preview its property object.
 */
using Torvolio.CyGUI.Drawing;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
    partial class SolarPlantDisplayPropertiesPage
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.grpDrawing = new System.Windows.Forms.GroupBox();
            this.lblHoleLineProps = new System.Windows.Forms.Label();
            this.lblAreaLineProps = new System.Windows.Forms.Label();
            this.prvHoleFillProps = new Torvolio.CyGUI.Drawing.SimpleFillPropertiesPreview();
            this.prvHoleLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.prvAreaFillProps = new Torvolio.CyGUI.Drawing.SimpleFillPropertiesPreview();
            this.prvAreaLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.prvElementFillProps = new Torvolio.CyGUI.Drawing.SimpleFillPropertiesPreview();
            this.lblAnchorLineProps = new System.Windows.Forms.Label();
            this.lblMountingLineProps = new System.Windows.Forms.Label();
            this.prvAnchorLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.prvMountingLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.lblElementLineProps = new System.Windows.Forms.Label();
            this.prvElementLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.grpDrawing.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpDrawing
            // 
            this.grpDrawing.Controls.Add(this.lblHoleLineProps);
            this.grpDrawing.Controls.Add(this.lblAreaLineProps);
            this.grpDrawing.Controls.Add(this.prvHoleFillProps);
            this.grpDrawing.Controls.Add(this.prvHoleLineProps);
            this.grpDrawing.Controls.Add(this.prvAreaFillProps);
            this.grpDrawing.Controls.Add(this.prvAreaLineProps);
            this.grpDrawing.Controls.Add(this.prvElementFillProps);
            this.grpDrawing.Controls.Add(this.lblAnchorLineProps);
            this.grpDrawing.Controls.Add(this.lblMountingLineProps);
            this.grpDrawing.Controls.Add(this.prvAnchorLineProps);
            this.grpDrawing.Controls.Add(this.prvMountingLineProps);
            this.grpDrawing.Controls.Add(this.lblElementLineProps);
            this.grpDrawing.Controls.Add(this.prvElementLineProps);
            this.grpDrawing.Location = new System.Drawing.Point(0, 0);
            this.grpDrawing.Name = "grpDrawing";
            this.grpDrawing.Size = new System.Drawing.Size(412, 260);
            this.grpDrawing.TabIndex = 3;
            this.grpDrawing.TabStop = false;
            this.grpDrawing.Text = "Darstellung";
            // 
            // lblHoleLineProps
            // 
            this.lblHoleLineProps.AutoSize = true;
            this.lblHoleLineProps.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblHoleLineProps.Location = new System.Drawing.Point(8, 198);
            this.lblHoleLineProps.Name = "lblHoleLineProps";
            this.lblHoleLineProps.Size = new System.Drawing.Size(61, 13);
            this.lblHoleLineProps.TabIndex = 10;
            this.lblHoleLineProps.Text = "Störflächen";
            // 
            // lblAreaLineProps
            // 
            this.lblAreaLineProps.AutoSize = true;
            this.lblAreaLineProps.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblAreaLineProps.Location = new System.Drawing.Point(8, 140);
            this.lblAreaLineProps.Name = "lblAreaLineProps";
            this.lblAreaLineProps.Size = new System.Drawing.Size(78, 13);
            this.lblAreaLineProps.TabIndex = 7;
            this.lblAreaLineProps.Text = "Verlegebereich";
            // 
            // prvHoleFillProps
            // 
            this.prvHoleFillProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.prvHoleFillProps.FillProperties = null;
            this.prvHoleFillProps.Location = new System.Drawing.Point(120, 223);
            this.prvHoleFillProps.Name = "prvHoleFillProps";
            this.prvHoleFillProps.Size = new System.Drawing.Size(280, 23);
            this.prvHoleFillProps.TabIndex = 12;
            this.prvHoleFillProps.Text = "fillPropertiesPreview3";
            // 
            // prvHoleLineProps
            // 
            this.prvHoleLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.prvHoleLineProps.Location = new System.Drawing.Point(120, 194);
            this.prvHoleLineProps.Name = "prvHoleLineProps";
            this.prvHoleLineProps.Size = new System.Drawing.Size(280, 23);
            this.prvHoleLineProps.TabIndex = 11;
            // 
            // prvAreaFillProps
            // 
            this.prvAreaFillProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.prvAreaFillProps.FillProperties = null;
            this.prvAreaFillProps.Location = new System.Drawing.Point(120, 165);
            this.prvAreaFillProps.Name = "prvAreaFillProps";
            this.prvAreaFillProps.Size = new System.Drawing.Size(280, 23);
            this.prvAreaFillProps.TabIndex = 9;
            this.prvAreaFillProps.Text = "fillPropertiesPreview2";
            // 
            // prvAreaLineProps
            // 
            this.prvAreaLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.prvAreaLineProps.Location = new System.Drawing.Point(120, 136);
            this.prvAreaLineProps.Name = "prvAreaLineProps";
            this.prvAreaLineProps.Size = new System.Drawing.Size(280, 23);
            this.prvAreaLineProps.TabIndex = 8;
            // 
            // prvElementFillProps
            // 
            this.prvElementFillProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.prvElementFillProps.FillProperties = null;
            this.prvElementFillProps.Location = new System.Drawing.Point(120, 49);
            this.prvElementFillProps.Name = "prvElementFillProps";
            this.prvElementFillProps.Size = new System.Drawing.Size(280, 23);
            this.prvElementFillProps.TabIndex = 2;
            // 
            // lblAnchorLineProps
            // 
            this.lblAnchorLineProps.AutoSize = true;
            this.lblAnchorLineProps.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblAnchorLineProps.Location = new System.Drawing.Point(8, 111);
            this.lblAnchorLineProps.Name = "lblAnchorLineProps";
            this.lblAnchorLineProps.Size = new System.Drawing.Size(101, 13);
            this.lblAnchorLineProps.TabIndex = 5;
            this.lblAnchorLineProps.Text = "Befestigungspunkte";
            // 
            // lblMountingLineProps
            // 
            this.lblMountingLineProps.AutoSize = true;
            this.lblMountingLineProps.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblMountingLineProps.Location = new System.Drawing.Point(8, 82);
            this.lblMountingLineProps.Name = "lblMountingLineProps";
            this.lblMountingLineProps.Size = new System.Drawing.Size(81, 13);
            this.lblMountingLineProps.TabIndex = 3;
            this.lblMountingLineProps.Text = "Montagesystem";
            // 
            // prvAnchorLineProps
            // 
            this.prvAnchorLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.prvAnchorLineProps.Location = new System.Drawing.Point(120, 107);
            this.prvAnchorLineProps.Name = "prvAnchorLineProps";
            this.prvAnchorLineProps.Size = new System.Drawing.Size(280, 23);
            this.prvAnchorLineProps.TabIndex = 6;
            // 
            // prvMountingLineProps
            // 
            this.prvMountingLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.prvMountingLineProps.Location = new System.Drawing.Point(120, 78);
            this.prvMountingLineProps.Name = "prvMountingLineProps";
            this.prvMountingLineProps.Size = new System.Drawing.Size(280, 23);
            this.prvMountingLineProps.TabIndex = 4;
            // 
            // lblElementLineProps
            // 
            this.lblElementLineProps.AutoSize = true;
            this.lblElementLineProps.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblElementLineProps.Location = new System.Drawing.Point(8, 24);
            this.lblElementLineProps.Name = "lblElementLineProps";
            this.lblElementLineProps.Size = new System.Drawing.Size(74, 13);
            this.lblElementLineProps.TabIndex = 0;
            this.lblElementLineProps.Text = "Solarelemente";
            // 
            // prvElementLineProps
            // 
            this.prvElementLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            this.prvElementLineProps.Location = new System.Drawing.Point(120, 20);
            this.prvElementLineProps.Name = "prvElementLineProps";
            this.prvElementLineProps.Size = new System.Drawing.Size(280, 23);
            this.prvElementLineProps.TabIndex = 1;
            // 
            // SolarPlantDisplayPropertiesPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpDrawing);
            this.Name = "SolarPlantDisplayPropertiesPage";
            this.Size = new System.Drawing.Size(417, 267);
            this.grpDrawing.ResumeLayout(false);
            this.grpDrawing.PerformLayout();
            this.ResumeLayout(false);

        }

        private System.Windows.Forms.GroupBox grpDrawing;
        private System.Windows.Forms.Label lblAnchorLineProps;
        private System.Windows.Forms.Label lblMountingLineProps;
        private LinePropertiesPreview prvAnchorLineProps;
        private LinePropertiesPreview prvMountingLineProps;
        private System.Windows.Forms.Label lblElementLineProps;
        private LinePropertiesPreview prvElementLineProps;
        private System.Windows.Forms.Label lblHoleLineProps;
        private System.Windows.Forms.Label lblAreaLineProps;
        private SimpleFillPropertiesPreview prvHoleFillProps;
        private LinePropertiesPreview prvHoleLineProps;
        private SimpleFillPropertiesPreview prvAreaFillProps;
        private LinePropertiesPreview prvAreaLineProps;
        private SimpleFillPropertiesPreview prvElementFillProps;
    }
}
