/*
 * Holds the designer-built half of the settings page: the control fields, Dispose and
 * InitializeComponent. InitializeComponent applies layout and text from the page's resources and
 * nests the controls in two group boxes. It also wires the tree's BeforeCheck, AfterCheck and
 * AfterSelect events, the new-foil button's Click and the page's FinishingDialogPage event to
 * handlers in the other half of the class.
 */
using Torvolio.CyCore.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
 
namespace Torvolio.DalbeNia.FoilTransfer {
    partial class FoilTransferSettingsPage {
        private System.ComponentModel.IContainer components = null;
        private Infragistics.Win.UltraWinTree.UltraTree treeView;
        private System.Windows.Forms.GroupBox grpCopyOptions;
        private System.Windows.Forms.Label lblElements;
        private CategoriesTree treeVisibleCategories;
        private System.Windows.Forms.CheckBox chkOnlySelected;
        private System.Windows.Forms.GroupBox grpFoilTRee;
        private System.Windows.Forms.Button btnNewFoil;
        private System.Windows.Forms.Label lblCopyTo;
        private System.Windows.Forms.TextBox txtCopyFoil;
        private System.Windows.Forms.Label lblFoilName;
        private System.Windows.Forms.Label lblSourceFoil;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing) {
            // The components container is disposed only on an explicit dispose, and before the
            // base class's disposal runs.
            if (disposing && (components != null)) {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FoilTransferSettingsPage));
            this.treeView = new Infragistics.Win.UltraWinTree.UltraTree();
            this.grpCopyOptions = new System.Windows.Forms.GroupBox();
            this.lblCopyTo = new System.Windows.Forms.Label();
            this.txtCopyFoil = new System.Windows.Forms.TextBox();
            this.btnNewFoil = new System.Windows.Forms.Button();
            this.chkOnlySelected = new System.Windows.Forms.CheckBox();
            this.treeVisibleCategories = new CategoriesTree();
            this.lblElements = new System.Windows.Forms.Label();
            this.grpFoilTRee = new System.Windows.Forms.GroupBox();
            this.lblFoilName = new System.Windows.Forms.Label();
            this.lblSourceFoil = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.treeView)).BeginInit();
            this.grpCopyOptions.SuspendLayout();
            this.grpFoilTRee.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // treeView
            // 
            resources.ApplyResources(this.treeView, "treeView");
            this.treeView.Name = "treeView";
            this.treeView.AfterCheck += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(this.treeView_AfterCheck);
            this.treeView.AfterSelect += new Infragistics.Win.UltraWinTree.AfterNodeSelectEventHandler(this.treeView_AfterSelect);
            this.treeView.BeforeCheck += new Infragistics.Win.UltraWinTree.BeforeCheckEventHandler(this.treeView_BeforeCheck);
            // 
            // grpCopyOptions
            // 
            this.grpCopyOptions.Controls.Add(this.lblCopyTo);
            this.grpCopyOptions.Controls.Add(this.txtCopyFoil);
            this.grpCopyOptions.Controls.Add(this.btnNewFoil);
            this.grpCopyOptions.Controls.Add(this.chkOnlySelected);
            this.grpCopyOptions.Controls.Add(this.treeVisibleCategories);
            this.grpCopyOptions.Controls.Add(this.lblElements);
            resources.ApplyResources(this.grpCopyOptions, "grpCopyOptions");
            this.grpCopyOptions.Name = "grpCopyOptions";
            this.grpCopyOptions.TabStop = false;
            // 
            // lblCopyTo
            // 
            resources.ApplyResources(this.lblCopyTo, "lblCopyTo");
            this.lblCopyTo.Name = "lblCopyTo";
            // 
            // txtCopyFoil
            // 
            resources.ApplyResources(this.txtCopyFoil, "txtCopyFoil");
            this.txtCopyFoil.Name = "txtCopyFoil";
            // 
            // btnNewFoil
            // 
            resources.ApplyResources(this.btnNewFoil, "btnNewFoil");
            this.btnNewFoil.Name = "btnNewFoil";
            this.btnNewFoil.UseVisualStyleBackColor = true;
            this.btnNewFoil.Click += new System.EventHandler(this.NewFoil_Clicked);
            // 
            // chkOnlySelected
            // 
            resources.ApplyResources(this.chkOnlySelected, "chkOnlySelected");
            this.chkOnlySelected.Name = "chkOnlySelected";
            this.chkOnlySelected.UseVisualStyleBackColor = true;
            // 
            // treeVisibleCategories
            // 
            this.treeVisibleCategories.ExtendedCheckBoxes = true;
            resources.ApplyResources(this.treeVisibleCategories, "treeVisibleCategories");
            this.treeVisibleCategories.Name = "treeVisibleCategories";
            this.treeVisibleCategories.ShowVisibilitySubTypes = true;
            // 
            // lblElements
            // 
            resources.ApplyResources(this.lblElements, "lblElements");
            this.lblElements.Name = "lblElements";
            // 
            // grpFoilTRee
            // 
            this.grpFoilTRee.Controls.Add(this.lblFoilName);
            this.grpFoilTRee.Controls.Add(this.lblSourceFoil);
            this.grpFoilTRee.Controls.Add(this.treeView);
            resources.ApplyResources(this.grpFoilTRee, "grpFoilTRee");
            this.grpFoilTRee.Name = "grpFoilTRee";
            this.grpFoilTRee.TabStop = false;
            // 
            // lblSourceFoil
            // 
            resources.ApplyResources(this.lblSourceFoil, "lblSourceFoil");
            this.lblSourceFoil.Name = "lblSourceFoil";
            // 
            // lblFoilName
            // 
            resources.ApplyResources(this.lblFoilName, "lblFoilName");
            this.lblFoilName.Name = "lblFoilName";
            // 
            // FoilTransferSettingsPage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpFoilTRee);
            this.Controls.Add(this.grpCopyOptions);
            this.Name = "FoilTransferSettingsPage";
            this.FinishingDialogPage += new CyFinishDialogEventHandler(this.FoilTransferSettingsPage_FinishingDialogPage);
            ((System.ComponentModel.ISupportInitialize)(this.treeView)).EndInit();
            this.grpCopyOptions.ResumeLayout(false);
            this.grpCopyOptions.PerformLayout();
            this.grpFoilTRee.ResumeLayout(false);
            this.grpFoilTRee.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
