/*
 * Tool options panel for the solar plant tool, with a plant name box and a mounting options
 * control. Both are bound to the plant the tool is cursoring. UpdateDialog pushes that plant's
 * properties into the controls while event handling is off. Edits flow back through
 * OptionsChanged: it reads the mounting control's values, stores its system properties on the
 * plant and asks the tool to redo its module update. The enableEventHandlers flag keeps these two
 * directions from triggering each other.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.PrilaZo;

using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.PlugIns.SolarPlants.Tools;
using Torvolio.PlugIns.SolarPlants.PartsList;
using FenviVan.MelvaTix.Elements.Roof;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
	/// <summary>
	/// Solar Plant Tool options control.
	/// </summary>
	public class SolarPlantOptionsControl : ToolOptionsControl
	{
		#region Constructors
		/// <summary>
		/// Chains to the tool constructor with no tool, so every property lookup returns null and
		/// the first UpdateDialog returns without touching the controls.
		/// </summary>
		public SolarPlantOptionsControl() : this(null)
		{
			unit = Torvolio.CyCore.Application.Settings.Unit.Units[1];
		}
		bool enableEventHandlers = true;
		public SolarPlantOptionsControl(Tool parentTool) : base(parentTool)
		{
			InitializeComponent();

			// Every MountingSystemChanged goes to OptionsChanged, which does not check
			// enableEventHandlers.
			mountingOptionsControl.MountingSystemChanged +=
				new EventHandler(MountingSystemChangedEventHandler);

			UpdateDialog(true, true, true, true);
		}
		#endregion

		#region Properties
		private Torvolio.PlugIns.SolarPlants.Tools.SolarPlantTool ParentSolarPlantTool
		{
			get { return this.ParentTool as Torvolio.PlugIns.SolarPlants.Tools.SolarPlantTool; }
		}

		/// <summary>
		/// Null when there is no parent tool, when the tool is not a SolarPlantTool, or when it is
		/// not cursoring a BaseSolarPlant. The property getters below all build on this.
		/// </summary>
		private Torvolio.CaltaRa.Elements.BaseSolarPlant CursoringSolarPlant
		{
			get 
			{ 
				Torvolio.PlugIns.SolarPlants.Tools.SolarPlantTool thisPlantTool = this.ParentTool as Torvolio.PlugIns.SolarPlants.Tools.SolarPlantTool;
				if(thisPlantTool != null)
				{
					return thisPlantTool.CursoringObject as Torvolio.CaltaRa.Elements.BaseSolarPlant; }
				else
				{
					return null;
				}
			}
		}

		private Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPlantProperties PlantProps
		{
			get
			{
				Torvolio.CaltaRa.Elements.BaseSolarPlant cursoredPlant = CursoringSolarPlant;
				if (cursoredPlant != null)
					return cursoredPlant.PlantProps;
				else
					return null;
			}
		}

		private BaseRoofSolarPlantProperties RoofSolarPlantProperties
		{
			get
			{
				Torvolio.CaltaRa.Elements.BaseSolarPlant cursoredPlant = CursoringSolarPlant;
				if (cursoredPlant != null)
					return cursoredPlant.ExtendedProps as BaseRoofSolarPlantProperties;
				else
					return null;
			}
		}

		private BaseSolarPanelProperties PanelProps
		{
			get
			{
				Torvolio.CaltaRa.Elements.BaseSolarPlant cursoredPlant = CursoringSolarPlant;
				if (cursoredPlant != null)
					return cursoredPlant.PanelProps;
				else
					return null;
			}
		}

		/// <summary>
		/// Unlike the other getters this uses a cast, so a parts list object of another type throws
		/// InvalidCastException.
		/// </summary>
		private Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties PartsListProps
		{
			get
			{
				Torvolio.CaltaRa.Elements.BaseSolarPlant cursoredPlant = CursoringSolarPlant;
				if (cursoredPlant != null)
					return (Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties)cursoredPlant.PartsListProps;
				else
					return null;
			}
		}

		internal bool HasValidSystem
		{
			get{ return this.hasValidSystem; }
			set{ this.hasValidSystem = value; }
		}
		#endregion

		#region Implementation
		public void InvokeUpdateDialog(bool updateCommonParams, bool initSystemParams, bool computeSystem, bool updateResult)
		{
			UpdateDialog(updateCommonParams, initSystemParams, computeSystem, updateResult);
		}

		public void CladdingRoofType(bool trapezCladding)
		{
			this.mountingOptionsControl.CladdingRoofType(trapezCladding);
		}

		/// <summary>
		/// Returns without changing any control unless the cursored plant has both plant properties
		/// and RoofMountingProfileSystemProperties. With initSystemParams, the name box and
		/// mounting control are loaded from the plant. Otherwise, updateCommonParams only refreshes
		/// the mounting control's values.
		/// </summary>
		private void UpdateDialog(bool updateCommonParams, bool initSystemParams, bool computeSystem, bool updateResult)
		{
			// Setting txtPlantName.Text raises TextChanged. Clearing the flag stops
			// txtName_TextChanged from writing the name back, and the finally block restores the
			// flag even on the early return.
			enableEventHandlers = false;
			try 
			{
				Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPlantProperties plantProps = this.PlantProps;
				RoofMountingProfileSystemProperties baseExtendedProps = this.RoofSolarPlantProperties as RoofMountingProfileSystemProperties;
				if (plantProps == null || baseExtendedProps == null)
					return;

				if (initSystemParams)
				{
					txtPlantName.Text = plantProps.ObjectName;

					mountingOptionsControl.SetProperties(plantProps, baseExtendedProps, this.PanelProps, this.PartsListProps);
				}

				if (!initSystemParams && updateCommonParams)
				{
					mountingOptionsControl.SetValues(true);
				}
			}
			finally
			{
				enableEventHandlers = true;
			}
		}

		private void OptionsChanged()
		{
			Torvolio.CaltaRa.Elements.RoofPanels.BaseSolarPlantProperties plantProps = this.PlantProps;
			if (plantProps == null)
				return;

			// Handlers are forced on while SetValues runs, and the previous state is restored
			// afterwards.
			bool oldEnableEventHandlers = enableEventHandlers;
			enableEventHandlers = true;

			mountingOptionsControl.SetValues(true);

			enableEventHandlers = oldEnableEventHandlers;

			// Update system parameters
			mountingOptionsControl.SystemProps.UpdateProperties(
				this.PanelProps, plantProps, true);

			// Update the project's data object.
			if (this.CursoringSolarPlant != null)
				this.CursoringSolarPlant.ExtendedProps = (IExtendedPlantProperties)mountingOptionsControl.SystemProps;

			// Update the current new system.
			SystemParamsChanged();
		}

		/// <summary>
		/// Asks the parent solar plant tool, if there is one, to redo its solar module update.
		/// </summary>
		private void SystemParamsChanged()
		{
			SolarPlantTool parentSolarPlantTool = this.ParentSolarPlantTool;

			if (parentSolarPlantTool != null)
				parentSolarPlantTool.UpdateSolarModuleChange(true);
		}

		/// <summary>
		/// Changes tool option event handler.
		/// </summary>
		private void txtName_TextChanged(object sender, System.EventArgs e)
		{
			// Skips name changes made by UpdateDialog itself.
			if (!enableEventHandlers)
				return;

			if (this.RoofSolarPlantProperties == null)
				return;

			this.PlantProps.ObjectName = txtPlantName.Text;
			OptionsChanged();
		}

		private void MountingSystemChangedEventHandler(object sender, EventArgs e)
		{
			OptionsChanged();
		}
		#endregion

		#region Windows.Form Designer Generated Code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolarPlantOptionsControl));
			this.lblName = new System.Windows.Forms.Label();
			this.txtPlantName = new System.Windows.Forms.TextBox();
			this.mountingOptionsControl = new MountingOptionsControl();
			this.SuspendLayout();
			// 
			// lblName
			// 
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// txtPlantName
			// 
			resources.ApplyResources(this.txtPlantName, "txtPlantName");
			this.txtPlantName.Name = "txtPlantName";
			this.txtPlantName.TextChanged += new System.EventHandler(this.txtName_TextChanged);
			// 
			// mountingOptionsControl
			// 
			resources.ApplyResources(this.mountingOptionsControl, "mountingOptionsControl");
			this.mountingOptionsControl.Name = "mountingOptionsControl";
			// 
			// SolarPlantOptionsControl
			// 
			this.Controls.Add(this.txtPlantName);
			this.Controls.Add(this.lblName);
			this.Controls.Add(this.mountingOptionsControl);
			this.Name = "SolarPlantOptionsControl";
			resources.ApplyResources(this, "$this");
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		#region Private Members
		private bool hasValidSystem = true;
		private readonly Unit unit;
		MountingOptionsControl mountingOptionsControl = null;
		Label lblName = null;
		TextBox txtPlantName = null;
		#endregion
	} // end of class SolarPlantOptionsControl
} // end of namespace Torvolio.PlugIns.SolarPlants.Plants
