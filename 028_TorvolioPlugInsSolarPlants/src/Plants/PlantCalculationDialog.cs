/*
 * Shows a cost calculation for a roof-mounted solar plant: part quantities taken from the mounting
 * result, unit prices from a parts-list object, and the parts-list total. UpdateDialog with
 * arguments stores the plant, profile-system and parts-list objects that the parameterless
 * UpdateDialog and UpdatePrices then read, so it must run first. Editing a price editor raises
 * OnPriceChanged, which writes the prices back, recalculates the parts list through
 * PartsListCreator and refreshes the sum. The updating flag stops the editor writes in
 * UpdateDialog from feeding back into UpdatePrices.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using CyUtil = Torvolio.PrilaZo;
using CyElements = Torvolio.CaltaRa.Elements;
using CyPlants = Torvolio.CaltaRa.Elements.RoofPanels;
using PdPlants = Torvolio.PlugIns.SolarPlants.Plants;
using PdPartsList = Torvolio.PlugIns.SolarPlants.PartsList;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
	#region PlantCalculationDialog

	public class PlantCalculationDialog : CyDialog
	{
		#region fields

		private CyPlants.BaseSolarPlantProperties baseProperties;
		/// <summary>
		/// True while the dialog writes to its own editors. Both update methods return at once
		/// while it is set, so setting a price editor's Value, which raises ValueChanged, does not
		/// re-enter them.
		/// </summary>
		private bool updating;
		private RoofMountingProfileSystemProperties profileProperties;
		private PdPartsList.SolarPlantPartsListProperties partsList;
		/// <summary>
		/// When true, UpdatePrices leaves the module's stored price untouched.
		/// </summary>
		private bool forSolarPlantCalculator;

		#endregion fields

		#region designer fields

		private IContainer components;
		private GroupBox grpCalculation;
		private Button btnDefault;
		private Label lblSum;
		private NumericEditor numSum;
		private NumericEditor numCrossClampsCount;
		private Label lblCrossClamps;
		private NumericEditor numCrossClampsPrice;
		private NumericEditor numMidClampsCount;
		private Label lblMidClamps;
		private NumericEditor numMidClampsPrice;
		private NumericEditor numEndClampsCount;
		private Label lblEndClamps;
		private NumericEditor numEndClampsPrice;
		private Label lblCostPerUnit;
		private NumericEditor numRoofHooksCount;
		private NumericEditor numModulesCount;
		private NumericEditor numUpperProfilesRm;
		private NumericEditor numLowerProfilesRm;
		private Label label10;
		private Label label9;
		private Label label8;
		private Label label7;
		private Label lblModuleCost;
		private NumericEditor numRoofHookPrice;
		private NumericEditor numModulePrice;
		private NumericEditor numUpperProfilePrice;
		private NumericEditor numLowerProfilePrice;

		#endregion designer fields

		#region ctor

		public PlantCalculationDialog()
		{
			this.InitializeComponent();
		}

		#endregion ctor

		#region internal methods

		internal void UpdateDialog(CyPlants.BaseSolarPlantProperties baseProperties, RoofMountingProfileSystemProperties profileProperties,
			PdPartsList.SolarPlantPartsListProperties addItems, bool forSolarPlantCalculator)
		{
			this.baseProperties = baseProperties;
			this.profileProperties = profileProperties;
			this.partsList = addItems;
			this.forSolarPlantCalculator = forSolarPlantCalculator;
			this.UpdateDialog();
		}

		internal void UpdateDialog()
		{
			if (this.updating)
			{
				return;
			}
			this.updating = true;

			// The lower profiles follow ProfileDirection and the upper profiles follow the cross
			// direction. For example, Horizontal with a Vertical cross direction gives lower =
			// TotalProfileLengthH and upper = TotalProfileLengthV, and any other cross direction
			// gives upper 0.
			if (this.profileProperties.ProfileDirection == MountingDirection.Horizontal)
			{
				this.numLowerProfilesRm.Value = this.baseProperties.MountingResult.TotalProfileLengthH;
				this.numUpperProfilesRm.Value = this.profileProperties.CrossProfileDirection == MountingDirection.Vertical ?
					this.baseProperties.MountingResult.TotalProfileLengthV : 0;
			}
			else
			{
				this.numLowerProfilesRm.Value = this.baseProperties.MountingResult.TotalProfileLengthV;
				this.numUpperProfilesRm.Value = this.profileProperties.CrossProfileDirection == MountingDirection.Horizontal ?
					this.baseProperties.MountingResult.TotalProfileLengthH : 0;
			}

			this.numModulesCount.Value = this.baseProperties.GetNumberOfModules();
			this.numRoofHooksCount.Value = this.baseProperties.MountingResult.AnchorPositions.Count;
			this.numEndClampsCount.Value = this.baseProperties.MountingResult.EndClampPositions.Count;
			this.numMidClampsCount.Value = this.baseProperties.MountingResult.MidClampPositions.Count;
			this.numCrossClampsCount.Value = this.baseProperties.MountingResult.RailClampPositions.Count;

			#region update price

			// These writes raise ValueChanged on the price editors, but UpdatePrices returns at
			// once because updating is set.
			this.numModulePrice.Value = this.partsList.ModulePrice;
			this.numRoofHookPrice.Value = this.partsList.AnchorPrice;
			this.numLowerProfilePrice.Value = this.partsList.ProfileRmPrice;
			this.numUpperProfilePrice.Value = this.partsList.UpperProfileRmPrice;
			this.numMidClampsPrice.Value = this.partsList.MidClampPrice;
			this.numEndClampsPrice.Value = this.partsList.EndClampPrice;
			this.numCrossClampsPrice.Value = this.partsList.CrossClampPrice;

			// Recalculated after the prices are loaded, so numSum shows the total for the current
			// quantities and prices.
			PartsList.PartsListCreator.UpdatePartsList(this.baseProperties, this.profileProperties, this.partsList);
			#endregion update price

			this.numSum.Value = (double)this.partsList.PartsList.Sum;
			this.updating = false;
		}

		public void UpdatePrices()
		{
			// A price change that arrives before UpdateDialog has supplied the objects is ignored.
			if (this.updating || this.profileProperties == null)
			{
				return;
			}
			this.updating = true;
			// All seven prices are copied back, not only the one that was edited.
			this.partsList.AnchorPrice = this.numRoofHookPrice.Value;
			this.partsList.CrossClampPrice = this.numCrossClampsPrice.Value;
			this.partsList.EndClampPrice = this.numEndClampsPrice.Value;
			this.partsList.MidClampPrice = this.numMidClampsPrice.Value;
			this.partsList.ModulePrice = this.numModulePrice.Value;
			this.partsList.ProfileRmPrice = this.numLowerProfilePrice.Value;
			this.partsList.UpperProfileRmPrice = this.numUpperProfilePrice.Value;
			// Outside the solar plant calculator, the module price is also written to the selected
			// module when one is set.
			if (!this.forSolarPlantCalculator)
			{
				if (this.profileProperties.SystemSettings.Module != null)
				{
					this.profileProperties.SystemSettings.Module.Price = this.numModulePrice.Value;
				}
			}

			PartsList.PartsListCreator.UpdatePartsList(this.baseProperties, this.profileProperties, this.partsList);
			this.numSum.Value = (double)this.partsList.PartsList.Sum;

			this.updating = false;
		}

		#endregion internal methods

		#region events

		/// <summary>
		/// Looks up the solar-plants configuration category for this parts list and passes it to
		/// the parts list's WriteDefaults.
		/// </summary>
		private void OnWriteDefaults(object sender, EventArgs e)
		{
			CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs();
			args.ConfigCategory = CyUtil.GlobalConfig.Categories[CyUtil.GlobalConfig.GetCategoryName
				(CyUtil.Configuration.CyConfigCategoryType.SolarPlants, this.partsList), true];
			this.partsList.WriteDefaults(args);
		}

		private void OnPriceChanged(object sender, EventArgs e)
		{
			this.UpdatePrices();
		}
		#endregion events

		#region designer

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// The seven price editors are currency-typed with a 100000 maximum and are the only ones
		/// wired to OnPriceChanged. UpdateDialog fills the quantity editors, and nothing reads them
		/// back. btnDefault is wired to OnWriteDefaults.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(PlantCalculationDialog));
			this.grpCalculation = new GroupBox();
			this.btnDefault = new Button();
			this.lblSum = new Label();
			this.numSum = new NumericEditor();
			this.numCrossClampsCount = new NumericEditor();
			this.lblCrossClamps = new Label();
			this.numCrossClampsPrice = new NumericEditor();
			this.numMidClampsCount = new NumericEditor();
			this.lblMidClamps = new Label();
			this.numMidClampsPrice = new NumericEditor();
			this.numEndClampsCount = new NumericEditor();
			this.lblEndClamps = new Label();
			this.numEndClampsPrice = new NumericEditor();
			this.lblCostPerUnit = new Label();
			this.numRoofHooksCount = new NumericEditor();
			this.numModulesCount = new NumericEditor();
			this.numUpperProfilesRm = new NumericEditor();
			this.numLowerProfilesRm = new NumericEditor();
			this.label10 = new Label();
			this.label9 = new Label();
			this.label8 = new Label();
			this.label7 = new Label();
			this.lblModuleCost = new Label();
			this.numRoofHookPrice = new NumericEditor();
			this.numModulePrice = new NumericEditor();
			this.numUpperProfilePrice = new NumericEditor();
			this.numLowerProfilePrice = new NumericEditor();
			this.grpCalculation.SuspendLayout();
			((ISupportInitialize)this.numSum).BeginInit();
			((ISupportInitialize)this.numCrossClampsCount).BeginInit();
			((ISupportInitialize)this.numCrossClampsPrice).BeginInit();
			((ISupportInitialize)this.numMidClampsCount).BeginInit();
			((ISupportInitialize)this.numMidClampsPrice).BeginInit();
			((ISupportInitialize)this.numEndClampsCount).BeginInit();
			((ISupportInitialize)this.numEndClampsPrice).BeginInit();
			((ISupportInitialize)this.numRoofHooksCount).BeginInit();
			((ISupportInitialize)this.numModulesCount).BeginInit();
			((ISupportInitialize)this.numUpperProfilesRm).BeginInit();
			((ISupportInitialize)this.numLowerProfilesRm).BeginInit();
			((ISupportInitialize)this.numRoofHookPrice).BeginInit();
			((ISupportInitialize)this.numModulePrice).BeginInit();
			((ISupportInitialize)this.numUpperProfilePrice).BeginInit();
			((ISupportInitialize)this.numLowerProfilePrice).BeginInit();
			this.SuspendLayout();
			// 
			// grpCalculation
			// 
			this.grpCalculation.Controls.Add(this.btnDefault);
			this.grpCalculation.Controls.Add(this.lblSum);
			this.grpCalculation.Controls.Add(this.numSum);
			this.grpCalculation.Controls.Add(this.numCrossClampsCount);
			this.grpCalculation.Controls.Add(this.lblCrossClamps);
			this.grpCalculation.Controls.Add(this.numCrossClampsPrice);
			this.grpCalculation.Controls.Add(this.numMidClampsCount);
			this.grpCalculation.Controls.Add(this.lblMidClamps);
			this.grpCalculation.Controls.Add(this.numMidClampsPrice);
			this.grpCalculation.Controls.Add(this.numEndClampsCount);
			this.grpCalculation.Controls.Add(this.lblEndClamps);
			this.grpCalculation.Controls.Add(this.numEndClampsPrice);
			this.grpCalculation.Controls.Add(this.lblCostPerUnit);
			this.grpCalculation.Controls.Add(this.numRoofHooksCount);
			this.grpCalculation.Controls.Add(this.numModulesCount);
			this.grpCalculation.Controls.Add(this.numUpperProfilesRm);
			this.grpCalculation.Controls.Add(this.numLowerProfilesRm);
			this.grpCalculation.Controls.Add(this.label10);
			this.grpCalculation.Controls.Add(this.label9);
			this.grpCalculation.Controls.Add(this.label8);
			this.grpCalculation.Controls.Add(this.label7);
			this.grpCalculation.Controls.Add(this.lblModuleCost);
			this.grpCalculation.Controls.Add(this.numRoofHookPrice);
			this.grpCalculation.Controls.Add(this.numModulePrice);
			this.grpCalculation.Controls.Add(this.numUpperProfilePrice);
			this.grpCalculation.Controls.Add(this.numLowerProfilePrice);
			resources.ApplyResources(this.grpCalculation, "grpCalculation");
			this.grpCalculation.Name = "grpCalculation";
			this.grpCalculation.TabStop = false;
			// 
			// btnDefault
			// 
			resources.ApplyResources(this.btnDefault, "btnDefault");
			this.btnDefault.Name = "btnDefault";
			this.btnDefault.UseVisualStyleBackColor = true;
			this.btnDefault.Click += new EventHandler(this.OnWriteDefaults);
			// 
			// lblSum
			// 
			resources.ApplyResources(this.lblSum, "lblSum");
			this.lblSum.Name = "lblSum";
			// 
			// numSum
			// 
			this.numSum.BackColor = Color.Transparent;
			resources.ApplyResources(this.numSum, "numSum");
			this.numSum.MaxValue = 100000d;
			this.numSum.Name = "numSum";
			this.numSum.ValueType = NumericValueType.Currency;
			// 
			// numCrossClampsCount
			// 
			this.numCrossClampsCount.BackColor = Color.Transparent;
			resources.ApplyResources(this.numCrossClampsCount, "numCrossClampsCount");
			this.numCrossClampsCount.Name = "numCrossClampsCount";
			// 
			// lblCrossClamps
			// 
			resources.ApplyResources(this.lblCrossClamps, "lblCrossClamps");
			this.lblCrossClamps.Name = "lblCrossClamps";
			// 
			// numCrossClampsPrice
			// 
			this.numCrossClampsPrice.BackColor = Color.Transparent;
			resources.ApplyResources(this.numCrossClampsPrice, "numCrossClampsPrice");
			this.numCrossClampsPrice.MaxValue = 100000d;
			this.numCrossClampsPrice.Name = "numCrossClampsPrice";
			this.numCrossClampsPrice.ValueType = NumericValueType.Currency;
			this.numCrossClampsPrice.ValueChanged += new EventHandler(this.OnPriceChanged);
			// 
			// numMidClampsCount
			// 
			this.numMidClampsCount.BackColor = Color.Transparent;
			resources.ApplyResources(this.numMidClampsCount, "numMidClampsCount");
			this.numMidClampsCount.Name = "numMidClampsCount";
			// 
			// lblMidClamps
			// 
			resources.ApplyResources(this.lblMidClamps, "lblMidClamps");
			this.lblMidClamps.Name = "lblMidClamps";
			// 
			// numMidClampsPrice
			// 
			this.numMidClampsPrice.BackColor = Color.Transparent;
			resources.ApplyResources(this.numMidClampsPrice, "numMidClampsPrice");
			this.numMidClampsPrice.MaxValue = 100000d;
			this.numMidClampsPrice.Name = "numMidClampsPrice";
			this.numMidClampsPrice.ValueType = NumericValueType.Currency;
			this.numMidClampsPrice.ValueChanged += new EventHandler(this.OnPriceChanged);
			// 
			// numEndClampsCount
			// 
			this.numEndClampsCount.BackColor = Color.Transparent;
			resources.ApplyResources(this.numEndClampsCount, "numEndClampsCount");
			this.numEndClampsCount.Name = "numEndClampsCount";
			// 
			// lblEndClamps
			// 
			resources.ApplyResources(this.lblEndClamps, "lblEndClamps");
			this.lblEndClamps.Name = "lblEndClamps";
			// 
			// numEndClampsPrice
			// 
			this.numEndClampsPrice.BackColor = Color.Transparent;
			resources.ApplyResources(this.numEndClampsPrice, "numEndClampsPrice");
			this.numEndClampsPrice.MaxValue = 100000d;
			this.numEndClampsPrice.Name = "numEndClampsPrice";
			this.numEndClampsPrice.ValueType = NumericValueType.Currency;
			this.numEndClampsPrice.ValueChanged += new EventHandler(this.OnPriceChanged);
			// 
			// lblCostPerUnit
			// 
			resources.ApplyResources(this.lblCostPerUnit, "lblCostPerUnit");
			this.lblCostPerUnit.Name = "lblCostPerUnit";
			// 
			// numRoofHooksCount
			// 
			this.numRoofHooksCount.BackColor = Color.Transparent;
			resources.ApplyResources(this.numRoofHooksCount, "numRoofHooksCount");
			this.numRoofHooksCount.Name = "numRoofHooksCount";
			// 
			// numModulesCount
			// 
			this.numModulesCount.BackColor = Color.Transparent;
			resources.ApplyResources(this.numModulesCount, "numModulesCount");
			this.numModulesCount.Name = "numModulesCount";
			// 
			// numUpperProfilesRm
			// 
			this.numUpperProfilesRm.BackColor = Color.Transparent;
			resources.ApplyResources(this.numUpperProfilesRm, "numUpperProfilesRm");
			this.numUpperProfilesRm.Name = "numUpperProfilesRm";
			// 
			// numLowerProfilesRm
			// 
			this.numLowerProfilesRm.BackColor = Color.Transparent;
			resources.ApplyResources(this.numLowerProfilesRm, "numLowerProfilesRm");
			this.numLowerProfilesRm.Name = "numLowerProfilesRm";
			// 
			// label10
			// 
			resources.ApplyResources(this.label10, "label10");
			this.label10.Name = "label10";
			// 
			// label9
			// 
			resources.ApplyResources(this.label9, "label9");
			this.label9.Name = "label9";
			// 
			// label8
			// 
			resources.ApplyResources(this.label8, "label8");
			this.label8.Name = "label8";
			// 
			// label7
			// 
			resources.ApplyResources(this.label7, "label7");
			this.label7.Name = "label7";
			// 
			// lblModuleCost
			// 
			resources.ApplyResources(this.lblModuleCost, "lblModuleCost");
			this.lblModuleCost.Name = "lblModuleCost";
			// 
			// numRoofHookPrice
			// 
			this.numRoofHookPrice.BackColor = Color.Transparent;
			resources.ApplyResources(this.numRoofHookPrice, "numRoofHookPrice");
			this.numRoofHookPrice.MaxValue = 100000d;
			this.numRoofHookPrice.Name = "numRoofHookPrice";
			this.numRoofHookPrice.ValueType = NumericValueType.Currency;
			this.numRoofHookPrice.ValueChanged += new EventHandler(this.OnPriceChanged);
			// 
			// numModulePrice
			// 
			this.numModulePrice.BackColor = Color.Transparent;
			resources.ApplyResources(this.numModulePrice, "numModulePrice");
			this.numModulePrice.MaxValue = 100000d;
			this.numModulePrice.Name = "numModulePrice";
			this.numModulePrice.ValueType = NumericValueType.Currency;
			this.numModulePrice.ValueChanged += new EventHandler(this.OnPriceChanged);
			// 
			// numUpperProfilePrice
			// 
			this.numUpperProfilePrice.BackColor = Color.Transparent;
			resources.ApplyResources(this.numUpperProfilePrice, "numUpperProfilePrice");
			this.numUpperProfilePrice.MaxValue = 100000d;
			this.numUpperProfilePrice.Name = "numUpperProfilePrice";
			this.numUpperProfilePrice.ValueType = NumericValueType.Currency;
			this.numUpperProfilePrice.ValueChanged += new EventHandler(this.OnPriceChanged);
			// 
			// numLowerProfilePrice
			// 
			this.numLowerProfilePrice.BackColor = Color.Transparent;
			resources.ApplyResources(this.numLowerProfilePrice, "numLowerProfilePrice");
			this.numLowerProfilePrice.MaxValue = 100000d;
			this.numLowerProfilePrice.Name = "numLowerProfilePrice";
			this.numLowerProfilePrice.ValueType = NumericValueType.Currency;
			this.numLowerProfilePrice.ValueChanged += new EventHandler(this.OnPriceChanged);
			// 
			// PlantCalculationDialog
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.grpCalculation);
			this.Name = "PlantCalculationDialog";
			this.Controls.SetChildIndex(this.grpCalculation, 0);
			this.grpCalculation.ResumeLayout(false);
			this.grpCalculation.PerformLayout();
			((ISupportInitialize)this.numSum).EndInit();
			((ISupportInitialize)this.numCrossClampsCount).EndInit();
			((ISupportInitialize)this.numCrossClampsPrice).EndInit();
			((ISupportInitialize)this.numMidClampsCount).EndInit();
			((ISupportInitialize)this.numMidClampsPrice).EndInit();
			((ISupportInitialize)this.numEndClampsCount).EndInit();
			((ISupportInitialize)this.numEndClampsPrice).EndInit();
			((ISupportInitialize)this.numRoofHooksCount).EndInit();
			((ISupportInitialize)this.numModulesCount).EndInit();
			((ISupportInitialize)this.numUpperProfilesRm).EndInit();
			((ISupportInitialize)this.numLowerProfilesRm).EndInit();
			((ISupportInitialize)this.numRoofHookPrice).EndInit();
			((ISupportInitialize)this.numModulePrice).EndInit();
			((ISupportInitialize)this.numUpperProfilePrice).EndInit();
			((ISupportInitialize)this.numLowerProfilePrice).EndInit();
			this.ResumeLayout(false);
		}

		#endregion designer
	}

	#endregion PlantCalculationDialog
}
