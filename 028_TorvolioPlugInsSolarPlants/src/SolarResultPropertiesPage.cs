/*
 * A property page shows a solar plant's computed results and lets the user edit two inputs, the
 * own-consumption share and the power price. UpdateDialogData moves data both ways between the
 * page and the SolarResultProperties object in base.Data, then refreshes the read-only result
 * editors. Two of those editors, saved price and reimbursement, are worked out on the page from
 * editor values rather than read from the data object. A checkbox keeps the solar widget's
 * visibility in step with the main window's tool checked state.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SolarPlants
{
	public partial class SolarResultPropertiesPage : CyUserDialogPage
	{
		private GroupBox grpPlant;

		private IContainer components;

		private Label lblNumberOfModules;

		private Label lblModuleArea;

		private NumericEditor numNumberOfModules;

		private NumericEditor numModuleArea;

		private GroupBox grpPower;

		private Label lblPeakPowerPerSquareMeter;

		private Label lblSumPeakPower;

		private Label lblEnergyPerYear;

		private Label lblEnergyPerSquareMeter;

		private NumericEditor numEnergyPerYear;

		private NumericEditor numEnergyPerSquareMeter;

		private NumericEditor numPeakPowerPerSquareMeter;

		private NumericEditor numSumPeakPower;

		private GroupBox grpYield;

		private NumericEditor numReimbursementAverage;

		private NumericEditor numReimbursementPerSquareMeter;

		private NumericEditor numReimbursementPerYear;

		private Label lblReimbursementAverage;

		private Label lblReimbursementPerSquareMeter;

		private Label lblReimbursementPerYear;

		private GroupBox grpSelfConsumption;

		private NumericEditor numReimbursement;

		private NumericEditor numSavedPriceOfPower;

		private Label lblSavedPriceOfPower;

		private Label lblReimbursement;

		private Label lblActualPriceOfPower;

		private NumericEditor numActualPriceOfPower;

		private NumericEditor numOwnConsumptionPercentage;

		private Label label1;

		private GroupBox grpWidget;

		private CheckBox chkShowSolarWidget;

		public SolarResultPropertiesPage() : this(false)
		{
		}

		/// <summary>
		/// With preInitialize true, only the page size and title are read from resources and no
		/// controls are built. PostInitialize builds them later.
		/// </summary>
		public SolarResultPropertiesPage(bool preInitialize)
		{
			if (preInitialize)
			{
				preInitialized = true;
				var resources = new System.Resources.ResourceManager(typeof(SolarResultPropertiesPage));
				preInitSize = (Size)resources.GetObject("$this.Size");
				preInitText = resources.GetString("$this.Text");
				return;
			}

			CreateControls();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				components?.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// With true, the two editable values are written into the data object. With false, the
		/// controls are loaded from it. In both cases the result editors are recalculated.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Reentrancy guard: a call made while an update is running returns NoChanges.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.NoChanges;
			}
			SolarResultProperties solarResultProperties = base.Data as SolarResultProperties;
			if (solarResultProperties == null)
			{
				return UpdateDialogDataResult.NoObject;
			}
			UpdateDialogDataResult result = UpdateDialogDataResult.AllChanges;
			updatingDialogData = true;
			try
			{
				if (updateDialogData)
				{
					solarResultProperties.OwnConsumptionPercentage = numOwnConsumptionPercentage.Value;
					solarResultProperties.ActualPriceOfPower = numActualPriceOfPower.Value;
					result = UpdateDialogDataResult.Successful;
				}
				else
				{
					// The checkbox and the widget follow the tool's stored checked state, so the
					// page shows the current state each time it is loaded.
					if (Application.MDIParent.GetToolCheckedState(SolarPlants.SolarWidgetEntryKey))
					{
						chkShowSolarWidget.Checked = true;
						SolarPlants.ShowSolarWidget(Application.ActiveDocument);
					}
					else
					{
						chkShowSolarWidget.Checked = false;
						SolarPlants.HideSolarWidget();
					}
					numOwnConsumptionPercentage.Value = solarResultProperties.OwnConsumptionPercentage;
					numActualPriceOfPower.Value = solarResultProperties.ActualPriceOfPower;
					result = UpdateDialogDataResult.AllNew;
				}
				UpdateResultControls(solarResultProperties);
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
			}
			finally
			{
				// The flag is reset in finally so a failed update does not block later ones.
				updatingDialogData = false;
			}
			return result;
		}

		private void CreateControls()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Null properties leave every editor unchanged.
		/// </summary>
		private void UpdateResultControls(SolarResultProperties properties)
		{
			if (properties != null)
			{
				numNumberOfModules.Value = properties.NumberOfModules;
				numModuleArea.Value = properties.ModuleArea;
				numSumPeakPower.Value = properties.SumPeakPower;
				numPeakPowerPerSquareMeter.Value = properties.PeakPowerPerSquareMeter;
				numEnergyPerSquareMeter.Value = properties.EnergyPerSquareMeter;
				numEnergyPerYear.Value = properties.EnergyPerYear;
				numReimbursementPerYear.Value = properties.ReimbursementPerYear;
				numReimbursementPerSquareMeter.Value = properties.ReimbursementPerSquareMeter;
				numReimbursementAverage.Value = properties.ReimbursementAverage;
				// This reads editor values, so it must come after the energy line and the two
				// inputs. For example, 0.3 * 4000 / 1000 * 0.2599 = 0.31188.
				numSavedPriceOfPower.Value = numOwnConsumptionPercentage.Value * numEnergyPerYear.Value / 1000.0 * numActualPriceOfPower.Value;
				// The share not consumed on site, times the yearly reimbursement. For example, (1
				// - 0.3) * 500 = 350.
				numReimbursement.Value = (1.0 - numOwnConsumptionPercentage.Value) * numReimbursementPerYear.Value;
			}
		}

		public override void PostInitialize()
		{
			base.PostInitialize();
			CreateControls();
		}

		/// <summary>
		/// Writes the user's choice back to the tool checked state, the same state UpdateDialogData
		/// reads on load.
		/// </summary>
		private void chkShowSolarWidget_CheckedChanged(object sender, EventArgs e)
		{
			if (chkShowSolarWidget.Checked)
			{
				Application.MDIParent.SetToolCheckedState(SolarPlants.SolarWidgetEntryKey, true);
				SolarPlants.ShowSolarWidget(Application.ActiveDocument);
			}
			else
			{
				Application.MDIParent.SetToolCheckedState(SolarPlants.SolarWidgetEntryKey, false);
				SolarPlants.HideSolarWidget();
			}
		}

		private void InitializeComponent()
		{
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(SolarResultPropertiesPage));
			grpPlant = new GroupBox();
			numNumberOfModules = new NumericEditor();
			numModuleArea = new NumericEditor();
			lblNumberOfModules = new Label();
			lblModuleArea = new Label();
			grpPower = new GroupBox();
			numEnergyPerYear = new NumericEditor();
			numEnergyPerSquareMeter = new NumericEditor();
			numPeakPowerPerSquareMeter = new NumericEditor();
			numSumPeakPower = new NumericEditor();
			lblEnergyPerYear = new Label();
			lblEnergyPerSquareMeter = new Label();
			lblPeakPowerPerSquareMeter = new Label();
			lblSumPeakPower = new Label();
			grpYield = new GroupBox();
			numReimbursementAverage = new NumericEditor();
			numReimbursementPerSquareMeter = new NumericEditor();
			numReimbursementPerYear = new NumericEditor();
			lblReimbursementAverage = new Label();
			lblReimbursementPerSquareMeter = new Label();
			lblReimbursementPerYear = new Label();
			grpSelfConsumption = new GroupBox();
			label1 = new Label();
			numReimbursement = new NumericEditor();
			numSavedPriceOfPower = new NumericEditor();
			lblSavedPriceOfPower = new Label();
			lblReimbursement = new Label();
			lblActualPriceOfPower = new Label();
			numActualPriceOfPower = new NumericEditor();
			numOwnConsumptionPercentage = new NumericEditor();
			grpWidget = new GroupBox();
			chkShowSolarWidget = new CheckBox();
			grpPlant.SuspendLayout();
			((ISupportInitialize)numNumberOfModules).BeginInit();
			((ISupportInitialize)numModuleArea).BeginInit();
			grpPower.SuspendLayout();
			((ISupportInitialize)numEnergyPerYear).BeginInit();
			((ISupportInitialize)numEnergyPerSquareMeter).BeginInit();
			((ISupportInitialize)numPeakPowerPerSquareMeter).BeginInit();
			((ISupportInitialize)numSumPeakPower).BeginInit();
			grpYield.SuspendLayout();
			((ISupportInitialize)numReimbursementAverage).BeginInit();
			((ISupportInitialize)numReimbursementPerSquareMeter).BeginInit();
			((ISupportInitialize)numReimbursementPerYear).BeginInit();
			grpSelfConsumption.SuspendLayout();
			((ISupportInitialize)numReimbursement).BeginInit();
			((ISupportInitialize)numSavedPriceOfPower).BeginInit();
			((ISupportInitialize)numActualPriceOfPower).BeginInit();
			((ISupportInitialize)numOwnConsumptionPercentage).BeginInit();
			grpWidget.SuspendLayout();
			((ISupportInitialize)this).BeginInit();
			SuspendLayout();
			grpPlant.Controls.Add(numNumberOfModules);
			grpPlant.Controls.Add(numModuleArea);
			grpPlant.Controls.Add(lblNumberOfModules);
			grpPlant.Controls.Add(lblModuleArea);
			componentResourceManager.ApplyResources(grpPlant, "grpPlant");
			grpPlant.Name = "grpPlant";
			grpPlant.TabStop = false;
			numNumberOfModules.BackColor = Color.Transparent;
			numNumberOfModules.Editable = false;
			componentResourceManager.ApplyResources(numNumberOfModules, "numNumberOfModules");
			numNumberOfModules.MaxValue = 100000.0;
			numNumberOfModules.Name = "numNumberOfModules";
			numModuleArea.BackColor = Color.Transparent;
			numModuleArea.Editable = false;
			componentResourceManager.ApplyResources(numModuleArea, "numModuleArea");
			numModuleArea.MaxValue = 1000000.0;
			numModuleArea.Name = "numModuleArea";
			numModuleArea.ValueType = NumericValueType.Area;
			componentResourceManager.ApplyResources(lblNumberOfModules, "lblNumberOfModules");
			lblNumberOfModules.Name = "lblNumberOfModules";
			componentResourceManager.ApplyResources(lblModuleArea, "lblModuleArea");
			lblModuleArea.Name = "lblModuleArea";
			grpPower.Controls.Add(numEnergyPerYear);
			grpPower.Controls.Add(numEnergyPerSquareMeter);
			grpPower.Controls.Add(numPeakPowerPerSquareMeter);
			grpPower.Controls.Add(numSumPeakPower);
			grpPower.Controls.Add(lblEnergyPerYear);
			grpPower.Controls.Add(lblEnergyPerSquareMeter);
			grpPower.Controls.Add(lblPeakPowerPerSquareMeter);
			grpPower.Controls.Add(lblSumPeakPower);
			componentResourceManager.ApplyResources(grpPower, "grpPower");
			grpPower.Name = "grpPower";
			grpPower.TabStop = false;
			numEnergyPerYear.BackColor = Color.Transparent;
			numEnergyPerYear.Editable = false;
			componentResourceManager.ApplyResources(numEnergyPerYear, "numEnergyPerYear");
			numEnergyPerYear.MaxValue = 10000000000.0;
			numEnergyPerYear.Name = "numEnergyPerYear";
			numEnergyPerYear.ValueType = NumericValueType.Energy;
			numEnergyPerSquareMeter.BackColor = Color.Transparent;
			numEnergyPerSquareMeter.Editable = false;
			componentResourceManager.ApplyResources(numEnergyPerSquareMeter, "numEnergyPerSquareMeter");
			numEnergyPerSquareMeter.MaxValue = 1000000.0;
			numEnergyPerSquareMeter.Name = "numEnergyPerSquareMeter";
			numEnergyPerSquareMeter.ValueType = NumericValueType.Energy;
			numPeakPowerPerSquareMeter.BackColor = Color.Transparent;
			numPeakPowerPerSquareMeter.Editable = false;
			componentResourceManager.ApplyResources(numPeakPowerPerSquareMeter, "numPeakPowerPerSquareMeter");
			numPeakPowerPerSquareMeter.MaxValue = 10000.0;
			numPeakPowerPerSquareMeter.Name = "numPeakPowerPerSquareMeter";
			numPeakPowerPerSquareMeter.ValueType = NumericValueType.Power;
			numSumPeakPower.BackColor = Color.Transparent;
			numSumPeakPower.Editable = false;
			componentResourceManager.ApplyResources(numSumPeakPower, "numSumPeakPower");
			numSumPeakPower.MaxValue = 1000000000.0;
			numSumPeakPower.Name = "numSumPeakPower";
			numSumPeakPower.ValueType = NumericValueType.Power;
			componentResourceManager.ApplyResources(lblEnergyPerYear, "lblEnergyPerYear");
			lblEnergyPerYear.Name = "lblEnergyPerYear";
			componentResourceManager.ApplyResources(lblEnergyPerSquareMeter, "lblEnergyPerSquareMeter");
			lblEnergyPerSquareMeter.Name = "lblEnergyPerSquareMeter";
			componentResourceManager.ApplyResources(lblPeakPowerPerSquareMeter, "lblPeakPowerPerSquareMeter");
			lblPeakPowerPerSquareMeter.Name = "lblPeakPowerPerSquareMeter";
			componentResourceManager.ApplyResources(lblSumPeakPower, "lblSumPeakPower");
			lblSumPeakPower.Name = "lblSumPeakPower";
			grpYield.Controls.Add(numReimbursementAverage);
			grpYield.Controls.Add(numReimbursementPerSquareMeter);
			grpYield.Controls.Add(numReimbursementPerYear);
			grpYield.Controls.Add(lblReimbursementAverage);
			grpYield.Controls.Add(lblReimbursementPerSquareMeter);
			grpYield.Controls.Add(lblReimbursementPerYear);
			componentResourceManager.ApplyResources(grpYield, "grpYield");
			grpYield.Name = "grpYield";
			grpYield.TabStop = false;
			numReimbursementAverage.BackColor = Color.Transparent;
			numReimbursementAverage.Editable = false;
			componentResourceManager.ApplyResources(numReimbursementAverage, "numReimbursementAverage");
			numReimbursementAverage.Name = "numReimbursementAverage";
			numReimbursementAverage.ValueType = NumericValueType.Currency;
			numReimbursementPerSquareMeter.BackColor = Color.Transparent;
			numReimbursementPerSquareMeter.Editable = false;
			componentResourceManager.ApplyResources(numReimbursementPerSquareMeter, "numReimbursementPerSquareMeter");
			numReimbursementPerSquareMeter.MaxValue = 100000.0;
			numReimbursementPerSquareMeter.Name = "numReimbursementPerSquareMeter";
			numReimbursementPerSquareMeter.ValueType = NumericValueType.Currency;
			numReimbursementPerYear.BackColor = Color.Transparent;
			numReimbursementPerYear.Editable = false;
			componentResourceManager.ApplyResources(numReimbursementPerYear, "numReimbursementPerYear");
			numReimbursementPerYear.MaxValue = 10000000.0;
			numReimbursementPerYear.Name = "numReimbursementPerYear";
			numReimbursementPerYear.ValueType = NumericValueType.Currency;
			componentResourceManager.ApplyResources(lblReimbursementAverage, "lblReimbursementAverage");
			lblReimbursementAverage.Name = "lblReimbursementAverage";
			componentResourceManager.ApplyResources(lblReimbursementPerSquareMeter, "lblReimbursementPerSquareMeter");
			lblReimbursementPerSquareMeter.Name = "lblReimbursementPerSquareMeter";
			componentResourceManager.ApplyResources(lblReimbursementPerYear, "lblReimbursementPerYear");
			lblReimbursementPerYear.Name = "lblReimbursementPerYear";
			grpSelfConsumption.Controls.Add(label1);
			grpSelfConsumption.Controls.Add(numReimbursement);
			grpSelfConsumption.Controls.Add(numSavedPriceOfPower);
			grpSelfConsumption.Controls.Add(lblSavedPriceOfPower);
			grpSelfConsumption.Controls.Add(lblReimbursement);
			grpSelfConsumption.Controls.Add(lblActualPriceOfPower);
			grpSelfConsumption.Controls.Add(numActualPriceOfPower);
			grpSelfConsumption.Controls.Add(numOwnConsumptionPercentage);
			componentResourceManager.ApplyResources(grpSelfConsumption, "grpSelfConsumption");
			grpSelfConsumption.Name = "grpSelfConsumption";
			grpSelfConsumption.TabStop = false;
			componentResourceManager.ApplyResources(label1, "label1");
			label1.Name = "label1";
			numReimbursement.BackColor = Color.Transparent;
			numReimbursement.Editable = false;
			componentResourceManager.ApplyResources(numReimbursement, "numReimbursement");
			numReimbursement.MaxValue = 1000000.0;
			numReimbursement.Name = "numReimbursement";
			numReimbursement.Value = 0.0;
			numReimbursement.ValueType = NumericValueType.Currency;
			numSavedPriceOfPower.BackColor = Color.Transparent;
			numSavedPriceOfPower.Editable = false;
			componentResourceManager.ApplyResources(numSavedPriceOfPower, "numSavedPriceOfPower");
			numSavedPriceOfPower.MaxValue = 1000000.0;
			numSavedPriceOfPower.Name = "numSavedPriceOfPower";
			numSavedPriceOfPower.Value = 0.0;
			numSavedPriceOfPower.ValueType = NumericValueType.Currency;
			componentResourceManager.ApplyResources(lblSavedPriceOfPower, "lblSavedPriceOfPower");
			lblSavedPriceOfPower.Name = "lblSavedPriceOfPower";
			componentResourceManager.ApplyResources(lblReimbursement, "lblReimbursement");
			lblReimbursement.Name = "lblReimbursement";
			componentResourceManager.ApplyResources(lblActualPriceOfPower, "lblActualPriceOfPower");
			lblActualPriceOfPower.Name = "lblActualPriceOfPower";
			numActualPriceOfPower.BackColor = Color.Transparent;
			numActualPriceOfPower.DecimalPlaces = 4;
			componentResourceManager.ApplyResources(numActualPriceOfPower, "numActualPriceOfPower");
			numActualPriceOfPower.MaxValue = 1.0;
			numActualPriceOfPower.Name = "numActualPriceOfPower";
			numActualPriceOfPower.Value = 0.2599;
			numActualPriceOfPower.ValueType = NumericValueType.Currency;
			numOwnConsumptionPercentage.BackColor = Color.Transparent;
			componentResourceManager.ApplyResources(numOwnConsumptionPercentage, "numOwnConsumptionPercentage");
			numOwnConsumptionPercentage.MaxValue = 1.0;
			numOwnConsumptionPercentage.Name = "numOwnConsumptionPercentage";
			numOwnConsumptionPercentage.Value = 0.3;
			numOwnConsumptionPercentage.ValueType = NumericValueType.Real;
			grpWidget.Controls.Add(chkShowSolarWidget);
			componentResourceManager.ApplyResources(grpWidget, "grpWidget");
			grpWidget.Name = "grpWidget";
			grpWidget.TabStop = false;
			componentResourceManager.ApplyResources(chkShowSolarWidget, "chkShowSolarWidget");
			chkShowSolarWidget.Name = "chkShowSolarWidget";
			chkShowSolarWidget.UseVisualStyleBackColor = true;
			chkShowSolarWidget.CheckedChanged += chkShowSolarWidget_CheckedChanged;
			Controls.Add(grpWidget);
			Controls.Add(grpSelfConsumption);
			Controls.Add(grpYield);
			Controls.Add(grpPower);
			Controls.Add(grpPlant);
			Name = "SolarResultPropertiesPage";
			componentResourceManager.ApplyResources(this, "$this");
			grpPlant.ResumeLayout(false);
			grpPlant.PerformLayout();
			((ISupportInitialize)numNumberOfModules).EndInit();
			((ISupportInitialize)numModuleArea).EndInit();
			grpPower.ResumeLayout(false);
			grpPower.PerformLayout();
			((ISupportInitialize)numEnergyPerYear).EndInit();
			((ISupportInitialize)numEnergyPerSquareMeter).EndInit();
			((ISupportInitialize)numPeakPowerPerSquareMeter).EndInit();
			((ISupportInitialize)numSumPeakPower).EndInit();
			grpYield.ResumeLayout(false);
			grpYield.PerformLayout();
			((ISupportInitialize)numReimbursementAverage).EndInit();
			((ISupportInitialize)numReimbursementPerSquareMeter).EndInit();
			((ISupportInitialize)numReimbursementPerYear).EndInit();
			grpSelfConsumption.ResumeLayout(false);
			grpSelfConsumption.PerformLayout();
			((ISupportInitialize)numReimbursement).EndInit();
			((ISupportInitialize)numSavedPriceOfPower).EndInit();
			((ISupportInitialize)numActualPriceOfPower).EndInit();
			((ISupportInitialize)numOwnConsumptionPercentage).EndInit();
			grpWidget.ResumeLayout(false);
			grpWidget.PerformLayout();
			((ISupportInitialize)this).EndInit();
			ResumeLayout(false);
		}
	}
}
