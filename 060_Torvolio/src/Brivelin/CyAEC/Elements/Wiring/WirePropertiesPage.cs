/*
 * Dialog page for editing a wire's WireProperties. OnInitDialogPage fills the wiring type list
 * from BaseWire.GlobalWireTypes and gives the line properties to the preview before the base setup
 * runs. UpdateDialogData then moves values from the data into the controls, or back, depending on
 * its flag. The length box only displays the length of the wire's polyline.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Brivelin.PrilaZo;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Themes;
using Brivelin.CyGUI.Controls;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyCore;
using Brivelin.CyCore.Hatchures;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Insertions;

namespace Brivelin.CyAEC.Elements.Wiring
{
	public class WirePropertiesPage : CyUserDialogPage
	{
		private GroupBox grpCommon;
		private GroupBox grpLineProps;
		private Label lblLineProps;
		private CheckBox chkAdjustTargetPos;
		private CheckBox chkAdjustSourcePos;
		private LinePropertiesPreview prvLineProps;
		private Label lblWiringType;
		private UniqueStringObjectComboBox cboWiringType;
		/// <summary>
		/// Shows the polyline length only; UpdateDialogData never writes it back to the data.
		/// </summary>
		private NumericEditor numLength;
		private Label lblLength;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Overridden Dispose method.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Dialog hooks

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			WireProperties props = Data as WireProperties;
			if (props == null)
			{
				return;
			}

			// Populate wiring types
			foreach (IUniqueObject<string> wiringType in BaseWire.GlobalWireTypes)
			{
				cboWiringType.Items.Add(wiringType);
			}

			prvLineProps.LineProperties = props.LineProps;

			base.OnInitDialogPage (sender, e);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (updatingDialogData)
			{
				// Prevent recursive updates.
				return UpdateDialogDataResult.None;
			}

			WireProperties props = Data as WireProperties;
			if (props == null)
			{
				return UpdateDialogDataResult.Abort;
			}

			// This is null when the properties are not attached to a wire, and the length then
			// shows 0.
			BaseWire wire = props.Parent as BaseWire;

			updatingDialogData = true;
			UpdateDialogDataResult result;

			// False copies the data into the controls and asks for a dialog update. True copies
			// the two checkboxes and the wiring type back into the data and asks for a redraw.
			// Line properties are handled in neither direction.
			if (updateDialogData == false)
			{
				// Initialize dialog items from data.
				chkAdjustSourcePos.Checked = props.AutoAdjustSourcePos;
				chkAdjustTargetPos.Checked = props.AutoAdjustTargetPos;
				cboWiringType.SelectedIdentifier = props.WiringType;
				this.numLength.Value = wire != null ? wire.Poly.Length : 0;

				result = UpdateDialogDataResult.UpdateDialog;
			}
			else
			{
				// Modify data from dialog items.
				props.AutoAdjustSourcePos = chkAdjustSourcePos.Checked;
				props.AutoAdjustTargetPos = chkAdjustTargetPos.Checked;
				props.WiringType = cboWiringType.SelectedIdentifier;

				result = UpdateDialogDataResult.Redraw;
			}

			// The guard is cleared on both paths before returning, so later calls are not blocked.
			updatingDialogData = false;
			return result;
		}

		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WirePropertiesPage));
			this.grpCommon = new System.Windows.Forms.GroupBox();
			this.cboWiringType = new Brivelin.CyGUI.Controls.UniqueStringObjectComboBox();
			this.lblWiringType = new System.Windows.Forms.Label();
			this.chkAdjustTargetPos = new System.Windows.Forms.CheckBox();
			this.chkAdjustSourcePos = new System.Windows.Forms.CheckBox();
			this.grpLineProps = new System.Windows.Forms.GroupBox();
			this.prvLineProps = new Brivelin.CyGUI.Drawing.LinePropertiesPreview();
			this.lblLineProps = new System.Windows.Forms.Label();
			this.lblLength = new System.Windows.Forms.Label();
			this.numLength = new Brivelin.CyGUI.Controls.NumericEditor();
			this.grpCommon.SuspendLayout();
			this.grpLineProps.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numLength)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.numLength);
			this.grpCommon.Controls.Add(this.lblLength);
			this.grpCommon.Controls.Add(this.cboWiringType);
			this.grpCommon.Controls.Add(this.lblWiringType);
			this.grpCommon.Controls.Add(this.chkAdjustTargetPos);
			this.grpCommon.Controls.Add(this.chkAdjustSourcePos);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name = "grpCommon";
			this.grpCommon.TabStop = false;
			// 
			// cboWiringType
			// 
			this.cboWiringType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboWiringType.FormattingEnabled = true;
			resources.ApplyResources(this.cboWiringType, "cboWiringType");
			this.cboWiringType.Name = "cboWiringType";
			// 
			// lblWiringType
			// 
			resources.ApplyResources(this.lblWiringType, "lblWiringType");
			this.lblWiringType.Name = "lblWiringType";
			// 
			// chkAdjustTargetPos
			// 
			resources.ApplyResources(this.chkAdjustTargetPos, "chkAdjustTargetPos");
			this.chkAdjustTargetPos.Name = "chkAdjustTargetPos";
			this.chkAdjustTargetPos.UseVisualStyleBackColor = true;
			// 
			// chkAdjustSourcePos
			// 
			resources.ApplyResources(this.chkAdjustSourcePos, "chkAdjustSourcePos");
			this.chkAdjustSourcePos.Name = "chkAdjustSourcePos";
			this.chkAdjustSourcePos.UseVisualStyleBackColor = true;
			// 
			// grpLineProps
			// 
			this.grpLineProps.Controls.Add(this.prvLineProps);
			this.grpLineProps.Controls.Add(this.lblLineProps);
			resources.ApplyResources(this.grpLineProps, "grpLineProps");
			this.grpLineProps.Name = "grpLineProps";
			this.grpLineProps.TabStop = false;
			// 
			// prvLineProps
			// 
			this.prvLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.prvLineProps, "prvLineProps");
			this.prvLineProps.Name = "prvLineProps";
			// 
			// lblLineProps
			// 
			resources.ApplyResources(this.lblLineProps, "lblLineProps");
			this.lblLineProps.Name = "lblLineProps";
			// 
			// lblLength
			// 
			resources.ApplyResources(this.lblLength, "lblLength");
			this.lblLength.Name = "lblLength";
			// 
			// numLength
			// 
			this.numLength.BackColor = System.Drawing.Color.Transparent;
			this.numLength.Editable = false;
			resources.ApplyResources(this.numLength, "numLength");
			this.numLength.MaxValue = 10000;
			this.numLength.Name = "numLength";
			this.numLength.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
			// 
			// WirePropertiesPage
			// 
			this.Controls.Add(this.grpLineProps);
			this.Controls.Add(this.grpCommon);
			this.Name = "WirePropertiesPage";
			resources.ApplyResources(this, "$this");
			this.grpCommon.ResumeLayout(false);
			this.grpCommon.PerformLayout();
			this.grpLineProps.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numLength)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
