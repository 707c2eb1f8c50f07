/*
 * Shows the results for one plant section at a time, picked from a drop-down. When the page opens,
 * OnInitDialogPage adds one entry per section to the drop-down and selects the first.
 * UpdateDialogData then copies the chosen section's values into the read-only editors. Changing
 * the selection raises PageChanged on the data object. The updatingDialogData flag is shared by
 * these methods so that their own changes to the controls do not set off further updates.
 */
namespace Torvolio.PlugIns.SolarPlants
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Controls;
	using Torvolio.PrilaZo;
	using Torvolio.CyMath;
	using Torvolio.PlugIns.SolarPlants.Resources;

	/// <summary>
	/// Dialog-Page that displays the Solar Results for the selected Plant or PlantSection.
	/// </summary>
	public class SolarResultPlantPage : CyUserDialogPage
	{
		#region != Construction

		/// <summary>
		/// Standard Construction
		/// </summary>
		public SolarResultPlantPage() : this(false)
		{
		}

		/// <summary>
		/// Construction that allows to preinitialize the Page.
		/// </summary>
		/// <param name="preInitialize"></param>
		public SolarResultPlantPage(bool preInitialize)
		{
			// In pre-initialized mode only the page size and caption are read from resources; the
			// controls are not created until PostInitialize runs.
			if (preInitialize)
			{
				this.preInitialized = true;
				var resMan = new System.Resources.ResourceManager(typeof(SolarResultPlantPage));
				try
				{
					this.preInitSize = (Size)resMan.GetObject("$this.Size");
					this.preInitText = resMan.GetString("$this.Text");
				}
				catch (Exception)
				{
					throw;
				}
			}
			else
			{
				// Otherwise the controls are built and the selection handler is attached at once.
				this.InitializeInternals();
			}
		}

		/// <summary>
		/// Called when Page is disposed.
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion

		#region != DialogPage Interface

		/// <summary>
		/// Called before Dialog is shown.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			SolarResultProperties resultProps = this.Data as SolarResultProperties;
			if (resultProps == null)
			{
				return;
			}

			// The flag stays set while the list is filled, so selecting index 0 below is ignored
			// by the selection handler, and UpdateDialogData returns NoSuccess in the meantime.
			this.updatingDialogData = true;
			try
			{
				for (int i = 0; i < resultProps.PlantSections.Count; i++)
				{
					// Entries are numbered from 1, so the third of five sections is formatted with
					// the arguments 3 and 5.
					this.cboPlantSection.Items.Add(
						String.Format(Torvolio.PlugIns.SolarPlants.Resources.Strings.strPlantSectionFormat,
						i + 1, resultProps.PlantSections.Count));
				}
				if (this.cboPlantSection.Items.Count > 0)
				{
					this.cboPlantSection.SelectedIndex = 0;
				}
			}
			finally
			{
				this.updatingDialogData = false;
			}

			base.OnInitDialogPage(sender, e);
		}

		/// <summary>
		/// Called when dialog-data should be updated.
		/// </summary>
		/// <param name="updateDialogData"></param>
		/// <returns></returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (this.updatingDialogData)
			{
				// prevent endless recursion...
				return UpdateDialogDataResult.NoSuccess;
			}

			SolarResultProperties resultProps = this.Data as SolarResultProperties;
			if (resultProps == null)
			{
				return UpdateDialogDataResult.Error;
			}

			UpdateDialogDataResult result = UpdateDialogDataResult.Success;
			this.updatingDialogData = true;
			try
			{
				// When the flag is true, nothing is read back and NoChange is returned, because
				// every editor is set to Editable false.
				if (updateDialogData)
				{
					result = UpdateDialogDataResult.NoChange;
				}
				else
				{
					PlantSection plantSection = null;
					// An index of -1, or one past the end of the section list, selects no section.
					// The editors then keep their previous values, but the result is still
					// Updated.
					if ((this.cboPlantSection.SelectedIndex >= 0) &&
						(this.cboPlantSection.SelectedIndex < resultProps.PlantSections.Count))
					{
						plantSection = resultProps.PlantSections[this.cboPlantSection.SelectedIndex];
					}

					if (plantSection != null)
					{
						this.numSlope.Value = plantSection.Slope;
						this.numAzimuth.Value = plantSection.Azimuth;
						this.numEffectivity.Value = plantSection.Effectivity;
						this.numSystemLosses.Value = plantSection.SystemLosses;
						this.numEffectiveYield.Value = plantSection.EffectiveYield;
						this.numWidth.Value = plantSection.Width;
						this.numHeight.Value = plantSection.Height;
						// Area and section power are computed here rather than stored. For
						// example, a 1.7 by 1.0 module gives an area of 1.7, and 300 W times 20
						// modules gives 6000 W.
						this.numArea.Value = plantSection.Width * plantSection.Height;
						this.numPeakPower.Value = plantSection.PeakPower;
						this.numNumberOfModules.Value = plantSection.NumberOfModules;
						this.numSectionPower.Value = plantSection.PeakPower * plantSection.NumberOfModules;
					}
					result = UpdateDialogDataResult.Updated;
				}
			}
			catch (Exception ex)
			{
				// If an exception is thrown while the editors are being filled, it is logged and
				// the method returns Success, since Updated is only set after all the editors are
				// filled.
				Logging.Log(this, ex);
			}
			finally
			{
				// The flag is cleared in finally, so a failure cannot leave the page stuck with
				// every later update refused.
				this.updatingDialogData = false;
			}
			return result;
		}

		#endregion

		#region - Internals

		/// <summary>
		/// Initializes internals.
		/// </summary>
		private void InitializeInternals()
		{
			this.InitializeComponent();
			// The handler is attached only after InitializeComponent, because the drop-down does
			// not exist before that.
			this.cboPlantSection.SelectedIndexChanged +=
				new EventHandler(cboPlantSection_SelectedIndexChanged);
		}

		/// <summary>
		/// Event-Handler
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void cboPlantSection_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Changes made during the guarded fill are skipped, and so is a cleared selection
			// (index -1).
			if (this.updatingDialogData || (this.cboPlantSection.SelectedIndex < 0))
			{
				return;
			}

			SolarResultProperties resultProps = this.Data as SolarResultProperties;
			if (resultProps == null)
			{
				return;
			}

			((CyDialogData)resultProps).InvokeEvent(DialogDataEventType.PageChanged, null, EventArgs.Empty);
		}

		#endregion

		#region - PostInitialize

		/// <summary>
		/// Used to initialize the Page after it has been pre-initialized.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();

			// This completes the deferred setup. On a page that was built without
			// pre-initialization, it would create the controls a second time and attach the
			// handler twice.
			this.InitializeInternals();
		}

		#endregion

		#region - Designer

		/// <summary>
		/// These controls are created and laid out by InitializeComponent. All the numeric editors
		/// are display-only.
		/// </summary>
		private GroupBox grpPlantSection;
		private IContainer components;
		private Label lblHeight;
		private Label lblArea;
		private Label lblWidth;
		private NumericEditor numHeight;
		private NumericEditor numArea;
		private NumericEditor numWidth;
		private GroupBox grpEffectiveYield;
		private Label lblEffectiveYield;
		private NumericEditor numEffectiveYield;
		private Label lblPeakPower;
		private NumericEditor numPeakPower;
		private Label lblYieldUnit;
		private ComboBox cboPlantSection;
		private Label lblPlantSection;
		private Label lblSlope;
		private NumericEditor numSystemLosses;
		private NumericEditor numEffectivity;
		private NumericEditor numAzimuth;
		private NumericEditor numSlope;
		private Label lblAzimuth;
		private Label lblEffectivity;
		private Label lblSystemLosses;
		private Label lblNumberOfModules;
		private NumericEditor numNumberOfModules;
		private Label lblSectionPower;
		private NumericEditor numSectionPower;

		/// <summary>
		/// Creates and lays out the controls of the page.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(SolarResultPlantPage));
			this.grpPlantSection = new GroupBox();
			this.lblSectionPower = new Label();
			this.numSectionPower = new NumericEditor();
			this.lblNumberOfModules = new Label();
			this.numNumberOfModules = new NumericEditor();
			this.lblPeakPower = new Label();
			this.numPeakPower = new NumericEditor();
			this.numHeight = new NumericEditor();
			this.numWidth = new NumericEditor();
			this.numArea = new NumericEditor();
			this.lblHeight = new Label();
			this.lblArea = new Label();
			this.lblWidth = new Label();
			this.grpEffectiveYield = new GroupBox();
			this.lblSystemLosses = new Label();
			this.lblEffectivity = new Label();
			this.lblAzimuth = new Label();
			this.lblSlope = new Label();
			this.numSystemLosses = new NumericEditor();
			this.numEffectivity = new NumericEditor();
			this.numAzimuth = new NumericEditor();
			this.numSlope = new NumericEditor();
			this.lblYieldUnit = new Label();
			this.numEffectiveYield = new NumericEditor();
			this.lblEffectiveYield = new Label();
			this.cboPlantSection = new ComboBox();
			this.lblPlantSection = new Label();
			this.grpPlantSection.SuspendLayout();
			((ISupportInitialize)(this.numSectionPower)).BeginInit();
			((ISupportInitialize)(this.numNumberOfModules)).BeginInit();
			((ISupportInitialize)(this.numPeakPower)).BeginInit();
			((ISupportInitialize)(this.numHeight)).BeginInit();
			((ISupportInitialize)(this.numWidth)).BeginInit();
			((ISupportInitialize)(this.numArea)).BeginInit();
			this.grpEffectiveYield.SuspendLayout();
			((ISupportInitialize)(this.numSystemLosses)).BeginInit();
			((ISupportInitialize)(this.numEffectivity)).BeginInit();
			((ISupportInitialize)(this.numAzimuth)).BeginInit();
			((ISupportInitialize)(this.numSlope)).BeginInit();
			((ISupportInitialize)(this.numEffectiveYield)).BeginInit();
			((ISupportInitialize)(this)).BeginInit();
			((Control)this).SuspendLayout();
			//
			// grpPlantSection
			//
			this.grpPlantSection.Controls.Add(this.lblSectionPower);
			this.grpPlantSection.Controls.Add(this.numSectionPower);
			this.grpPlantSection.Controls.Add(this.lblNumberOfModules);
			this.grpPlantSection.Controls.Add(this.numNumberOfModules);
			this.grpPlantSection.Controls.Add(this.lblPeakPower);
			this.grpPlantSection.Controls.Add(this.numPeakPower);
			this.grpPlantSection.Controls.Add(this.numHeight);
			this.grpPlantSection.Controls.Add(this.numWidth);
			this.grpPlantSection.Controls.Add(this.numArea);
			this.grpPlantSection.Controls.Add(this.lblHeight);
			this.grpPlantSection.Controls.Add(this.lblArea);
			this.grpPlantSection.Controls.Add(this.lblWidth);
			resources.ApplyResources(this.grpPlantSection, "grpPlantSection");
			this.grpPlantSection.Name = "grpPlantSection";
			this.grpPlantSection.TabStop = false;
			//
			// lblSectionPower
			//
			resources.ApplyResources(this.lblSectionPower, "lblSectionPower");
			this.lblSectionPower.Name = "lblSectionPower";
			//
			// numSectionPower
			//
			((Control)this.numSectionPower).BackColor = Color.Transparent;
			this.numSectionPower.Editable = false;
			resources.ApplyResources(this.numSectionPower, "numSectionPower");
			this.numSectionPower.MaxValue = 10000000.0;
			((Control)this.numSectionPower).Name = "numSectionPower";
			this.numSectionPower.ValueType = NumericValueType.Power;
			//
			// lblNumberOfModules
			//
			resources.ApplyResources(this.lblNumberOfModules, "lblNumberOfModules");
			this.lblNumberOfModules.Name = "lblNumberOfModules";
			//
			// numNumberOfModules
			//
			((Control)this.numNumberOfModules).BackColor = Color.Transparent;
			this.numNumberOfModules.Editable = false;
			resources.ApplyResources(this.numNumberOfModules, "numNumberOfModules");
			this.numNumberOfModules.MaxValue = 100000.0;
			((Control)this.numNumberOfModules).Name = "numNumberOfModules";
			//
			// lblPeakPower
			//
			resources.ApplyResources(this.lblPeakPower, "lblPeakPower");
			this.lblPeakPower.Name = "lblPeakPower";
			//
			// numPeakPower
			//
			((Control)this.numPeakPower).BackColor = Color.Transparent;
			this.numPeakPower.Editable = false;
			resources.ApplyResources(this.numPeakPower, "numPeakPower");
			this.numPeakPower.MaxValue = 10000.0;
			((Control)this.numPeakPower).Name = "numPeakPower";
			this.numPeakPower.ValueType = NumericValueType.Power;
			//
			// numHeight
			//
			((Control)this.numHeight).BackColor = Color.Transparent;
			this.numHeight.Editable = false;
			resources.ApplyResources(this.numHeight, "numHeight");
			((Control)this.numHeight).Name = "numHeight";
			this.numHeight.ValueType = NumericValueType.Length;
			//
			// numWidth
			//
			((Control)this.numWidth).BackColor = Color.Transparent;
			this.numWidth.Editable = false;
			resources.ApplyResources(this.numWidth, "numWidth");
			((Control)this.numWidth).Name = "numWidth";
			this.numWidth.ValueType = NumericValueType.Length;
			//
			// numArea
			//
			((Control)this.numArea).BackColor = Color.Transparent;
			this.numArea.Editable = false;
			resources.ApplyResources(this.numArea, "numArea");
			((Control)this.numArea).Name = "numArea";
			this.numArea.ValueType = NumericValueType.Area;
			//
			// lblHeight
			//
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			//
			// lblArea
			//
			resources.ApplyResources(this.lblArea, "lblArea");
			this.lblArea.Name = "lblArea";
			//
			// lblWidth
			//
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			//
			// grpEffectiveYield
			//
			this.grpEffectiveYield.Controls.Add(this.lblSystemLosses);
			this.grpEffectiveYield.Controls.Add(this.lblEffectivity);
			this.grpEffectiveYield.Controls.Add(this.lblAzimuth);
			this.grpEffectiveYield.Controls.Add(this.lblSlope);
			this.grpEffectiveYield.Controls.Add(this.numSystemLosses);
			this.grpEffectiveYield.Controls.Add(this.numEffectivity);
			this.grpEffectiveYield.Controls.Add(this.numAzimuth);
			this.grpEffectiveYield.Controls.Add(this.numSlope);
			this.grpEffectiveYield.Controls.Add(this.lblYieldUnit);
			this.grpEffectiveYield.Controls.Add(this.numEffectiveYield);
			this.grpEffectiveYield.Controls.Add(this.lblEffectiveYield);
			resources.ApplyResources(this.grpEffectiveYield, "grpEffectiveYield");
			this.grpEffectiveYield.Name = "grpEffectiveYield";
			this.grpEffectiveYield.TabStop = false;
			//
			// lblSystemLosses
			//
			resources.ApplyResources(this.lblSystemLosses, "lblSystemLosses");
			this.lblSystemLosses.Name = "lblSystemLosses";
			//
			// lblEffectivity
			//
			resources.ApplyResources(this.lblEffectivity, "lblEffectivity");
			this.lblEffectivity.Name = "lblEffectivity";
			//
			// lblAzimuth
			//
			resources.ApplyResources(this.lblAzimuth, "lblAzimuth");
			this.lblAzimuth.Name = "lblAzimuth";
			//
			// lblSlope
			//
			resources.ApplyResources(this.lblSlope, "lblSlope");
			this.lblSlope.Name = "lblSlope";
			//
			// numSystemLosses
			//
			((Control)this.numSystemLosses).BackColor = Color.Transparent;
			this.numSystemLosses.Editable = false;
			resources.ApplyResources(this.numSystemLosses, "numSystemLosses");
			((Control)this.numSystemLosses).Name = "numSystemLosses";
			this.numSystemLosses.ValueType = NumericValueType.Percent;
			//
			// numEffectivity
			//
			((Control)this.numEffectivity).BackColor = Color.Transparent;
			this.numEffectivity.Editable = false;
			resources.ApplyResources(this.numEffectivity, "numEffectivity");
			((Control)this.numEffectivity).Name = "numEffectivity";
			this.numEffectivity.ValueType = NumericValueType.Percent;
			//
			// numAzimuth
			//
			((Control)this.numAzimuth).BackColor = Color.Transparent;
			this.numAzimuth.Editable = false;
			resources.ApplyResources(this.numAzimuth, "numAzimuth");
			this.numAzimuth.MaxValue = Math.PI;
			((Control)this.numAzimuth).Name = "numAzimuth";
			this.numAzimuth.ValueType = NumericValueType.Angle;
			//
			// numSlope
			//
			((Control)this.numSlope).BackColor = Color.Transparent;
			this.numSlope.Editable = false;
			resources.ApplyResources(this.numSlope, "numSlope");
			this.numSlope.MaxValue = Math.PI / 2.0;
			this.numSlope.MinValue = -Math.PI / 2.0;
			((Control)this.numSlope).Name = "numSlope";
			this.numSlope.ValueType = NumericValueType.Angle;
			//
			// lblYieldUnit
			//
			resources.ApplyResources(this.lblYieldUnit, "lblYieldUnit");
			this.lblYieldUnit.Name = "lblYieldUnit";
			//
			// numEffectiveYield
			//
			((Control)this.numEffectiveYield).BackColor = Color.Transparent;
			this.numEffectiveYield.Editable = false;
			resources.ApplyResources(this.numEffectiveYield, "numEffectiveYield");
			this.numEffectiveYield.MaxValue = 10000000.0;
			((Control)this.numEffectiveYield).Name = "numEffectiveYield";
			this.numEffectiveYield.ValueType = NumericValueType.Energy;
			//
			// lblEffectiveYield
			//
			resources.ApplyResources(this.lblEffectiveYield, "lblEffectiveYield");
			this.lblEffectiveYield.Name = "lblEffectiveYield";
			//
			// cboPlantSection
			//
			this.cboPlantSection.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cboPlantSection.FormattingEnabled = true;
			resources.ApplyResources(this.cboPlantSection, "cboPlantSection");
			this.cboPlantSection.Name = "cboPlantSection";
			//
			// lblPlantSection
			//
			resources.ApplyResources(this.lblPlantSection, "lblPlantSection");
			this.lblPlantSection.Name = "lblPlantSection";
			//
			// SolarResultPlantPage
			//
			((Control)this).Controls.Add(this.lblPlantSection);
			((Control)this).Controls.Add(this.cboPlantSection);
			((Control)this).Controls.Add(this.grpEffectiveYield);
			((Control)this).Controls.Add(this.grpPlantSection);
			((Control)this).Name = "SolarResultPlantPage";
			resources.ApplyResources(this, "$this");
			this.grpPlantSection.ResumeLayout(false);
			this.grpPlantSection.PerformLayout();
			((ISupportInitialize)(this.numSectionPower)).EndInit();
			((ISupportInitialize)(this.numNumberOfModules)).EndInit();
			((ISupportInitialize)(this.numPeakPower)).EndInit();
			((ISupportInitialize)(this.numHeight)).EndInit();
			((ISupportInitialize)(this.numWidth)).EndInit();
			((ISupportInitialize)(this.numArea)).EndInit();
			this.grpEffectiveYield.ResumeLayout(false);
			this.grpEffectiveYield.PerformLayout();
			((ISupportInitialize)(this.numSystemLosses)).EndInit();
			((ISupportInitialize)(this.numEffectivity)).EndInit();
			((ISupportInitialize)(this.numAzimuth)).EndInit();
			((ISupportInitialize)(this.numSlope)).EndInit();
			((ISupportInitialize)(this.numEffectiveYield)).EndInit();
			((ISupportInitialize)(this)).EndInit();
			((Control)this).ResumeLayout(false);
			((Control)this).PerformLayout();
		}

		#endregion
	}
}
