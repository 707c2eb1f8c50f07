/*
 * A settings page for copying a story gathers the copy target in the CopyStorySettings passed as
 * its Data: the target project or building, a target view, the new level, the story name and
 * whether to maximize the view. OnInitDialogPage lists the other open documents and loads the
 * levels. UpdateDialogData copies values between the controls and the settings in either direction
 * and then recomputes which controls are enabled. Selecting a project, or clicking the
 * other-project option, refills the view and building lists from the chosen document. The
 * updatingDialogData flag keeps UpdateDialogData and the building handler from acting while the
 * code itself sets control values.
 */
using System;
using System.Drawing;
using Torvolio.CyGUI.Base;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Model;
using Torvolio.CyMath;
using Torvolio.CyCore.Views;
using Torvolio.CyGUI.Controls;
using System.Windows.Forms.VisualStyles;
using Infragistics.Win.UltraWinGrid;
using Torvolio.PlugIns.ConstructionalParts.Resources;
using Torvolio.CyGUI;
using Torvolio.CaltaRa;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
    public class CopyStorySettingsPage : CyUserDialogPage
    {
        #region Private vars
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label label1;
        private NumericEditor numLevel;
        private System.Windows.Forms.Label lblLevel;
        private Infragistics.Win.Misc.UltraGroupBox grpName;
        private System.Windows.Forms.Label lblToNewProject;
        private System.Windows.Forms.ComboBox cboProjects;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor edtName;
        private System.Windows.Forms.ComboBox cboView;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.CheckBox chkNewProjekt;
        private System.Windows.Forms.RadioButton optOtherBuilding;
        private System.Windows.Forms.RadioButton optOtherProject;
        private System.Windows.Forms.GroupBox grpChangeProjekt;
        private System.Windows.Forms.CheckBox chkMaxView;
        private NumericEditor numNewLevel;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label lblBuilding;
        private System.Windows.Forms.ComboBox cboChooseBuilding;
        /// <summary>
        /// Settings object taken from Data at init; UpdateDialogData reads it and writes it back.
        /// </summary>
        private CopyStorySettings m_settings;
        /// <summary>
        /// Building chosen in cboChooseBuilding, or null when the last entry is selected.
        /// </summary>
        private BBuilding m_building;
        #endregion

        #region Konstruktor
        public CopyStorySettingsPage()
        {
            InitializeComponent();
            // Attached after InitializeComponent, so the designer's initial Value and Checked
            // assignments do not raise this handler.
            this.chkNewProjekt.CheckedChanged += new System.EventHandler(this.CopyStorySettingsPage_OnDialogPageChanged);
            this.numNewLevel.ValueChanged += new System.EventHandler(this.CopyStorySettingsPage_OnDialogPageChanged);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Überschriebenene Events
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // While this is set, UpdateDialogData and the building handler return at once, so the
            // level assignments below are not written back.
            this.updatingDialogData = true;
            m_settings = this.Data as CopyStorySettings;
            numNewLevel.Enabled = true;
            this.updatingDialogData = true;
            // With several open documents, every one except TargetDoc is listed. Selecting index 0
            // raises SelectedIndexChanged, which fills the view and building lists, because that
            // handler does not check the flag.
            if (Application.DocList.Count > 1)
            {
                for (int i = 0; i < Application.DocList.Count; i++)
                {
                    Document doc = (Document)Application.DocList[i];
                    if (m_settings.TargetDoc != doc)
                        cboProjects.Items.Add(new ProjectItem(doc));
                }
                cboProjects.SelectedIndex = 0;
            }
            else
            {
                // With a single document there is no other project to pick, so the option is
                // relabelled as copying to a new project.
                optOtherProject.Text = Resources.Strings.strCopyToNewProject;
            }

            // Die aktuelle Umgebung im Dokument holen bzw. erzeugen
            BEnvironment targetEnv = AECManager.GetEnvironment(cboProjects.Items.Count > 0 ? ((ProjectItem)cboProjects.Items[0]).Doc : ((Document)Application.DocList[0]));

            numNewLevel.Value = m_settings.NewLevel;

            numLevel.Value = m_settings.Level;
            this.updatingDialogData = false;
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// True copies controls into m_settings and returns Applyable; false copies m_settings into
        /// the controls and returns DialogChanged; a re-entrant call returns None and changes
        /// nothing.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData == true)
            {
                return UpdateDialogDataResult.None;
            }
            updatingDialogData = true;
            UpdateDialogDataResult Result;
            if (updateDialogData == true)
            {
                m_settings.ChangeProject = optOtherProject.Checked;
                m_settings.StoryName = edtName.Text;
                // With only one document, choosing another project can only mean creating a new
                // one.
                m_settings.NewProject = this.chkNewProjekt.Checked || (this.optOtherProject.Checked && Application.DocList.Count == 1);
                // The last entry of the building combo is the "new building" item, but it is only
                // appended when the source has more than one building; with one building, index 0
                // is that building and does not count as new.
                m_settings.NewBuilding = this.cboChooseBuilding.Items.Count > 1 && this.cboChooseBuilding.SelectedIndex == this.cboChooseBuilding.Items.Count - 1 ? true : false;
                m_settings.NewLevel = this.numNewLevel.Value;
                // TargetView and TargetDoc are set only when other documents exist and a view was
                // listed; otherwise they keep their earlier values.
                if (Application.DocList.Count > 1 && this.cboView.Items.Count > 0)
                {
                    m_settings.TargetView = ((ComboViewItem)cboView.SelectedItem).View;
                    if (optOtherProject.Checked)
                    {
                        m_settings.TargetDoc = ((ProjectItem)cboProjects.SelectedItem).Doc;
                    }
                }
                m_settings.MaximizeView = chkMaxView.Checked;
                Result = UpdateDialogDataResult.Applyable;
             }
            else
            {
                optOtherProject.Checked = m_settings.ChangeProject;
                // The two options are set explicitly as each other's opposite, so exactly one of
                // them is checked after loading.
                optOtherBuilding.Checked = !optOtherProject.Checked;
                edtName.Text = m_settings.StoryName;
                numNewLevel.Value = m_settings.NewLevel;
                // With one document the checkbox is not restored here; the optOtherProject handler
                // sets it instead.
                if (Application.DocList.Count > 1)
                {
                    chkNewProjekt.Checked = m_settings.NewProject;
                 }
                this.chkMaxView.Checked = m_settings.MaximizeView;
                Result = UpdateDialogDataResult.DialogChanged;
                
            }

            // Die aktuelle Umgebung im Dokument holen bzw. erzeugen
            BEnvironment env = AECManager.GetEnvironment(this.Doc);
            // Example: other project chosen, new-project box unchecked, two documents open: the
            // building and project combos are both enabled, and chkNewProjekt is enabled too.
            cboChooseBuilding.Enabled = (!this.chkNewProjekt.Checked && (this.optOtherBuilding.Checked || this.optOtherProject.Checked));
            cboProjects.Enabled = (!this.chkNewProjekt.Checked && Application.DocList.Count > 1 && this.optOtherProject.Checked);
            this.cboView.Enabled = !this.chkNewProjekt.Checked;
            chkNewProjekt.Enabled = this.optOtherProject.Checked;
            this.cboView.Enabled = Application.DocList.Count > 1 && this.optOtherProject.Checked;
            updatingDialogData = false;
            return Result;
        }

        #endregion
        /// <summary>
        /// Liefert das Zieldokument, in welches die Geschossdaten übertragen werden sollen
        /// </summary>
        public Document Doc
        {
            // Returns the document picked in cboProjects when another project is chosen and other
            // documents exist, otherwise the active document.
            get
            {
                if (this.optOtherProject.Checked && Application.DocList.Count > 1)
                {
                    return ((ProjectItem)this.cboProjects.SelectedItem).Doc;
                }
                else
                {
                    return Application.ActiveDocument;
                }
            }
        }
        #region GUI Events

        /// <summary>
        /// Das Zielprojekt wurde gewechselt. Ansichten und Gebäude des
        /// Zieldokuments werden neu in die Auswahllisten gefüllt.
        /// </summary>
        /// <param name="sender">default</param>
        /// <param name="e">default</param>
        private void CopyStorySettingsPage_cboProject_SelectedValueChanged(object sender, EventArgs e)
        {

            // With one document nothing is listed and the page-changed notification is not raised.
            if (Application.DocList.Count == 1) 
                return;
            Document doc = this.optOtherProject.Checked ? ((ProjectItem)this.cboProjects.SelectedItem).Doc : Application.ActiveDocument;
            cboView.Items.Clear();
            foreach (IView view in doc.Views)
            {
                // Section and front-view views are left out of the view list.
                if (!(view.ViewMap.ViewMan is Torvolio.CyCore.ViewManSection) && !(view.ViewMap.ViewMan is Torvolio.CyCore.ViewManFrontView))
                {
                    cboView.Items.Add(new ComboViewItem(view, false));
                }
            }
            if (cboView.Items.Count > 0)
            {
                cboView.SelectedIndex = 0;
            }
            BEnvironment sourceEnv = AECManager.GetEnvironment(doc);
            BEnvironment curEnv = AECManager.GetEnvironment(Application.ActiveDocument);
            // Fülle Gebäude
            cboChooseBuilding.Items.Clear();
            // The first building is always listed without the current-building check, which
            // requires the environment to hold at least one building.
            cboChooseBuilding.Items.Add(sourceEnv.Buildings[0].Props.ObjectName);
            if (sourceEnv.Buildings.Count > 1)
            {
                for (int i = 1; i < sourceEnv.Buildings.Count; i++)
                {
                    BBuilding building = sourceEnv.Buildings[i];
                    // A later building is skipped only when the source is the active document's
                    // environment and it is the current building. Example: buildings A, B, C with
                    // B current give the items A, C and the new-building entry.
                    if (curEnv != sourceEnv || curEnv.CurrentBuilding != building)
                    {
                        cboChooseBuilding.Items.Add(building.Props.ObjectName);
                        m_building = building;
                    }
                }
             // The new-building entry is added only when there is more than one building.
             cboChooseBuilding.Items.Add(Torvolio.PlugIns.ConstructionalParts.Resources.Strings.strNewBuilding);
          }
            cboChooseBuilding.SelectedIndex = 0;
            base.OnDialogPageChanged(sender, e);
        }

        #endregion


        #region Vom Designer generierter Code

        /// <summary>
        /// Wraps a Document so the project combo shows its DocumentName through ToString.
        /// </summary>
        private sealed class ProjectItem
        {
            internal ProjectItem(Document doc)
            {
                this.Doc = doc;
            }

            internal Document Doc
            {
                get;
                private set;
            }

            public override string ToString()
            {
                return Doc.DocumentName;
            }
        }

        private void InitializeComponent()
        {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CopyStorySettingsPage));
            this.label1 = new System.Windows.Forms.Label();
            this.numLevel = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblLevel = new System.Windows.Forms.Label();
            this.edtName = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.grpName = new Infragistics.Win.Misc.UltraGroupBox();
            this.numNewLevel = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label3 = new System.Windows.Forms.Label();
            this.grpChangeProjekt = new System.Windows.Forms.GroupBox();
            this.lblBuilding = new System.Windows.Forms.Label();
            this.cboChooseBuilding = new System.Windows.Forms.ComboBox();
            this.chkMaxView = new System.Windows.Forms.CheckBox();
            this.cboProjects = new System.Windows.Forms.ComboBox();
            this.lblToNewProject = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.cboView = new System.Windows.Forms.ComboBox();
            this.chkNewProjekt = new System.Windows.Forms.CheckBox();
            this.optOtherBuilding = new System.Windows.Forms.RadioButton();
            this.optOtherProject = new System.Windows.Forms.RadioButton();
            ((System.ComponentModel.ISupportInitialize)(this.numLevel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpName)).BeginInit();
            this.grpName.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numNewLevel)).BeginInit();
            this.grpChangeProjekt.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // numLevel
            // 
            this.numLevel.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numLevel, "numLevel");
            this.numLevel.MaxValue = 10000D;
            this.numLevel.MinValue = -10000D;
            this.numLevel.Name = "numLevel";
            this.numLevel.Value = 0D;
            this.numLevel.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            this.numLevel.ValueChanged += new System.EventHandler(this.CopyStorySettingsPage_OnDialogPageChanged);
            // 
            // lblLevel
            // 
            resources.ApplyResources(this.lblLevel, "lblLevel");
            this.lblLevel.Name = "lblLevel";
            // 
            // edtName
            // 
            resources.ApplyResources(this.edtName, "edtName");
            this.edtName.Name = "edtName";
            this.edtName.ValueChanged += new System.EventHandler(this.CopyStorySettingsPage_OnDialogPageChanged);
            // 
            // grpName
            // 
            this.grpName.Controls.Add(this.numNewLevel);
            this.grpName.Controls.Add(this.label3);
            this.grpName.Controls.Add(this.grpChangeProjekt);
            this.grpName.Controls.Add(this.chkNewProjekt);
            this.grpName.Controls.Add(this.optOtherBuilding);
            this.grpName.Controls.Add(this.optOtherProject);
            this.grpName.Controls.Add(this.label1);
            this.grpName.Controls.Add(this.edtName);
            this.grpName.Controls.Add(this.numLevel);
            this.grpName.Controls.Add(this.lblLevel);
            resources.ApplyResources(this.grpName, "grpName");
            this.grpName.Name = "grpName";
            // 
            // numNewLevel
            // 
            this.numNewLevel.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numNewLevel, "numNewLevel");
            this.numNewLevel.MaxValue = 10000D;
            this.numNewLevel.MinValue = -10000D;
            this.numNewLevel.Name = "numNewLevel";
            this.numNewLevel.Value = 0D;
            this.numNewLevel.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // grpChangeProjekt
            // 
            this.grpChangeProjekt.Controls.Add(this.lblBuilding);
            this.grpChangeProjekt.Controls.Add(this.cboChooseBuilding);
            this.grpChangeProjekt.Controls.Add(this.chkMaxView);
            this.grpChangeProjekt.Controls.Add(this.cboProjects);
            this.grpChangeProjekt.Controls.Add(this.lblToNewProject);
            this.grpChangeProjekt.Controls.Add(this.label2);
            this.grpChangeProjekt.Controls.Add(this.cboView);
            resources.ApplyResources(this.grpChangeProjekt, "grpChangeProjekt");
            this.grpChangeProjekt.Name = "grpChangeProjekt";
            this.grpChangeProjekt.TabStop = false;
            // 
            // lblBuilding
            // 
            resources.ApplyResources(this.lblBuilding, "lblBuilding");
            this.lblBuilding.Name = "lblBuilding";
            // 
            // cboChooseBuilding
            // 
            this.cboChooseBuilding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboChooseBuilding.FormattingEnabled = true;
            resources.ApplyResources(this.cboChooseBuilding, "cboChooseBuilding");
            this.cboChooseBuilding.Name = "cboChooseBuilding";
            this.cboChooseBuilding.SelectedIndexChanged += new System.EventHandler(this.cboChooseBuilding_SelectedIndexChanged);
            // 
            // chkMaxView
            // 
            resources.ApplyResources(this.chkMaxView, "chkMaxView");
            this.chkMaxView.Name = "chkMaxView";
            this.chkMaxView.UseVisualStyleBackColor = true;
            this.chkMaxView.CheckedChanged += new System.EventHandler(this.CopyStorySettingsPage_OnDialogPageChanged);
            // 
            // cboProjects
            // 
            this.cboProjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboProjects.FormattingEnabled = true;
            resources.ApplyResources(this.cboProjects, "cboProjects");
            this.cboProjects.Name = "cboProjects";
            this.cboProjects.SelectedIndexChanged += new System.EventHandler(this.CopyStorySettingsPage_cboProject_SelectedValueChanged);
            // 
            // lblToNewProject
            // 
            resources.ApplyResources(this.lblToNewProject, "lblToNewProject");
            this.lblToNewProject.Name = "lblToNewProject";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // cboView
            // 
            this.cboView.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboView.FormattingEnabled = true;
            resources.ApplyResources(this.cboView, "cboView");
            this.cboView.Name = "cboView";
            this.cboView.SelectedIndexChanged += new System.EventHandler(this.CopyStorySettingsPage_OnDialogPageChanged);
            // 
            // chkNewProjekt
            // 
            resources.ApplyResources(this.chkNewProjekt, "chkNewProjekt");
            this.chkNewProjekt.Name = "chkNewProjekt";
            this.chkNewProjekt.UseVisualStyleBackColor = true;
            // 
            // optOtherBuilding
            // 
            resources.ApplyResources(this.optOtherBuilding, "optOtherBuilding");
            this.optOtherBuilding.Name = "optOtherBuilding";
            this.optOtherBuilding.TabStop = true;
            this.optOtherBuilding.UseVisualStyleBackColor = true;
            this.optOtherBuilding.CheckedChanged += new System.EventHandler(this.CopyStorySettingsPage_OnDialogPageChanged);
            // 
            // optOtherProject
            // 
            resources.ApplyResources(this.optOtherProject, "optOtherProject");
            this.optOtherProject.Name = "optOtherProject";
            this.optOtherProject.TabStop = true;
            this.optOtherProject.UseVisualStyleBackColor = true;
            this.optOtherProject.Click += new System.EventHandler(this.CopyStorySettingsPage_OnDialogPageChanged);
            // 
            // CopyStorySettingsPage
            // 
            this.Controls.Add(this.grpName);
            this.Name = "CopyStorySettingsPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.numLevel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpName)).EndInit();
            this.grpName.ResumeLayout(false);
            this.grpName.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numNewLevel)).EndInit();
            this.grpChangeProjekt.ResumeLayout(false);
            this.grpChangeProjekt.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private void CopyStorySettingsPage_OnDialogPageChanged(object sender, EventArgs e)
        {
            // optOtherProject is wired through Click only. When it becomes checked with a single
            // document, the new-project box is forced on under the flag, and then the lists are
            // refilled.
            if ((sender == optOtherProject) && optOtherProject.Checked)
            {
                updatingDialogData = true;
                if (Application.DocList.Count == 1)
                {
                    chkNewProjekt.Checked = true; 
                }
                updatingDialogData = false;
                CopyStorySettingsPage_cboProject_SelectedValueChanged(sender, e);
            }
            base.OnDialogPageChanged(sender, e);
        }

        private void cboChooseBuilding_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.updatingDialogData)
            {
                return;
            }
            BEnvironment env = AECManager.GetEnvironment(this.Doc);
            // The item index is used directly as an index into the buildings of Doc, and the last
            // item yields null. Example: with the items A, B and new building, index 1 gives
            // Buildings[1] and index 2 gives null.
            m_building = cboChooseBuilding.SelectedIndex < cboChooseBuilding.Items.Count - 1 ? env.Buildings[cboChooseBuilding.SelectedIndex] : null;
            if ((sender == chkNewProjekt) && (Application.DocList.Count == 1) && (chkNewProjekt.Checked == true))
            {
                updatingDialogData = true;
                chkNewProjekt.Checked = true;
                updatingDialogData = false;
            }
            base.OnDialogPageChanged(sender, e);
        }

    }
}
