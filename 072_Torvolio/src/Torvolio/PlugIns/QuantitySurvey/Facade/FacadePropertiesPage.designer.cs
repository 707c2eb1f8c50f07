using System;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.QuantitySurvey.Facade
{
    public sealed partial class FacadePropertiesPage
    {
        private System.ComponentModel.IContainer components = null;
        private Torvolio.CyCore.V2D.FrontViewForm fvFacade;
        private Label lblCalculatedFacadeArea;
        private GroupBox groupBox1;
        private GroupBox groupBox2;
        private GroupBox groupBox3;
        private Label lblCalculatedOpeningsArea;
        private Button btnPrint; 

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) 
                  {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        [NineRays.Obfuscator.NotObfuscateAttribute]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FacadePropertiesPage));
            this.fvFacade = new Torvolio.CyCore.V2D.FrontViewForm();
            this.lblCalculatedFacadeArea = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.lblCalculatedOpeningsArea = new System.Windows.Forms.Label();
            this.btnPrint = new System.Windows.Forms.Button();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // fvFacade
            // 
            this.fvFacade.BackColor = System.Drawing.Color.White;
            this.fvFacade.Document = null;
            resources.ApplyResources(this.fvFacade, "fvFacade");
            this.fvFacade.Name = "fvFacade";
            this.fvFacade.ViewName = "FrontViewForm";
            // 
            // lblCalculatedFacadeArea
            // 
            resources.ApplyResources(this.lblCalculatedFacadeArea, "lblCalculatedFacadeArea");
            this.lblCalculatedFacadeArea.Name = "lblCalculatedFacadeArea";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.fvFacade);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.lblCalculatedFacadeArea);
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.lblCalculatedOpeningsArea);
            resources.ApplyResources(this.groupBox3, "groupBox3");
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.TabStop = false;
            // 
            // lblCalculatedOpeningsArea
            // 
            resources.ApplyResources(this.lblCalculatedOpeningsArea, "lblCalculatedOpeningsArea");
            this.lblCalculatedOpeningsArea.Name = "lblCalculatedOpeningsArea";
            // 
            // btnPrint
            // 
            resources.ApplyResources(this.btnPrint, "btnPrint");
            this.btnPrint.Name = "btnPrint";
            this.btnPrint.UseVisualStyleBackColor = true;
            this.btnPrint.Click += new System.EventHandler(this.BtnPrintClick);
            // 
            // FacadePropertiesPage
            // 
            this.Controls.Add(this.btnPrint);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Name = "FacadePropertiesPage";
            resources.ApplyResources(this, "$this");
            this.groupBox1.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
