using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace Torvolio.PlugIns.QuantitySurvey.Dialogs
{
    public partial class BuildingSelection
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ListView lvBuildingSelection;
        private Torvolio.CyGUI.Controls.ColorSelection.ColorSelector colorSelector1;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.GroupBox gbColorSelection;

        #region Windows Form Designer generated code
        [NineRays.Obfuscator.NotObfuscateAttribute]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(BuildingSelection));
            this.lvBuildingSelection = new System.Windows.Forms.ListView();
            this.colorSelector1 = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.gbColorSelection = new System.Windows.Forms.GroupBox();
            this.groupBox1.SuspendLayout();
            this.gbColorSelection.SuspendLayout();
            this.SuspendLayout();
            // 
            // lvBuildingSelection
            // 
            this.lvBuildingSelection.CheckBoxes = true;
            this.lvBuildingSelection.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            resources.ApplyResources(this.lvBuildingSelection, "lvBuildingSelection");
            this.lvBuildingSelection.Name = "lvBuildingSelection";
            this.lvBuildingSelection.UseCompatibleStateImageBehavior = false;
            this.lvBuildingSelection.View = System.Windows.Forms.View.List;
            // 
            // colorSelector1
            // 
            this.colorSelector1.Color = System.Drawing.Color.White;
            resources.ApplyResources(this.colorSelector1, "colorSelector1");
            this.colorSelector1.Name = "colorSelector1";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.lvBuildingSelection);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // gbColorSelection
            // 
            this.gbColorSelection.Controls.Add(this.colorSelector1);
            resources.ApplyResources(this.gbColorSelection, "gbColorSelection");
            this.gbColorSelection.Name = "gbColorSelection";
            this.gbColorSelection.TabStop = false;
            // 
            // BuildingSelection
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gbColorSelection);
            this.Controls.Add(this.groupBox1);
            this.Name = "BuildingSelection";
            this.Controls.SetChildIndex(this.groupBox1, 0);
            this.Controls.SetChildIndex(this.gbColorSelection, 0);
            this.groupBox1.ResumeLayout(false);
            this.gbColorSelection.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
