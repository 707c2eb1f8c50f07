/*
 * Hosts a dialog page with two preview controls, one for the line properties and one for the fill
 * properties of a roof window's top-view representation. When the page is initialised and its Data
 * is a RoofWindowRepresentationProperties, each preview is given the matching top-view property
 * object from that data. A PropertiesChanged event from either preview is passed on as a
 * non-visual parameter change. The handlers are attached in the constructor, after
 * InitializeComponent has created the controls.
 */
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.PlugIns.RoofConstruction.Openings
{
	/// <summary>
	/// user dialog page to edit instances of RoofWindowRepresentationProperties
	/// ( representation for roof window in view top )
	/// 
	/// derived from <see cref="CyUserDialogPage" /> 
	/// </summary>
	public class RoofWindowRepTopViewPage : CyUserDialogPage
	{
		#region [Contruction / Deconstruction]

		private IContainer components = null;

        /// <summary>
        ///		constructs and prepares a new user dialog page to edit roof window representation properties 
        /// </summary>
		public RoofWindowRepTopViewPage()
		{
			InitializeComponent();

            // This must come after InitializeComponent, because the preview fields are null until
            // it has run. Both previews share one handler.
            this.prvTopViewFillProps.PropertiesChanged += new PropertiesChangedEventHandler(this.PropertiesPreview_PropertiesChanged);
            this.prvTopViewLineProps.PropertiesChanged += new PropertiesChangedEventHandler(this.PropertiesPreview_PropertiesChanged); 
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				this.components.Dispose();

			base.Dispose(disposing);
		}
		#endregion


		#region [CyUserDialogPage overrides]

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// The as-cast yields null for any other Data type. In that case the previews keep
			// their designer defaults, where the fill preview starts with null FillProperties.
			RoofWindowRepresentationProperties data = this.Data as RoofWindowRepresentationProperties;
			if (data != null)
			{
				this.prvTopViewLineProps.LineProperties = data.TopViewLineProps;
				this.prvTopViewFillProps.FillProperties = data.TopViewFillProps;
			}

			base.OnInitDialogPage(sender, e);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// A call made while a transfer is already running returns Cancel instead of
			// re-entering. Data of the wrong type yields Failed before the flag is set, so the
			// flag is never left raised.
			if (updatingDialogData)
				return UpdateDialogDataResult.Cancel;

			if (!(Data is RoofWindowRepresentationProperties))
				return UpdateDialogDataResult.Failed;

			updatingDialogData = true;
			UpdateDialogDataResult result;
			if (updateDialogData)
			{
				result = UpdateDialogDataResult.Ok;
			}
			else
			{
				result = UpdateDialogDataResult.DataToControlsTransferred;
			}

			updatingDialogData = false;
			return result;
		}
		#endregion


		#region [event handling]

		private void PropertiesPreview_PropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			OnNonVisualParamChanged( sender, e ) ;
		}
		#endregion


		#region [InitializeComponent]

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofWindowRepTopViewPage));
			this.prvTopViewFillProps = new Torvolio.CyGUI.Drawing.SimpleFillPropertiesPreview();
			this.lblTopViewFillProps = new System.Windows.Forms.Label();
			this.prvTopViewLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.lblTopViewLineProps = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// prvTopViewFillProps
			// 
			this.prvTopViewFillProps.Cursor = System.Windows.Forms.Cursors.Hand;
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
			this.prvTopViewLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.prvTopViewLineProps, "prvTopViewLineProps");
			this.prvTopViewLineProps.Name = "prvTopViewLineProps";
			// 
			// lblTopViewLineProps
			// 
			resources.ApplyResources(this.lblTopViewLineProps, "lblTopViewLineProps");
			this.lblTopViewLineProps.Name = "lblTopViewLineProps";
			// 
			// RoofWindowRepTopViewPage
			// 
			this.Controls.Add(this.lblTopViewLineProps);
			this.Controls.Add(this.prvTopViewLineProps);
			this.Controls.Add(this.lblTopViewFillProps);
			this.Controls.Add(this.prvTopViewFillProps);
			this.Name = "RoofWindowRepTopViewPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion


		#region [MemberAccess]

		private SimpleFillPropertiesPreview prvTopViewFillProps;
		private Label lblTopViewFillProps;
		private LinePropertiesPreview prvTopViewLineProps;
		private Label lblTopViewLineProps;

		#endregion
	}
}
