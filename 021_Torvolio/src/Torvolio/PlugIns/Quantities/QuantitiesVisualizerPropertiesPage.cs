/*
 * Dialog page that edits a QuantitiesVisualizerProperties object. It has a checkbox for automatic
 * element adjustment, a group for area dissection with the formula text style, and a group for
 * volume dissection with two thresholds. OnInitDialogPage hands the text style to the selector.
 * UpdateDialogData moves the other values between controls and data in either direction.
 * SetEnabled greys out controls whose governing checkbox is cleared.
 */
using System;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo.Configuration;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Quantities
{
	public class QuantitiesVisualizerPropertiesPage : QuantitiesDialogPage
	{
		private CheckBox chkAutoAdjustElements;

		private GroupBox grpAreaDissection;

		private CheckBox chkShowDissectedAreas;

		private TextDataSelector textDataSelector;

		private CheckBox chkShowAreaFormula;

		private GroupBox grpVolumeDissection;

		private CheckBox chkShowDissectedVolumes;

		private NumericEditor numDissectionThreshold;

		private Label lblDissectionThreshold;

		private Label lblOutputThreshold;

		private NumericEditor numOutputThreshold;

		private readonly Container components;

		public QuantitiesVisualizerPropertiesPage()
		{
			this.InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// When the data is not a QuantitiesVisualizerProperties, it returns without calling the
		/// base initialization. The selector receives the data's own TextData object, and
		/// UpdateDialogData never copies the formula text.
		/// </summary>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			QuantitiesVisualizerProperties quantitiesVisualizerProperties = base.Data as QuantitiesVisualizerProperties;
			if (quantitiesVisualizerProperties == null)
			{
				return;
			}
			this.textDataSelector.TextData = quantitiesVisualizerProperties.AreaFormulaTextData;
			base.OnInitDialogPage(sender, e);
		}

		/// <summary>
		/// True copies the controls into the data and returns Saved; false loads the controls from
		/// the data and returns Refreshed. Setting Checked raises CheckedChanged, which is wired to
		/// OnNonVisualParamChanged. The updatingDialogData flag makes any nested call return
		/// NoChanges until the copy finishes.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (this.updatingDialogData)
			{
				return UpdateDialogDataResult.NoChanges;
			}
			QuantitiesVisualizerProperties quantitiesVisualizerProperties = base.Data as QuantitiesVisualizerProperties;
			if (quantitiesVisualizerProperties == null)
			{
				return UpdateDialogDataResult.Undefined;
			}
			this.updatingDialogData = true;
			UpdateDialogDataResult result;
			if (updateDialogData)
			{
				quantitiesVisualizerProperties.AutoAdjustElements = this.chkAutoAdjustElements.Checked;
				quantitiesVisualizerProperties.ShowDissectedAreas = this.chkShowDissectedAreas.Checked;
				quantitiesVisualizerProperties.ShowAreaFormula = this.chkShowAreaFormula.Checked;
				quantitiesVisualizerProperties.ShowDissectedVolumes = this.chkShowDissectedVolumes.Checked;
				quantitiesVisualizerProperties.VolumeDissectionThreshold = this.numDissectionThreshold.Value;
				quantitiesVisualizerProperties.VolumeOutputThreshold = this.numOutputThreshold.Value;
				result = UpdateDialogDataResult.Saved;
			}
			else
			{
				this.chkAutoAdjustElements.Checked = quantitiesVisualizerProperties.AutoAdjustElements;
				this.chkShowDissectedAreas.Checked = quantitiesVisualizerProperties.ShowDissectedAreas;
				this.chkShowAreaFormula.Checked = quantitiesVisualizerProperties.ShowAreaFormula;
				this.chkShowDissectedVolumes.Checked = quantitiesVisualizerProperties.ShowDissectedVolumes;
				this.numDissectionThreshold.Value = quantitiesVisualizerProperties.VolumeDissectionThreshold;
				this.numOutputThreshold.Value = quantitiesVisualizerProperties.VolumeOutputThreshold;
				result = UpdateDialogDataResult.Refreshed;
			}
			// Runs in both directions, so enabling matches the checkboxes just read or set.
			this.SetEnabled(quantitiesVisualizerProperties);
			this.updatingDialogData = false;
			return result;
		}

		/// <summary>
		/// Enabling follows the checkbox states, not the data. The formula text selector also requires
		/// dissected areas to be checked.
		/// </summary>
		private void SetEnabled(QuantitiesVisualizerProperties data)
		{
			if (data == null)
			{
				return;
			}
			this.chkShowAreaFormula.Enabled = this.chkShowDissectedAreas.Checked;
			this.textDataSelector.Enabled = this.chkShowDissectedAreas.Checked && this.chkShowAreaFormula.Checked;
			this.lblDissectionThreshold.Enabled = this.chkShowDissectedVolumes.Checked;
			this.numDissectionThreshold.Enabled = this.chkShowDissectedVolumes.Checked;
			this.lblOutputThreshold.Enabled = this.chkShowDissectedVolumes.Checked;
			this.numOutputThreshold.Enabled = this.chkShowDissectedVolumes.Checked;
		}

		/// <summary>
		/// The initial Value of 1.0 in both numeric editors is replaced when the page refreshes
		/// from the data. Only the three dissection checkboxes are wired to OnNonVisualParamChanged
		/// here; the numeric editors and the text selector get no handler in this method.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(QuantitiesVisualizerPropertiesPage));
			this.chkAutoAdjustElements = new CheckBox();
			this.grpAreaDissection = new GroupBox();
			this.textDataSelector = new TextDataSelector();
			this.chkShowAreaFormula = new CheckBox();
			this.chkShowDissectedAreas = new CheckBox();
			this.grpVolumeDissection = new GroupBox();
			this.lblOutputThreshold = new Label();
			this.numOutputThreshold = new NumericEditor();
			this.lblDissectionThreshold = new Label();
			this.numDissectionThreshold = new NumericEditor();
			this.chkShowDissectedVolumes = new CheckBox();
			this.grpAreaDissection.SuspendLayout();
			this.grpVolumeDissection.SuspendLayout();
			((ISupportInitialize)this.numOutputThreshold).BeginInit();
			((ISupportInitialize)this.numDissectionThreshold).BeginInit();
			((ISupportInitialize)this).BeginInit();
			base.SuspendLayout();
			componentResourceManager.ApplyResources(this.chkAutoAdjustElements, "chkAutoAdjustElements");
			this.chkAutoAdjustElements.Name = "chkAutoAdjustElements";
			this.chkAutoAdjustElements.UseVisualStyleBackColor = true;
			this.grpAreaDissection.Controls.Add(this.textDataSelector);
			this.grpAreaDissection.Controls.Add(this.chkShowAreaFormula);
			this.grpAreaDissection.Controls.Add(this.chkShowDissectedAreas);
			componentResourceManager.ApplyResources(this.grpAreaDissection, "grpAreaDissection");
			this.grpAreaDissection.Name = "grpAreaDissection";
			this.grpAreaDissection.TabStop = false;
			componentResourceManager.ApplyResources(this.textDataSelector, "textDataSelector");
			this.textDataSelector.Name = "textDataSelector";
			this.textDataSelector.TextPositionControlsEnabled = true;
			componentResourceManager.ApplyResources(this.chkShowAreaFormula, "chkShowAreaFormula");
			this.chkShowAreaFormula.Name = "chkShowAreaFormula";
			this.chkShowAreaFormula.UseVisualStyleBackColor = true;
			this.chkShowAreaFormula.CheckedChanged += new EventHandler(this.OnNonVisualParamChanged);
			componentResourceManager.ApplyResources(this.chkShowDissectedAreas, "chkShowDissectedAreas");
			this.chkShowDissectedAreas.Name = "chkShowDissectedAreas";
			this.chkShowDissectedAreas.UseVisualStyleBackColor = true;
			this.chkShowDissectedAreas.CheckedChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.grpVolumeDissection.Controls.Add(this.lblOutputThreshold);
			this.grpVolumeDissection.Controls.Add(this.numOutputThreshold);
			this.grpVolumeDissection.Controls.Add(this.lblDissectionThreshold);
			this.grpVolumeDissection.Controls.Add(this.numDissectionThreshold);
			this.grpVolumeDissection.Controls.Add(this.chkShowDissectedVolumes);
			componentResourceManager.ApplyResources(this.grpVolumeDissection, "grpVolumeDissection");
			this.grpVolumeDissection.Name = "grpVolumeDissection";
			this.grpVolumeDissection.TabStop = false;
			componentResourceManager.ApplyResources(this.lblOutputThreshold, "lblOutputThreshold");
			this.lblOutputThreshold.Name = "lblOutputThreshold";
			this.numOutputThreshold.BackColor = Color.Transparent;
			this.numOutputThreshold.DecimalPlaces = 6;
			componentResourceManager.ApplyResources(this.numOutputThreshold, "numOutputThreshold");
			this.numOutputThreshold.Name = "numOutputThreshold";
			this.numOutputThreshold.Value = 1.0;
			this.numOutputThreshold.ValueType = NumericValueType.Volume;
			componentResourceManager.ApplyResources(this.lblDissectionThreshold, "lblDissectionThreshold");
			this.lblDissectionThreshold.Name = "lblDissectionThreshold";
			this.numDissectionThreshold.BackColor = Color.Transparent;
			this.numDissectionThreshold.DecimalPlaces = 6;
			componentResourceManager.ApplyResources(this.numDissectionThreshold, "numDissectionThreshold");
			this.numDissectionThreshold.Name = "numDissectionThreshold";
			this.numDissectionThreshold.Value = 1.0;
			this.numDissectionThreshold.ValueType = NumericValueType.Volume;
			componentResourceManager.ApplyResources(this.chkShowDissectedVolumes, "chkShowDissectedVolumes");
			this.chkShowDissectedVolumes.Name = "chkShowDissectedVolumes";
			this.chkShowDissectedVolumes.UseVisualStyleBackColor = true;
			this.chkShowDissectedVolumes.CheckedChanged += new EventHandler(this.OnNonVisualParamChanged);
			base.Controls.Add(this.grpVolumeDissection);
			base.Controls.Add(this.grpAreaDissection);
			base.Controls.Add(this.chkAutoAdjustElements);
			base.Name = "QuantitiesVisualizerPropertiesPage";
			componentResourceManager.ApplyResources(this, "$this");
			this.grpAreaDissection.ResumeLayout(false);
			this.grpAreaDissection.PerformLayout();
			this.grpVolumeDissection.ResumeLayout(false);
			this.grpVolumeDissection.PerformLayout();
			((ISupportInitialize)this.numOutputThreshold).EndInit();
			((ISupportInitialize)this.numDissectionThreshold).EndInit();
			((ISupportInitialize)this).EndInit();
			base.ResumeLayout(false);
			base.PerformLayout();
		}
	}
}
