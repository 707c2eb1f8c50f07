/*
 * Designer layout of the viewer: a checkable model tree and a checkable quantities visibility
 * tree, each wired to a change handler, plus settings and details buttons and two labels, all
 * placed from resources.
 */
namespace Brivelin.PlugIns.Quantities
{
	partial class QuantitiesViewer : System.Windows.Forms.UserControl
	{
		#region Vom Komponenten-Designer generierter Code

		/// <summary> 
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(QuantitiesViewer));
            this.aecModelTree = new Brivelin.CyAEC.Model.AECModelTree();
            this.lblScope = new System.Windows.Forms.Label();
            this.btnSettings = new System.Windows.Forms.Button();
            this.lblChoice = new System.Windows.Forms.Label();
            this.quantitiesVisibilityTree = new QuantitiesVisibilityTree();
            this.btnDetails = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // aecModelTree
            // 
            resources.ApplyResources(this.aecModelTree, "aecModelTree");
            this.aecModelTree.CheckBoxes = true;
            this.aecModelTree.Name = "aecModelTree";
            this.aecModelTree.CheckedItemsChanged += new System.EventHandler(this.OnCheckedItemsChanged);
            // 
            // lblScope
            // 
            resources.ApplyResources(this.lblScope, "lblScope");
            this.lblScope.Name = "lblScope";
            // 
            // btnSettings
            // 
            resources.ApplyResources(this.btnSettings, "btnSettings");
            this.btnSettings.Name = "btnSettings";
            this.btnSettings.UseVisualStyleBackColor = true;
            this.btnSettings.Click += new System.EventHandler(this.OnSettingsButtonClick);
            // 
            // lblChoice
            // 
            resources.ApplyResources(this.lblChoice, "lblChoice");
            this.lblChoice.Name = "lblChoice";
            // 
            // quantitiesVisibilityTree
            // 
            resources.ApplyResources(this.quantitiesVisibilityTree, "quantitiesVisibilityTree");
            this.quantitiesVisibilityTree.CheckBoxes = true;
            this.quantitiesVisibilityTree.Name = "quantitiesVisibilityTree";
            this.quantitiesVisibilityTree.VisibilitiesChanged += new System.EventHandler(this.OnVisibilitiesChanged);
            // 
            // btnDetails
            // 
            resources.ApplyResources(this.btnDetails, "btnDetails");
            this.btnDetails.Name = "btnDetails";
            this.btnDetails.UseVisualStyleBackColor = true;
            this.btnDetails.Click += new System.EventHandler(this.OnDetailsButtonClick);
            // 
            // QuantitiesViewer
            // 
            this.Controls.Add(this.btnDetails);
            this.Controls.Add(this.quantitiesVisibilityTree);
            this.Controls.Add(this.lblChoice);
            this.Controls.Add(this.btnSettings);
            this.Controls.Add(this.lblScope);
            this.Controls.Add(this.aecModelTree);
            this.Name = "QuantitiesViewer";
            resources.ApplyResources(this, "$this");
            this.ResumeLayout(false);
            this.PerformLayout();

		}

		#endregion

		private Brivelin.CyAEC.Model.AECModelTree aecModelTree;
		private System.Windows.Forms.Label lblScope;
		private System.Windows.Forms.Button btnSettings;
		private System.Windows.Forms.Label lblChoice;
		private QuantitiesVisibilityTree quantitiesVisibilityTree;
		private System.Windows.Forms.Button btnDetails;
	}
}
