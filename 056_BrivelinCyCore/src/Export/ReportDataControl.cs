/*
 * Edits a ReportData's launch-after-export flag and template path, and offers a button that opens
 * the report designer with those settings. Every handler returns early until ReportSettings has
 * been assigned. Edits go straight into the attached ReportData, with no separate apply step.
 */
using System;
using System.IO;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Torvolio.CyCore.Export;
using Torvolio.CyGUI;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Export
{
    /// <summary>
    /// User control for editing report settings.
    /// </summary>
    public class ReportDataControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// The object being edited, held by reference, so each change below lands on the caller's
        /// object directly.
        /// </summary>
        private ReportData reportSettings;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.CheckBox chk_LaunchApp;
        private System.Windows.Forms.Label lbl_LaunchApp;
        private Torvolio.CyGUI.Controls.PathLabel lbl_TemplateFile;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox1;
        private Infragistics.Win.Misc.UltraButton ultraButton1;

        #region Initialization

        #region Constructor

        public ReportDataControl()
        {
            InitializeComponent();
        }

        #endregion

        #region Control Events

        /// <summary>
        /// Starts the dialog in the first default report folder. When the current template exists,
        /// the dialog starts in that template's folder with the template preselected instead. Only
        /// an OK result changes the data and the label.
        /// </summary>
        private void lbl_TemplateFile_Click(object sender, EventArgs e)
        {
            if (this.reportSettings == null)
                return;

            //bring up an open file dialog
            CyOpenFileDialog openFileDialog = new CyOpenFileDialog(CyFileType.Report, IOManager.IORegistry[CyFileType.Report].Loaders);
            string path = IOManager.IORegistry[CyFileType.Report].DefaultPaths[0].Path;
            openFileDialog.InitialFolder = new FileSystemFolder(path);

            if(File.Exists(reportSettings.TemplateFile))
            {
                openFileDialog.InitialFolder = new FileSystemFolder(System.IO.Path.GetDirectoryName(this.reportSettings.TemplateFile));
                openFileDialog.InitialFile = this.reportSettings.TemplateFile;
            }

            if (openFileDialog.ShowDialog(this) == DialogResult.OK)
            {
                this.reportSettings.TemplateFile = openFileDialog.ChosenFile;
                this.lbl_TemplateFile.Text = openFileDialog.ChosenFile;
            }
        }

        private void chk_LaunchApp_CheckedChanged(object sender, EventArgs e)
        {
            // The checkbox can raise CheckedChanged before any settings object is attached, so
            // that case is ignored.
            if (this.reportSettings == null)
                return;
            
            //set the LaunchApp value
            this.reportSettings.LaunchApp = chk_LaunchApp.Checked;
        }

        public ReportData ReportSettings
        {
            set 
            {
                // The field is assigned before the checkbox. Changing Checked then raises
                // CheckedChanged, which writes the new object's own value back into the new
                // object, not into the one attached before.
                this.reportSettings = value;
                this.chk_LaunchApp.Checked = this.reportSettings.LaunchApp;
                this.lbl_TemplateFile.Text = this.reportSettings.TemplateFile;
            }
        }

        /// <summary>
        /// Runs the designer through the ReportWriter that owns these settings. The writer's Props
        /// are cloned, replaced by the edited settings for the run, then restored from the clone.
        /// Settings whose Parent is not a ReportWriter do nothing.
        /// </summary>
        private void ultraButton1_Click(object sender, EventArgs e)
        {
            if (this.reportSettings == null)
                return;

            ReportWriter rw = reportSettings.Parent as ReportWriter;
            if (rw != null)
            {
                object originalReportData = rw.Props.Clone();

                rw.Props = reportSettings;
                ExportError err = rw.Write(ExportMode.Designer);

                rw.Props = originalReportData as ReportData;
            }
        }

        #endregion
        #endregion

        #region Disposal
        protected override void Dispose( bool disposing )
        {
            if( disposing && (components != null) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }
        #endregion

        #region UserControl Code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportDataControl));
            this.ultraGroupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraButton1 = new Infragistics.Win.Misc.UltraButton();
            this.chk_LaunchApp = new System.Windows.Forms.CheckBox();
            this.lbl_LaunchApp = new System.Windows.Forms.Label();
            this.lbl_TemplateFile = new Torvolio.CyGUI.Controls.PathLabel();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).BeginInit();
            this.ultraGroupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ultraGroupBox1
            // 
            this.ultraGroupBox1.Controls.Add(this.ultraButton1);
            this.ultraGroupBox1.Controls.Add(this.chk_LaunchApp);
            this.ultraGroupBox1.Controls.Add(this.lbl_LaunchApp);
            this.ultraGroupBox1.Controls.Add(this.lbl_TemplateFile);
            resources.ApplyResources(this.ultraGroupBox1, "ultraGroupBox1");
            this.ultraGroupBox1.Name = "ultraGroupBox1";
            // 
            // ultraButton1
            // 
            this.ultraButton1.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless;
            resources.ApplyResources(this.ultraButton1, "ultraButton1");
            this.ultraButton1.Name = "ultraButton1";
            this.ultraButton1.Click += new System.EventHandler(this.ultraButton1_Click);
            // 
            // chk_LaunchApp
            // 
            resources.ApplyResources(this.chk_LaunchApp, "chk_LaunchApp");
            this.chk_LaunchApp.Name = "chk_LaunchApp";
            this.chk_LaunchApp.CheckedChanged += new System.EventHandler(this.chk_LaunchApp_CheckedChanged);
            // 
            // lbl_LaunchApp
            // 
            resources.ApplyResources(this.lbl_LaunchApp, "lbl_LaunchApp");
            this.lbl_LaunchApp.Name = "lbl_LaunchApp";
            // 
            // lbl_TemplateFile
            // 
            this.lbl_TemplateFile.BackColor = System.Drawing.SystemColors.Window;
            this.lbl_TemplateFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lbl_TemplateFile.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.lbl_TemplateFile, "lbl_TemplateFile");
            this.lbl_TemplateFile.Name = "lbl_TemplateFile";
            this.lbl_TemplateFile.Click += new System.EventHandler(this.lbl_TemplateFile_Click);
            // 
            // ReportDataControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.ultraGroupBox1);
            this.MinimumSize = new System.Drawing.Size(272, 121);
            this.Name = "ReportDataControl";
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).EndInit();
            this.ultraGroupBox1.ResumeLayout(false);
            this.ultraGroupBox1.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion

    }
}
