/*
 * Shows a dialog page where a door representation's section settings are edited: a line-properties
 * preview, an "open in 3D" check box and an opening-angle editor. The page's Data is expected to
 * be a DoorRepresentationProperties. OnInitDialogPage loads the section line properties into the
 * preview. UpdateDialogData copies the check box and angle between the controls and Data, in
 * either direction. Edits report back through OnVisualParamChanged for the check box and angle,
 * and through OnNonVisualParamChanged for the line preview.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.PlugIns.ConstructionalParts.Openings {
	public class DoorRepSectionPage : CyUserDialogPage {

		private LinePropertiesPreview prvSectionLineProps;
		private Label lblSectionLineProps;
		private CheckBox chkOpen3D;
		private NumericEditor numOpeningAngle;
		private Label lblOpeningAngle;
		private GroupBox groupBox1;
		private IContainer components;

		public DoorRepSectionPage () {
			InitializeComponent ();

			// Both controls share one visual-change notification. The line preview is wired to the
			// non-visual one in InitializeComponent.
			chkOpen3D.CheckedChanged += OnVisualParamChanged;
			numOpeningAngle.ValueChanged += OnVisualParamChanged;
		}

		protected override void Dispose (bool disposing)
		{
			if (disposing && (components != null)) {
				components.Dispose ();
			}
			base.Dispose (disposing);
		}

		protected override void OnInitDialogPage (object sender, CyInitDialogEventArgs e)
		{
			// If Data is null or of another type, the preview keeps its designer defaults and base
			// initialisation still runs.
			DoorRepresentationProperties repProps = Data as DoorRepresentationProperties;
			if (repProps != null) {
				prvSectionLineProps.LineProperties = repProps.SectionLineProps;
			}

			base.OnInitDialogPage (sender, e);
		}

		protected override UpdateDialogDataResult UpdateDialogData (bool updateDialogData)
		{
			// Setting Checked or Value further down raises the handlers attached in the
			// constructor. While this flag is set, any nested call returns None instead of
			// starting a second transfer.
			if (updatingDialogData) {
				return UpdateDialogDataResult.None;
			}

			DoorRepresentationProperties repProps = Data as DoorRepresentationProperties;
			// Without the expected data type, neither direction can run, so the caller gets an
			// error result.
			if (repProps == null) {
				return UpdateDialogDataResult.ErrorInvalidData;
			}

			updatingDialogData = true;
			UpdateDialogDataResult result;
			// True copies controls into Data and reports Success. False refreshes the controls
			// from Data and reports Update.
			if (updateDialogData) {
				repProps.Open3D = chkOpen3D.Checked;
				repProps.OpeningAngle = numOpeningAngle.Value;
				result = UpdateDialogDataResult.Success;
			} else {
				chkOpen3D.Checked = repProps.Open3D;
				numOpeningAngle.Value = repProps.OpeningAngle;
				result = UpdateDialogDataResult.Update;
			}
			updatingDialogData = false;
			return result;
		}

		private void prvSectionLineProps_PropertiesChanged (object sender, PropertiesPreviewEventArgs e)
		{
			// Line property edits are passed on as non-visual changes, unlike the check box and
			// angle.
			OnNonVisualParamChanged (sender, e);
		}

		private void InitializeComponent ()
		{
			ComponentResourceManager resources = new ComponentResourceManager (typeof (DoorRepSectionPage));
			prvSectionLineProps = new LinePropertiesPreview ();
			lblSectionLineProps = new Label ();
			chkOpen3D = new CheckBox ();
			numOpeningAngle = new NumericEditor ();
			lblOpeningAngle = new Label ();
			groupBox1 = new GroupBox ();
			((ISupportInitialize) numOpeningAngle).BeginInit ();
			// Each Suspend/BeginInit here is paired with a Resume/EndInit at the end of the
			// method, so layout and initialisation finish together.
			groupBox1.SuspendLayout ();
			((ISupportInitialize) this).BeginInit ();
			SuspendLayout ();

			prvSectionLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources (prvSectionLineProps, "prvSectionLineProps");
			prvSectionLineProps.Name = "prvSectionLineProps";
			prvSectionLineProps.PropertiesChanged += new PropertiesChangedEventHandler (prvSectionLineProps_PropertiesChanged);

			resources.ApplyResources (lblSectionLineProps, "lblSectionLineProps");
			lblSectionLineProps.Name = "lblSectionLineProps";

			resources.ApplyResources (chkOpen3D, "chkOpen3D");
			chkOpen3D.Name = "chkOpen3D";
			chkOpen3D.UseVisualStyleBackColor = true;

			numOpeningAngle.BackColor = Color.Transparent;
			numOpeningAngle.LabelWidth = 24;
			resources.ApplyResources (numOpeningAngle, "numOpeningAngle");
			// These assignments come after ApplyResources, so they take precedence over any values
			// the resources set for these properties.
			numOpeningAngle.MaxValue = 3d;
			numOpeningAngle.Name = "numOpeningAngle";
			numOpeningAngle.Value = 0d;
			numOpeningAngle.ValueType = NumericValueType.Angle;

			resources.ApplyResources (lblOpeningAngle, "lblOpeningAngle");
			lblOpeningAngle.Name = "lblOpeningAngle";

			groupBox1.Controls.Add (chkOpen3D);
			groupBox1.Controls.Add (lblOpeningAngle);
			groupBox1.Controls.Add (numOpeningAngle);
			resources.ApplyResources (groupBox1, "groupBox1");
			groupBox1.Name = "groupBox1";
			groupBox1.TabStop = false;

			Controls.Add (groupBox1);
			Controls.Add (prvSectionLineProps);
			Controls.Add (lblSectionLineProps);
			Name = "DoorRepSectionPage";
			// "$this" is the resource key for the page's own localized properties.
			resources.ApplyResources (this, "$this");
			((ISupportInitialize) numOpeningAngle).EndInit ();
			groupBox1.ResumeLayout (false);
			groupBox1.PerformLayout ();
			((ISupportInitialize) this).EndInit ();
			ResumeLayout (false);
			PerformLayout ();
		}

	}
}
