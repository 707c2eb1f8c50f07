/*
 * Edits how an opening's measurement is displayed, using WinForms controls tied to one
 * OpeningRepresentationProperties object. Construct loads defaults when needed, fills every
 * control from the properties, and raises the initializing flag so the change handlers wired in
 * InitializeComponent do not write anything back while it fills. After that, each user change runs
 * OnVisualDataChanged, which copies control state into the properties and then calls
 * UpdateVisibility to enable, disable and illustrate the dependent controls. Construct must run
 * before any user edit, because the handler writes straight into the stored properties object.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// Measure controls for opening properties
	/// </summary>
	public class OpeningMeasurePropertiesControl : UserControl
	{
		/// <summary>
		/// The object edited in place; it stays null until Construct assigns it, and
		/// OnVisualDataChanged writes each user change directly into it.
		/// </summary>
		private OpeningRepresentationProperties openingProps = null;
		/// <summary>
		/// True while the controls are being filled from the properties
		/// </summary>
		private bool initializing = false;

		#region Designer Stuff
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private GroupBox grpMeasurement;
		private GroupBox grpTextProps;
		private Label label1;
		private Torvolio.CyGUI.Drawing.LinePropertiesPreview flowLineStylePreview;
		private System.Windows.Forms.CheckBox chkUseDefaultText;
		private CheckBox chkUseGlobalUnits;
		private ComboBox cboMeasureUnit;
		private CheckBox chkShowUnit;
		private TextDataSelector textDataSelector;
		private CheckBox chkShowMeasurement;
		private GroupBox grpNumberRepresentation;
		private CheckBox chkRound05;
		private ComboBox cboDecimalPlaces;
		private Label lblDecimalPlaces;
		private GroupBox grpLineProps;
		private Label label2;
		private NumericEditor numeditLineLength;
		private CheckBox chkAutoLength;
		private CheckBox chkOpeningDir;
		private Panel pnlRep;
		private Label lblLineRep;
		private PictureBox pbLineRep;
		private RadioButton optInside;
		private RadioButton optHalfOverlapping;
		private RadioButton optOutside;
		private CheckBox chkSuperscript;

		public OpeningMeasurePropertiesControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		/// <summary>
		/// Fills the controls from openingProps and keeps the object for later edits;
		/// showMeasurelineRep only sets the visibility of the line position panel and the direction
		/// checkbox, not any stored value.
		/// </summary>
		internal void Construct(OpeningRepresentationProperties openingProps, bool showMeasurelineRep)
		{
			// When measuring is neither shown nor in use, the properties are first read from the
			// configured defaults for their category, so the controls start out showing those
			// defaults.
			if (!openingProps.ShowMeasure && !openingProps.MeasureInUse)
			{
				var e = new CyDialogDefaultsEventArgs();
				e.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.ConfigCategoryTypeInvalid, openingProps)];
				openingProps.ReadDefaults(e);
			}
			// Setting the controls below raises their change events; this flag makes
			// OnVisualDataChanged return early until filling ends, so half-filled controls are not
			// copied back.
			this.initializing = true;

			var unit1 = Torvolio.CyCore.Application.Settings.Unit.Units[1];
			this.openingProps = openingProps;
			if (unit1 != null)
			{
				for (int i = 0; i < unit1.Descriptions.Count; i++)
				{
					UnitDescription unit2 = unit1.Descriptions[i];
					this.cboMeasureUnit.Items.Add(unit2.LocalizedName);
				}
				// The combo entries follow the order of unit1.Descriptions, so MeasureUnit is used
				// directly as a list index; when unit1 is null the combo stays empty and nothing
				// is selected.
				this.cboMeasureUnit.SelectedIndex = (int)openingProps.MeasureUnit;
			}
			this.textDataSelector.TextData = openingProps.MeasureTextProps.TextData;
			this.flowLineStylePreview.LineProperties = openingProps.MeasureLineProps;
			this.chkShowUnit.Checked = openingProps.ShowUnit;
			this.chkUseDefaultText.Checked = openingProps.UseMeasureProps;
			this.chkUseGlobalUnits.Checked = openingProps.GlobalUnit;
			this.chkShowMeasurement.Checked = openingProps.ShowMeasure;
			// The decimal places list holds four entries, so DecimalPlaces must be 0 to 3; any
			// other value makes the SelectedIndex setter throw.
			this.cboDecimalPlaces.SelectedIndex = openingProps.DecimalPlaces;
			this.chkRound05.Checked = openingProps.RoundLastPlace05;
			this.numeditLineLength.Value = openingProps.MeasureLineLength;
			this.chkAutoLength.Checked = openingProps.AutoMeasureLineLength;
			// If MeasurelineRep matches none of the three values, no button is checked, and a
			// later edit stores the outside position because that is the fallback branch in
			// OnVisualDataChanged.
			this.optInside.Checked = openingProps.MeasurelineRep == OpeningRepresentationProperties.MeasureLineRepresentation.MeasureLineRepresentationInsideOfOpening;
			this.optHalfOverlapping.Checked = openingProps.MeasurelineRep == OpeningRepresentationProperties.MeasureLineRepresentation.MeasureLineRepresentationHalfOverlappingOpening;
			this.optOutside.Checked = openingProps.MeasurelineRep == OpeningRepresentationProperties.MeasureLineRepresentation.MeasureLineRepresentationOutsideOfOpening;
			// The checkbox shows the opposite of InverseMeasureLineDir: checked means not
			// inverted, and OnVisualDataChanged negates it back the same way.
			this.chkOpeningDir.Checked = !openingProps.InverseMeasureLineDir;
			this.chkSuperscript.Checked = openingProps.SuperscriptLastPlace;
			this.pnlRep.Visible = showMeasurelineRep;
			this.chkOpeningDir.Visible = showMeasurelineRep;
			UpdateVisibility();

			this.initializing = false;
		}
		/// <summary>
		/// Shared change handler for every editable control, so any single edit copies the whole
		/// current control state into openingProps, not just the changed value.
		/// </summary>
		private void OnVisualDataChanged(Object sender, EventArgs e)
		{
			if (this.initializing) return;
			// With measuring off, only ShowMeasure is cleared; all other properties keep their
			// current values.
			if (this.chkShowMeasurement.Checked)
			{
				openingProps.ShowMeasure = true;
				// With default text on, only UseMeasureProps is written; the unit, number and line
				// settings are copied only in the else branch.
				if (this.chkUseDefaultText.Checked) openingProps.UseMeasureProps = this.chkUseDefaultText.Checked;
				else
				{
					openingProps.UseMeasureProps = false;
					// Turning default text off also clears the nominal-dimension-only display bit,
					// leaving the other MeasureFlags bits unchanged.
					openingProps.MeasureFlags &= ~OpeningRepresentationProperties.MeasureRepresentation.MeasureRepresentationDisplayOnlyNominalDimension;
					openingProps.ShowUnit = this.chkShowUnit.Checked;
					openingProps.GlobalUnit = this.chkUseGlobalUnits.Checked;
					openingProps.DecimalPlaces = this.cboDecimalPlaces.SelectedIndex;
					openingProps.RoundLastPlace05 = this.chkRound05.Checked;
					// The combo index is stored as a byte, the same value Construct later uses as
					// the index when reading it back.
					openingProps.MeasureUnit = (byte)this.cboMeasureUnit.SelectedIndex;
					openingProps.AutoMeasureLineLength = this.chkAutoLength.Checked;
					openingProps.MeasureLineLength = this.numeditLineLength.Value;
					openingProps.SuperscriptLastPlace = this.chkSuperscript.Checked;

					if (this.optInside.Checked) openingProps.MeasurelineRep = OpeningRepresentationProperties.MeasureLineRepresentation.MeasureLineRepresentationInsideOfOpening;
					else if (this.optHalfOverlapping.Checked) openingProps.MeasurelineRep = OpeningRepresentationProperties.MeasureLineRepresentation.MeasureLineRepresentationHalfOverlappingOpening;
					else openingProps.MeasurelineRep = OpeningRepresentationProperties.MeasureLineRepresentation.MeasureLineRepresentationOutsideOfOpening;

					openingProps.InverseMeasureLineDir = !this.chkOpeningDir.Checked;
				}
			}
			else openingProps.ShowMeasure = false;

			// Sets the combo back to the stored unit; after a copy the index already matches, and
			// when default text is on it shows the stored MeasureUnit instead of any other
			// selection.
			this.cboMeasureUnit.SelectedIndex = (int)this.openingProps.MeasureUnit;
			UpdateVisibility();
		}
		/// <summary>
		/// Shows and hides the necessary parts of the dialog
		/// </summary>
		private void UpdateVisibility()
		{
			// Disabling grpMeasurement also disables every control nested in it, whatever the
			// following lines set on those children.
			this.grpMeasurement.Enabled = this.chkShowMeasurement.Checked;
			this.grpTextProps.Enabled = !this.chkUseDefaultText.Checked;
			this.grpNumberRepresentation.Enabled = !this.chkUseDefaultText.Checked;
			this.numeditLineLength.Enabled = !this.chkAutoLength.Checked;
			// The preview image follows the radio buttons, with the outside image as the fallback
			// when neither of the first two is checked.
			if (this.optInside.Checked) this.pbLineRep.Image = (Image)ResourceHelper.LoadBitmap("AxialMeasureInsideWindow");
			else if (this.optHalfOverlapping.Checked) this.pbLineRep.Image = (Image)ResourceHelper.LoadBitmap("AxialMeasureHalfWindow");
			else this.pbLineRep.Image = (Image)ResourceHelper.LoadBitmap("AxialMeasureOutsideWindow");
			this.cboMeasureUnit.Enabled = !this.chkUseGlobalUnits.Checked;
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OpeningMeasurePropertiesControl));
			this.grpMeasurement = new System.Windows.Forms.GroupBox();
			this.grpTextProps = new System.Windows.Forms.GroupBox();
			this.chkUseGlobalUnits = new System.Windows.Forms.CheckBox();
			this.cboMeasureUnit = new System.Windows.Forms.ComboBox();
			this.textDataSelector = new Torvolio.CyGUI.Controls.TextDataSelector();
			this.chkShowUnit = new System.Windows.Forms.CheckBox();
			this.grpLineProps = new System.Windows.Forms.GroupBox();
			this.pnlRep = new System.Windows.Forms.Panel();
			this.lblLineRep = new System.Windows.Forms.Label();
			this.pbLineRep = new System.Windows.Forms.PictureBox();
			this.optInside = new System.Windows.Forms.RadioButton();
			this.optHalfOverlapping = new System.Windows.Forms.RadioButton();
			this.optOutside = new System.Windows.Forms.RadioButton();
			this.chkOpeningDir = new System.Windows.Forms.CheckBox();
			this.chkAutoLength = new System.Windows.Forms.CheckBox();
			this.numeditLineLength = new Torvolio.CyGUI.Controls.NumericEditor();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.flowLineStylePreview = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.chkUseDefaultText = new System.Windows.Forms.CheckBox();
			this.grpNumberRepresentation = new System.Windows.Forms.GroupBox();
			this.chkSuperscript = new System.Windows.Forms.CheckBox();
			this.chkRound05 = new System.Windows.Forms.CheckBox();
			this.cboDecimalPlaces = new System.Windows.Forms.ComboBox();
			this.lblDecimalPlaces = new System.Windows.Forms.Label();
			this.chkShowMeasurement = new System.Windows.Forms.CheckBox();
			this.grpMeasurement.SuspendLayout();
			this.grpTextProps.SuspendLayout();
			this.grpLineProps.SuspendLayout();
			this.pnlRep.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pbLineRep)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numeditLineLength)).BeginInit();
			this.grpNumberRepresentation.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpMeasurement
			// 
			this.grpMeasurement.Controls.Add(this.grpTextProps);
			this.grpMeasurement.Controls.Add(this.grpLineProps);
			this.grpMeasurement.Controls.Add(this.chkUseDefaultText);
			this.grpMeasurement.Controls.Add(this.grpNumberRepresentation);
			resources.ApplyResources(this.grpMeasurement, "grpMeasurement");
			this.grpMeasurement.Name = "grpMeasurement";
			this.grpMeasurement.TabStop = false;
			// 
			// grpTextProps
			// 
			this.grpTextProps.Controls.Add(this.chkUseGlobalUnits);
			this.grpTextProps.Controls.Add(this.cboMeasureUnit);
			this.grpTextProps.Controls.Add(this.textDataSelector);
			this.grpTextProps.Controls.Add(this.chkShowUnit);
			resources.ApplyResources(this.grpTextProps, "grpTextProps");
			this.grpTextProps.Name = "grpTextProps";
			this.grpTextProps.TabStop = false;
			// 
			// chkUseGlobalUnits
			// 
			resources.ApplyResources(this.chkUseGlobalUnits, "chkUseGlobalUnit");
			this.chkUseGlobalUnits.Name = "chkUseGlobalUnit";
			this.chkUseGlobalUnits.CheckedChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// cboMeasureUnit
			// 
			this.cboMeasureUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboMeasureUnit, "cboMeasureUnit");
			this.cboMeasureUnit.Name = "cboMeasureUnit";
			this.cboMeasureUnit.SelectedIndexChanged += new System.EventHandler(this.OnVisualDataChanged);
			this.cboMeasureUnit.SelectedValueChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// textDataSelector
			// 
			resources.ApplyResources(this.textDataSelector, "textDataSelector");
			this.textDataSelector.Name = "textDataSelector";
			this.textDataSelector.TextPositionControlsEnabled = true;
			// 
			// chkShowUnit
			// 
			resources.ApplyResources(this.chkShowUnit, "chkShowUnit");
			this.chkShowUnit.Name = "chkShowUnit";
			this.chkShowUnit.UseVisualStyleBackColor = true;
			this.chkShowUnit.CheckedChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// grpLineProps
			// 
			this.grpLineProps.Controls.Add(this.pnlRep);
			this.grpLineProps.Controls.Add(this.chkOpeningDir);
			this.grpLineProps.Controls.Add(this.chkAutoLength);
			this.grpLineProps.Controls.Add(this.numeditLineLength);
			this.grpLineProps.Controls.Add(this.label2);
			this.grpLineProps.Controls.Add(this.label1);
			this.grpLineProps.Controls.Add(this.flowLineStylePreview);
			resources.ApplyResources(this.grpLineProps, "grpLineProps");
			this.grpLineProps.Name = "grpLineProps";
			this.grpLineProps.TabStop = false;
			// 
			// pnlRep
			// 
			this.pnlRep.Controls.Add(this.lblLineRep);
			this.pnlRep.Controls.Add(this.pbLineRep);
			this.pnlRep.Controls.Add(this.optInside);
			this.pnlRep.Controls.Add(this.optHalfOverlapping);
			this.pnlRep.Controls.Add(this.optOutside);
			resources.ApplyResources(this.pnlRep, "pnlRep");
			this.pnlRep.Name = "pnlRep";
			// 
			// lblLineRep
			// 
			resources.ApplyResources(this.lblLineRep, "lblLineRep");
			this.lblLineRep.Name = "lblLineRep";
			// 
			// pbLineRep
			// 
			resources.ApplyResources(this.pbLineRep, "pbLineRep");
			this.pbLineRep.Name = "pbLineRep";
			this.pbLineRep.TabStop = false;
			// 
			// optInside
			// 
			resources.ApplyResources(this.optInside, "optInside");
			this.optInside.Name = "optInside";
			this.optInside.TabStop = true;
			this.optInside.UseVisualStyleBackColor = true;
			this.optInside.CheckedChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// optHalfOverlapping
			// 
			resources.ApplyResources(this.optHalfOverlapping, "optHalfOverlapping");
			this.optHalfOverlapping.Name = "optHalfOverlapping";
			this.optHalfOverlapping.TabStop = true;
			this.optHalfOverlapping.UseVisualStyleBackColor = true;
			this.optHalfOverlapping.CheckedChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// optOutside
			// 
			resources.ApplyResources(this.optOutside, "optIOutside");
			this.optOutside.Name = "optIOutside";
			this.optOutside.TabStop = true;
			this.optOutside.UseVisualStyleBackColor = true;
			this.optOutside.CheckedChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// chkOpeningDir
			// 
			resources.ApplyResources(this.chkOpeningDir, "chkOpeningDir");
			this.chkOpeningDir.Name = "chkOpeningDir";
			this.chkOpeningDir.UseVisualStyleBackColor = true;
			this.chkOpeningDir.CheckedChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// chkAutoLength
			// 
			resources.ApplyResources(this.chkAutoLength, "chkAutoLength");
			this.chkAutoLength.Name = "chkAutoLength";
			this.chkAutoLength.UseVisualStyleBackColor = true;
			this.chkAutoLength.CheckedChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// numeditLineLength
			// 
			this.numeditLineLength.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numeditLineLength, "numlineLength");
			this.numeditLineLength.MaxValue = 6.2831853071795862;
			this.numeditLineLength.MinValue = -6.2831853071795862;
			this.numeditLineLength.Name = "numlineLength";
			this.numeditLineLength.RoundValue = false;
			this.numeditLineLength.ValueType = CyGUI.Controls.NumericValueType.NumericValueTypeLength;
			this.numeditLineLength.ValueChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// flowLineStylePreview
			// 
			this.flowLineStylePreview.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.flowLineStylePreview, "linePropertiesPreview1");
			this.flowLineStylePreview.Name = "linePropertiesPreview1";
			// 
			// chkUseDefaultText
			// 
			resources.ApplyResources(this.chkUseDefaultText, "chkUseDefaultText");
			this.chkUseDefaultText.Name = "chkUseDefaultText";
			this.chkUseDefaultText.UseVisualStyleBackColor = true;
			this.chkUseDefaultText.CheckedChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// grpNumberRepresentation
			// 
			this.grpNumberRepresentation.Controls.Add(this.chkSuperscript);
			this.grpNumberRepresentation.Controls.Add(this.chkRound05);
			this.grpNumberRepresentation.Controls.Add(this.cboDecimalPlaces);
			this.grpNumberRepresentation.Controls.Add(this.lblDecimalPlaces);
			resources.ApplyResources(this.grpNumberRepresentation, "grpNumberRepresentation");
			this.grpNumberRepresentation.Name = "grpNumberRepresentation";
			this.grpNumberRepresentation.TabStop = false;
			// 
			// chkSuperscript
			// 
			resources.ApplyResources(this.chkSuperscript, "chkSuperscript");
			this.chkSuperscript.Name = "chkSuperscript";
			this.chkSuperscript.UseVisualStyleBackColor = true;
			this.chkSuperscript.CheckedChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// chkRound05
			// 
			resources.ApplyResources(this.chkRound05, "chkRound05");
			this.chkRound05.Name = "chkRound05";
			this.chkRound05.UseVisualStyleBackColor = true;
			this.chkRound05.CheckedChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// cboDecimalPlaces
			// 
			this.cboDecimalPlaces.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboDecimalPlaces, "cboDecimalPlaces");
			this.cboDecimalPlaces.Items.AddRange(new object[] {
            resources.GetString("cboDecimalPlaces.Items"),
            resources.GetString("cboDecimalPlaces.Items1"),
            resources.GetString("cboDecimalPlaces.Items2"),
            resources.GetString("cboDecimalPlaces.Items3")});
			this.cboDecimalPlaces.Name = "cboDecimalPlaces";
			this.cboDecimalPlaces.SelectedIndexChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// lblDecimalPlaces
			// 
			resources.ApplyResources(this.lblDecimalPlaces, "lblDecimalPlaces");
			this.lblDecimalPlaces.Name = "lblDecimalPlaces";
			// 
			// chkShowMeasurement
			// 
			resources.ApplyResources(this.chkShowMeasurement, "chkShowMeasurement");
			this.chkShowMeasurement.Name = "chkShowMeasurement";
			this.chkShowMeasurement.UseVisualStyleBackColor = true;
			this.chkShowMeasurement.CheckedChanged += new System.EventHandler(this.OnVisualDataChanged);
			// 
			// OpeningMeasurePropertiesControl
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.chkShowMeasurement);
			this.Controls.Add(this.grpMeasurement);
			this.Name = "OpeningMeasurePropertiesControl";
			this.grpMeasurement.ResumeLayout(false);
			this.grpMeasurement.PerformLayout();
			this.grpTextProps.ResumeLayout(false);
			this.grpTextProps.PerformLayout();
			this.grpLineProps.ResumeLayout(false);
			this.grpLineProps.PerformLayout();
			this.pnlRep.ResumeLayout(false);
			this.pnlRep.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.pbLineRep)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numeditLineLength)).EndInit();
			this.grpNumberRepresentation.ResumeLayout(false);
			this.grpNumberRepresentation.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion
	}
}
