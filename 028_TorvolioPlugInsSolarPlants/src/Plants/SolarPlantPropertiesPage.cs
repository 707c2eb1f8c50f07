/*
 * Dialog page for a solar plant's properties, with a name box and a mounting options control. They
 * are filled from a BaseSolarPlantProperties data object and the related objects in its
 * DialogDataObjects. OnInitDialogPage finds the panel, mounting system and parts list properties
 * and hands them to the mounting control. UpdateDialogData then copies the name between the text
 * box and the data in either direction. The updatingDialogData flag blocks UpdateDialogData while
 * initialization or another update is running.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Resources;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.PlugIns.SolarPlants.Tools;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Plants;


namespace Torvolio.PlugIns.SolarPlants.Plants
{
	/// <summary>
	/// Summary description for SolarPlantPropertiesPage.
	/// </summary>
	public class SolarPlantPropertiesPage : CyUserDialogPage
	{
		#region Constructors
		public SolarPlantPropertiesPage() : this(false)
		{
		}

		/// <summary>
		/// With preInitialize the controls are not built yet; only the page size and title are read
		/// from the resources.
		/// </summary>
		public SolarPlantPropertiesPage(bool preInitialize)
		{
			if(preInitialize)
			{
				preInitialized = true;

				ResourceManager rm = new ResourceManager(typeof(SolarPlantPropertiesPage));

				object oSize = rm.GetObject("$this.Size");
				if(oSize != null)
					preInitSize = (System.Drawing.Size)oSize;

				preInitText = rm.GetString("$this.Text");
			}
			else // no preinitialize
			{
				InitializeComponent();
			}
		}
		#endregion

		#region Overriden Methods
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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
		#endregion

		#region Protected Members
		/// <summary>
		/// Called by the dialog to initialize the page.
		/// </summary>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// The flag is cleared again if data is null, so later UpdateDialogData calls are
			// not refused.
			updatingDialogData = true;
			Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPlantProperties data = this.Data as Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPlantProperties;
			if (data == null)
			{
				updatingDialogData = false;
				base.OnInitDialogPage(sender, e);
				return;
			}
			
			if ((data.DialogDataObjects) != null)
			{
				foreach (Object ddo in data.DialogDataObjects)
				{
					// Each data object is matched by type, and a later match of the same type
					// replaces an earlier one. A roof match is kept only as a
					// RoofMountingProfileSystemProperties; any other subtype sets the field to
					// null.
					if (ddo is Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPanelProperties)
						panelProps = ddo as Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPanelProperties;
					else if (ddo is BaseRoofSolarPlantProperties)
						roofSolarPlantProps = ddo as RoofMountingProfileSystemProperties;
					else if (ddo is Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties)
						partsListProps = ddo as Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties;
				}
			}

			// Types not found in DialogDataObjects are passed as whatever the fields already held,
			// which is null on the first call.
			mountingOptionsControl.SetProperties(
				data,
				roofSolarPlantProps,
				panelProps,
				partsListProps,
				true
				);

			updatingDialogData = false;
			base.OnInitDialogPage(sender, e);
		}
		public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
		{
			// Refreshes the name box from the data when the page has a current node. The mounting
			// control's values are set in every case.
			if (psea.CurPageNode != null)
				UpdateDialogData(false);

			// in this case page's data should be updated
			this.mountingOptionsControl.SetValues(true);
		}

		/// <summary>
		/// Called by the dialog machine to get/set dialog data.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Returns InvalidParameter while initialization or another update holds the flag,
			// which stops re-entry through controls changed here.
			if (updatingDialogData)
				return UpdateDialogDataResult.InvalidParameter;

			Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPlantProperties data = this.Data as Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPlantProperties;
			if(data == null)
				return UpdateDialogDataResult.Error;

			UpdateDialogDataResult result = UpdateDialogDataResult.DataValid;
			updatingDialogData = true;
			try
			{
				// true copies the text box into the data and reports DataValid; false fills the
				// text box from the data and reports DataChanged. After an exception is logged,
				// the result as set before the failure is returned.
				if (updateDialogData)
				{
					data.ObjectName = txtName.Text;
				}
				else
				{
					txtName.Text = data.ObjectName;

					result = UpdateDialogDataResult.DataChanged;
				}
			}
			catch(Exception e)
			{
				Logging.Log(this, e);
			}
			finally
			{
				updatingDialogData = false;
			}

			return result;
		}

		/// <summary>
		/// Required implementation by intrface CyUserDialogPage
		/// </summary>
		public override void PostInitialize()
		{
			// Controls skipped by the preInitialize constructor are built here.
			base.PostInitialize();
			InitializeComponent();
		}
		#endregion

		#region Windows.Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolarPlantPropertiesPage));
			this.lblName = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.mountingOptionsControl = new MountingOptionsControl();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// label1
			// 
			resources.ApplyResources(this.lblName, "label1");
			this.lblName.Name = "label1";
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			// 
			// mountingOptionsControl
			// 
			resources.ApplyResources(this.mountingOptionsControl, "mountingOptionsControl");
			this.mountingOptionsControl.Name = "mountingOptionsControl";
			// 
			// SolarPlantPropertiesPage
			// 
			this.Controls.Add(this.mountingOptionsControl);
			this.Controls.Add(this.lblName);
			this.Controls.Add(this.txtName);
			this.Name = "SolarPlantPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		#region Private Members
		private IContainer components;
		private Label lblName;
		private TextBox txtName;
		Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPanelProperties panelProps = null;
		RoofMountingProfileSystemProperties roofSolarPlantProps = null;
		Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties partsListProps = null;
		private MountingOptionsControl mountingOptionsControl = null;
		#endregion
	} // end of class SolarPlantPropertiesPage
} // end of namespace Torvolio.PlugIns.SolarPlants.Plants
