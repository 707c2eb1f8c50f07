/*
 * Builds a dialog page for choosing where a copied building goes: a new building in the current
 * project, a new project, or another open project and one of its views. OnInitDialogPage lists
 * every open document other than the settings' target and preselects the new-building option.
 * UpdateDialogData then moves values between the controls and the CopyBuildingSettings object in
 * either direction. The updatingDialogData flag stops control events raised during that transfer
 * from re-entering it. Control events go through Settings, which refills the view list through
 * FillViewBox when the other-project option is clicked.
 */
#region Using directives

using System;
using System.Windows.Forms;

using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.Misc;

using Torvolio.CyCore;
using Torvolio.CyCore.Views;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;

using Application = Torvolio.CyCore.Application;
using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;

#endregion

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
	#region CopyBuildingSettingsPage

    public class CopyBuildingSettingsPage : CyUserDialogPage
	{    
		#region Fields

		private System.ComponentModel.IContainer components;
		private Label labelName;
		private UltraGroupBox grpName;
		private Label label1;
		private ComboBox cboProjects;
		private UltraTextEditor edtName;
        private ComboBox cboView;
        private Label label2;
        private GroupBox grpChangeProjekt;
        private CheckBox chkMaxView;
        private CopyBuildingSettings settings;
        private RadioButton optOtherProject;
        private RadioButton optNewBuilding;
        private RadioButton optNewProject;
        private BBuilding buildingTemp;
		#endregion

		#region Constructor

		public CopyBuildingSettingsPage()
		{
			InitializeComponent();
		}

		#endregion

		#region Event Handling

		#region Event handling by overrides

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			updatingDialogData = true;

			// The page's Data must be a CopyBuildingSettings; later steps read and write it
			// without a null check.
			settings = this.Data as CopyBuildingSettings;
            updatingDialogData = true;

            // With a single open document there is nothing to copy into, so the other-project
            // option is disabled instead.
            if (Application.DocList.Count > 1)
            {
                for (int i = 0; i < Application.DocList.Count; i++)
                {
                    Document d = (Document)Application.DocList[i];

                    if (settings.TargetDoc != d)
                    {
                        cboProjects.Items.Add(new DocInfo(d));
                    }
                }
                
                // Setting the index raises SelectedIndexChanged, which runs FillViewBox and fills
                // the view list.
                cboProjects.SelectedIndex = 0;
            }
            else
            {
                optOtherProject.Enabled = false;
            }

            optNewBuilding.Checked = true;
            // Uses the first listed project, or the only open document when the list is empty; the
            // result is not kept.
            AECManager.GetEnvironment(cboProjects.Items.Count > 0 ? ((DocInfo)cboProjects.Items[0]).Doc : (Document)Application.DocList[0]);

            updatingDialogData = false;
            
			base.OnInitDialogPage (sender, e);
		}

		/// <summary>
		/// A true argument copies control states into the settings; false copies the settings back
		/// into the controls.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
            if(updatingDialogData)
				return UpdateDialogDataResult.None;
			updatingDialogData = true;

			UpdateDialogDataResult result;

			if(updateDialogData)
			{
				settings.ChangeProject = optOtherProject.Checked;
				settings.BuildingName = edtName.Text;
                // Example: with one document open and the other-project option checked, NewProject
                // becomes true.
                settings.NewProject = optNewProject.Checked || optOtherProject.Checked && Application.DocList.Count == 1; 

				// TargetView and TargetDoc are only replaced when a project list exists and at
				// least one view is listed; otherwise they keep their values.
				if (Application.DocList.Count > 1 && cboView.Items.Count > 0)
				{
                	settings.TargetView = ((ComboViewItem)cboView.SelectedItem).View;

                    if (optOtherProject.Checked)
                    {
                        settings.TargetDoc = ((DocInfo)cboProjects.SelectedItem).Doc;
                    }
				}

				settings.MaximizeView = chkMaxView.Checked;

				result = UpdateDialogDataResult.SettingsChanged;
			}
			else
			{
				optOtherProject.Checked = settings.ChangeProject;
				if (settings.NewProject && !settings.ChangeProject)
					optNewProject.Checked = true;
				edtName.Text = settings.BuildingName;
				
				if (Application.DocList.Count > 1)
				{
					optOtherProject.Checked = settings.ChangeProject;
				}
				chkMaxView.Checked = settings.MaximizeView;
                result = UpdateDialogDataResult.ChangesDetected;
			}

            AECManager.GetEnvironment(Doc);

            // The project and view lists can only be used while the other-project option is
            // checked.
            this.cboProjects.Enabled = this.optOtherProject.Checked;        
            this.cboView.Enabled = optOtherProject.Checked;
			
			updatingDialogData = false;
			return result;
		}

		#endregion

		#region Helper methods

        /// <summary>
        /// Returns the selected project's document when the other-project option is checked and
        /// more than one document is open; otherwise returns the active document.
        /// </summary>
        public Document Doc
        {
            get
            {
                return optOtherProject.Checked && Application.DocList.Count > 1 ? ((DocInfo)cboProjects.SelectedItem).Doc : Application.ActiveDocument;
            }
        }
        
        /// <summary>
		/// Fills the view box with the plan views of the selected project.
		/// </summary>
		private void FillViewBox(object sender, EventArgs e)
		{
            if (Application.DocList.Count == 1)
            {
                // With one document there is no project list to read from.
                return;
            }
            
            Document t = optOtherProject.Checked ?  ((DocInfo)cboProjects.SelectedItem).Doc: Application.ActiveDocument;
			
			cboView.Items.Clear();
			foreach (IView view in t.Views)
			{
				// Section and front views are left out; every other view of the document is
				// offered.
				if(!(view.ViewMap.ViewMan is ViewManSection))
				{
					if(!(view.ViewMap.ViewMan is ViewManFrontView))
					{
						cboView.Items.Add(new ComboViewItem(view, false));
					}
				}
			}
			
			// Preselects the first view so UpdateDialogData has a SelectedItem to read.
			if(cboView.Items.Count > 0)
				cboView.SelectedIndex = 0;
            AECManager.GetEnvironment(t);
            AECManager.GetEnvironment(Application.ActiveDocument);
			OnDialogPageChanged(sender, e);
		}
	
		#endregion

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CopyBuildingSettingsPage));
            this.label1 = new System.Windows.Forms.Label();
            this.edtName = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.grpName = new Infragistics.Win.Misc.UltraGroupBox();
            this.grpChangeProjekt = new System.Windows.Forms.GroupBox();
            this.chkMaxView = new System.Windows.Forms.CheckBox();
            this.cboProjects = new System.Windows.Forms.ComboBox();
            this.labelName = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.cboView = new System.Windows.Forms.ComboBox();
            this.optOtherProject = new System.Windows.Forms.RadioButton();
            this.optNewBuilding = new System.Windows.Forms.RadioButton();
            this.optNewProject = new System.Windows.Forms.RadioButton();
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpName)).BeginInit();
            this.grpName.SuspendLayout();
            this.grpChangeProjekt.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // edtName
            // 
            resources.ApplyResources(this.edtName, "edtName");
            this.edtName.Name = "edtName";
            this.edtName.ValueChanged += new System.EventHandler(this.Settings);
            // 
            // grpName
            // 
            this.grpName.Controls.Add(this.optNewProject);
            this.grpName.Controls.Add(this.optNewBuilding);
            this.grpName.Controls.Add(this.grpChangeProjekt);
            this.grpName.Controls.Add(this.optOtherProject);
            this.grpName.Controls.Add(this.label1);
            this.grpName.Controls.Add(this.edtName);
            resources.ApplyResources(this.grpName, "grpName");
            this.grpName.Name = "grpName";
            // 
            // grpChangeProjekt
            // 
            this.grpChangeProjekt.Controls.Add(this.chkMaxView);
            this.grpChangeProjekt.Controls.Add(this.cboProjects);
            this.grpChangeProjekt.Controls.Add(this.labelName);
            this.grpChangeProjekt.Controls.Add(this.label2);
            this.grpChangeProjekt.Controls.Add(this.cboView);
            resources.ApplyResources(this.grpChangeProjekt, "grpChangeProjekt");
            this.grpChangeProjekt.Name = "grpChangeProjekt";
            this.grpChangeProjekt.TabStop = false;
            // 
            // chkMaxView
            // 
            resources.ApplyResources(this.chkMaxView, "chkMaxView");
            this.chkMaxView.Name = "chkMaxView";
            this.chkMaxView.UseVisualStyleBackColor = true;
            this.chkMaxView.CheckedChanged += new System.EventHandler(this.Settings);
            // 
            // cboProjects
            // 
            this.cboProjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboProjects.FormattingEnabled = true;
            resources.ApplyResources(this.cboProjects, "cboProjects");
            this.cboProjects.Name = "cboProjects";
            this.cboProjects.SelectedIndexChanged += new System.EventHandler(this.FillViewBox);
            // 
            // labelName
            // 
            resources.ApplyResources(this.labelName, "lblToNewProject");
            this.labelName.Name = "lblToNewProject";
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
            this.cboView.SelectedIndexChanged += new System.EventHandler(this.Settings);
            // 
            // optOtherProject
            // 
            resources.ApplyResources(this.optOtherProject, "optOtherProject");
            this.optOtherProject.Name = "optOtherProject";
            this.optOtherProject.TabStop = true;
            this.optOtherProject.UseVisualStyleBackColor = true;
            this.optOtherProject.Click += new System.EventHandler(this.Settings);
            // 
            // optNewBuilding
            // 
            resources.ApplyResources(this.optNewBuilding, "optNewBuilding");
            this.optNewBuilding.Name = "optNewBuilding";
            this.optNewBuilding.TabStop = true;
            this.optNewBuilding.UseVisualStyleBackColor = true;
            this.optNewBuilding.CheckedChanged += new System.EventHandler(this.Settings);
            // 
            // optNewProject
            // 
            resources.ApplyResources(this.optNewProject, "optNewProject");
            this.optNewProject.Name = "optNewProject";
            this.optNewProject.TabStop = true;
            this.optNewProject.UseVisualStyleBackColor = true;
            this.optNewProject.CheckedChanged += new System.EventHandler(this.Settings);
            // 
            // CopyBuildingSettingsPage
            // 
            this.Controls.Add(this.grpName);
            this.Name = "CopyBuildingSettingsPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpName)).EndInit();
            this.grpName.ResumeLayout(false);
            this.grpName.PerformLayout();
            this.grpChangeProjekt.ResumeLayout(false);
            this.grpChangeProjekt.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Shared change handler for the name, view, option and checkbox controls.
        /// </summary>
        private void Settings(object sender, EventArgs e)
        {
            if (sender == optOtherProject)
            {
                if (optOtherProject.Checked == true)
                {
                   FillViewBox(sender, e);
                }
            }

			OnDialogPageChanged(sender, e);
        }

		#endregion

		private void Valid_Checked(object sender, EventArgs e)
		{
			// Ignores events raised while UpdateDialogData or OnInitDialogPage is writing to the
			// controls.
			if(updatingDialogData)
				return;

			AECManager.GetEnvironment(this.Doc);

			OnDialogPageChanged(sender, e);
		}

		public override string ToString()
		{
            // Shows the name of the document resolved by Doc.
            return Doc.DocumentName;
		}
	}
	#endregion
}
