/*
 * Designer half of the wire properties page. It builds two group boxes. The first holds the two
 * auto-adjust check boxes, the wiring-type combo box and a read-only length field. The second
 * holds the line style preview. Texts, positions and sizes come from the page's resources.
 */
namespace Torvolio.CaltaRa.Elements.Wiring
{
	partial class WirePropertiesPage
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// The container is disposed only on an explicit Dispose, not when called from the
			// finalizer.
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}


		#region Windows Form Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WirePropertiesPage));
			this.grpCommon = new System.Windows.Forms.GroupBox();
			this.cboWiringType = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
			this.lblWiringType = new System.Windows.Forms.Label();
			this.chkAdjustTargetPos = new System.Windows.Forms.CheckBox();
			this.chkAdjustSourcePos = new System.Windows.Forms.CheckBox();
			this.grpLineProps = new System.Windows.Forms.GroupBox();
			this.prvLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.lblLineProps = new System.Windows.Forms.Label();
			this.lblLength = new System.Windows.Forms.Label();
			this.numLength = new Torvolio.CyGUI.Controls.NumericEditor();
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
			this.numLength.MaxValue = 10000D;
			this.numLength.Name = "numLength";
			this.numLength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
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

		private System.Windows.Forms.GroupBox grpCommon;
		private System.Windows.Forms.GroupBox grpLineProps;
		private System.Windows.Forms.Label lblLineProps;
		private System.Windows.Forms.CheckBox chkAdjustTargetPos;
		private System.Windows.Forms.CheckBox chkAdjustSourcePos;
		private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvLineProps;
		private System.Windows.Forms.Label lblWiringType;
		private Torvolio.CyGUI.Controls.UniqueStringObjectComboBox cboWiringType;
		/// <summary>
		/// Distance field that cannot be edited and is capped at 10000; the page fills it with the
		/// length of the wire's polyline.
		/// </summary>
		private Torvolio.CyGUI.Controls.NumericEditor numLength;
		private System.Windows.Forms.Label lblLength;
	}
}
