/*
 * Designer half of the start dialog: InitializeComponent builds the borderless form's label,
 * checkbox, carousel, buttons and recent-projects list, applies their localized resources, and
 * wires the cancel, project and videos buttons to one shared click handler, plus the hover, key
 * and drag handlers defined in the other half.
 */
namespace Torvolio.PlugIns.StartWizard
{
    #region Using

    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Torvolio.CyGUI.Controls;

    #endregion
    
    partial class StartWizardDialog
    {
        #region Locals

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components;

        #endregion
        

        #region Methods

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">if set to <see langword="true" /> [disposing].</param>
        protected override void Dispose(bool disposing)
        {
            // The container is disposed only on an explicit Dispose call; on the finalizer path
            // (disposing false) it is left alone.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // Runs in both cases so the form's own resources are released too.
            base.Dispose(disposing);
        }
        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StartWizardDialog));
            this.lblWizard = new System.Windows.Forms.Label();
            this.chkHideDialog = new System.Windows.Forms.CheckBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.carousel1 = new Carousel();
            this.btnProject = new System.Windows.Forms.Button();
            this.btnVideos = new System.Windows.Forms.Button();
            this.btnLastProjects = new System.Windows.Forms.Button();
            this.lbLastProjects = new System.Windows.Forms.ListBox();
            this.pnlLastProjects = new System.Windows.Forms.Panel();
            this.pnlLastProjects.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblWizard
            // 
            resources.ApplyResources(this.lblWizard, "lblWizard");
            this.lblWizard.BackColor = System.Drawing.Color.Transparent;
            this.lblWizard.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(60)))), ((int)(((byte)(60)))), ((int)(((byte)(60)))));
            this.lblWizard.Name = "lblWizard";
            // 
            // chkHideDialog
            // 
            resources.ApplyResources(this.chkHideDialog, "chkHideDialog");
            this.chkHideDialog.BackColor = System.Drawing.Color.Transparent;
            this.chkHideDialog.Name = "chkHideDialog";
            this.chkHideDialog.UseVisualStyleBackColor = false;
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.buttons_Click);
            // 
            // carousel1
            // 
            this.carousel1.BackColor = System.Drawing.Color.Black;
            resources.ApplyResources(this.carousel1, "carousel1");
            this.carousel1.EllipticFactor = 0;
            this.carousel1.LockDisplay = false;
            this.carousel1.Mirror = true;
            this.carousel1.Name = "carousel1";
            this.carousel1.PraesentationMode = true;
            this.carousel1.PreviewBackColor = System.Drawing.Color.Black;
            // 
            // btnProject
            // 
            resources.ApplyResources(this.btnProject, "btnNewProject");
            this.btnProject.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnProject.FlatAppearance.BorderSize = 0;
            this.btnProject.Name = "btnNewProject";
            this.btnProject.UseVisualStyleBackColor = false;
            this.btnProject.Click += new System.EventHandler(this.buttons_Click);
            this.btnProject.MouseEnter += new System.EventHandler(this.btnShow_MouseEnter);
            this.btnProject.MouseLeave += new System.EventHandler(this.btnShow_MouseLeave);
            // 
            // btnVideos
            // 
            resources.ApplyResources(this.btnVideos, "btnLaunchVideos");
            this.btnVideos.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnVideos.FlatAppearance.BorderSize = 0;
            this.btnVideos.Name = "btnLaunchVideos";
            this.btnVideos.UseVisualStyleBackColor = false;
            this.btnVideos.Click += new System.EventHandler(this.buttons_Click);
            this.btnVideos.MouseEnter += new System.EventHandler(this.btnShow_MouseEnter);
            this.btnVideos.MouseLeave += new System.EventHandler(this.btnShow_MouseLeave);
            // 
            // btnLastProjects
            // 
            resources.ApplyResources(this.btnLastProjects, "btnLastProjects");
            this.btnLastProjects.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnLastProjects.FlatAppearance.BorderSize = 0;
            this.btnLastProjects.Name = "btnLastProjects";
            this.btnLastProjects.UseVisualStyleBackColor = false;
            // 
            // lbLastProjects
            // 
            this.lbLastProjects.BackColor = System.Drawing.SystemColors.GradientActiveCaption;
            this.lbLastProjects.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.lbLastProjects, "lbLastProjects");
            this.lbLastProjects.Name = "lbLastProjects";
            // 
            // pnlLastProjects
            // 
            this.pnlLastProjects.BackColor = System.Drawing.SystemColors.GradientActiveCaption;
            this.pnlLastProjects.Controls.Add(this.lbLastProjects);
            resources.ApplyResources(this.pnlLastProjects, "pnlLastProjects");
            this.pnlLastProjects.Name = "pnlLastProjects";
            // 
            // StartWizardDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.CancelButton = this.btnCancel;
            this.ControlBox = false;
            this.Controls.Add(this.pnlLastProjects);
            this.Controls.Add(this.btnLastProjects);
            this.Controls.Add(this.btnProject);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.carousel1);
            this.Controls.Add(this.chkHideDialog);
            this.Controls.Add(this.lblWizard);
            this.Controls.Add(this.btnVideos);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "StartWizardDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.StartWizardDialog_KeyUp);
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.StartWizardDialog_MouseDown);
            this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.StartWizardDialog_MouseMove);
            this.pnlLastProjects.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion


        #endregion

        #region locals
        private Label lblWizard;
        private CheckBox chkHideDialog;
        private Carousel carousel1;
        private Button btnCancel;
        private Button btnProject;
        private Button btnVideos;
        private Button btnLastProjects;
        private ListBox lbLastProjects;
        private Panel pnlLastProjects;

        #endregion

    }
}
