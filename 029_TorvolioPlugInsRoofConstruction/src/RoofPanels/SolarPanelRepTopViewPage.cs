/*
 * A dialog page showing a roof panel's top-view line and fill properties in two preview controls.
 * OnInitDialogPage gives the previews the LineProps and FillProps of
 * RoofPanelRepresentationProperties. Changes made in either preview raise PropertiesChanged, which
 * is passed on as a non-visual parameter change. UpdateDialogData copies no values. It only checks
 * the data type and reports OK or Synchronized.
 */
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.PlugIns.RoofConstruction.RoofPanels
{
	public class SolarPanelRepTopViewPage : CyUserDialogPage
	{
		// ======= private members =======

		#region private members

		#region GUI suppport

		#region Designer handled
		private SimpleFillPropertiesPreview prvTopViewFillProps;

		private Label lblTopViewFillProps;

		private LinePropertiesPreview prvTopViewLineProps;

		private Label lblTopViewLineProps;

		private IContainer components;

		#endregion
		#endregion
		#endregion

		// ======= construction =======

		public SolarPanelRepTopViewPage()
		{
			// This call is required by the Windows Form Designer.
			InitializeComponent();

			this.prvTopViewFillProps.PropertiesChanged += new PropertiesChangedEventHandler(this.OnPropertiesChanged);
			this.prvTopViewLineProps.PropertiesChanged += new PropertiesChangedEventHandler(this.OnPropertiesChanged);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
				this.components.Dispose();
			base.Dispose(disposing);
		}

		#region private methods
		#region Designer handled
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolarPanelRepTopViewPage));
			this.prvTopViewFillProps = new SimpleFillPropertiesPreview();
			this.lblTopViewFillProps = new Label();
			this.prvTopViewLineProps = new LinePropertiesPreview();
			this.lblTopViewLineProps = new Label();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// prvTopViewFillProps
			// 
			this.prvTopViewFillProps.Cursor = Cursors.Hand;
			this.prvTopViewFillProps.FillProperties = null;
			resources.ApplyResources(this.prvTopViewFillProps, "prvTopViewFillProps");
			this.prvTopViewFillProps.Name = "prvTopViewFillProps";
			// 
			// lblTopViewFillProps
			// 
			resources.ApplyResources(this.lblTopViewFillProps, "lblTopViewFillProps");
			this.lblTopViewFillProps.Name = "lblTopViewFillProps";
			// 
			// prvTopViewLineProps
			// 
			this.prvTopViewLineProps.Cursor = Cursors.Hand;
			resources.ApplyResources(this.prvTopViewLineProps, "prvTopViewLineProps");
			this.prvTopViewLineProps.Name = "prvTopViewLineProps";
			// 
			// lblTopViewLineProps
			// 
			resources.ApplyResources(this.lblTopViewLineProps, "lblTopViewLineProps");
			this.lblTopViewLineProps.Name = "lblTopViewLineProps";
			// 
			// SolarPanelRepTopViewPage
            this.Controls.Add(this.lblTopViewLineProps);
            this.Controls.Add(this.prvTopViewLineProps);
            this.Controls.Add(this.lblTopViewFillProps);
            this.Controls.Add(this.prvTopViewFillProps);
			this.Name = "SolarPanelRepTopViewPage";
            resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
        }
        #endregion
        #endregion

        // ======= protected methods =======

        // UI
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
			RoofPanelRepresentationProperties panelProperties = this.Data as RoofPanelRepresentationProperties;
			if (panelProperties != null)
			{
				// Only done when Data is RoofPanelRepresentationProperties; otherwise the previews
				// keep what InitializeComponent set.
				this.prvTopViewLineProps.LineProperties = panelProperties.LineProps;
				this.prvTopViewFillProps.FillProperties = panelProperties.FillProps;
			}
            base.OnInitDialogPage(sender, e);
        }
        // UI
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Same re-entry guard as the other pages: a call while the flag is set does nothing.
            if (updatingDialogData)
                return UpdateDialogDataResult.CancelledOrNoData;

			RoofPanelRepresentationProperties manProperties = this.Data as RoofPanelRepresentationProperties;
            if (manProperties == null)
                return UpdateDialogDataResult.NoData;
            updatingDialogData = true;
            UpdateDialogDataResult result;
            // Neither branch touches controls or data; the direction only decides the result code.
            if (updateDialogData)
            {
                result = UpdateDialogDataResult.OK;
            }
            else
            {
                result = UpdateDialogDataResult.Synchronized;
            }

            updatingDialogData = false;
            return result;
        }

		// ======= event handlers =======

		private void OnPropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			// Both preview controls share this handler, so line and fill edits are reported the
			// same way.
			base.OnNonVisualParamChanged(sender, e);
		}

	}
}
