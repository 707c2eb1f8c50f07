/*
 * Shows and edits the element floor offset of an opening inside a tool dialog page, exchanging
 * values with an OpeningObjectProperties object through UpdateDialogData. The page can be created
 * pre-initialized, reading only its size and text from resources and building its controls later
 * in PostInitialize; otherwise the constructor builds them at once. After each sync,
 * UpdateVisibility disables the offset editor whenever the automatic offset is checked.
 */
using System;
using System.Drawing;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Infragistics.Win.UltraWinEditors;
using System.Windows.Forms;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// UI page for the object properties of the opening tool. This page is to be embedded in the tool dialog.
	/// </summary>
	public class OpeningObjectPage : CyUserDialogPage
	{
		private Infragistics.Win.Misc.UltraGroupBox grpOpeningElement;
		private UltraCheckEditor chkAutoElementFloorOffset;
		private Torvolio.CyGUI.Controls.NumericEditor numElementFloorOffset;
		private System.Windows.Forms.Label lblElementFloorOffset;
		private System.ComponentModel.IContainer components;


		#region Construction
		public OpeningObjectPage() : this(false)
		{
		}

		/// <summary>
		/// With preInitialize true no controls are created, so UpdateDialogData and
		/// UpdateVisibility must not run before PostInitialize has built them.
		/// </summary>
		public OpeningObjectPage(bool preInitialize)
		{
			if (preInitialize)
			{
				preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(OpeningObjectPage));
				preInitSize = (Size)resources.GetObject("$this.Size");
				preInitText = resources.GetString("$this.Text");
			}
			else InitializeComponent();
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
		/// Puts the dialog page into its standard mode.
		/// If this dialog page was pre-initialized when the dialog was created,
		/// it is being fully initialized now
		/// </summary>
		public override void PostInitialize()
		{
			// The flag is read before the base call, so the choice uses the value the constructor
			// set.
			bool buildControls = preInitialized;
			base.PostInitialize();

			// Builds the controls only for a pre-initialized page; for a page created without
			// pre-initialization, the constructor has already built them.
			if (buildControls) InitializeComponent();
		}
		#endregion

		/// <summary>
		/// Synchronises dialog controls and their underlying data.
		/// </summary>
		/// <param name="updateDialogData">If it's true, this method syncs from dialog to data. Otherwise it syncs from data to dialog.</param>
		/// <returns>The action this method performed</returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// A call made while another sync is running returns LoopProtection at once and touches
			// neither data nor controls.
			if (updatingDialogData) return UpdateDialogDataResult.LoopProtection;
			var data = this.Data as OpeningObjectProperties;
			// Data of any other type is left unchanged and reported as TypeMismatch.
			if (data == null) return UpdateDialogDataResult.TypeMismatch;

			this.updatingDialogData = true;
			UpdateDialogDataResult result;

			if (updateDialogData)
			{
				// Both values are copied even when the automatic offset is on, so the manual
				// offset is still stored while its editor is disabled.
				data.ElementFloorOffset = this.numElementFloorOffset.Value;
				data.AutoElementFloorOffset = this.chkAutoElementFloorOffset.Checked;
				result = UpdateDialogDataResult.FromDialogToData;
			}
			else
			{
				this.numElementFloorOffset.Value = data.ElementFloorOffset;
				this.chkAutoElementFloorOffset.Checked = data.AutoElementFloorOffset;
				result = UpdateDialogDataResult.FromDataToDialog;
			}

			// Runs in both directions so the editor's enabled state matches the checkbox value
			// that was just read or set.
			UpdateVisibility();

			this.updatingDialogData = false;
			return result;
		}

		/// <summary>
		/// Shows and hides the necessary parts of the dialog
		/// </summary>
		private void UpdateVisibility()
		{
			// The label and the editor are disabled together whenever the automatic offset is
			// checked.
			this.lblElementFloorOffset.Enabled = !chkAutoElementFloorOffset.Checked;
			this.numElementFloorOffset.Enabled = !chkAutoElementFloorOffset.Checked;
		}
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(OpeningObjectPage));
			this.grpOpeningElement = new Infragistics.Win.Misc.UltraGroupBox();
			this.lblElementFloorOffset = new System.Windows.Forms.Label();
			this.numElementFloorOffset = new Torvolio.CyGUI.Controls.NumericEditor();
			this.chkAutoElementFloorOffset = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			((System.ComponentModel.ISupportInitialize)(this.grpOpeningElement)).BeginInit();
			this.grpOpeningElement.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numElementFloorOffset)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpOpeningElement
			// 
			this.grpOpeningElement.AccessibleDescription = resources.GetString("grpOpeningElement.AccessibleDescription");
			this.grpOpeningElement.AccessibleName = resources.GetString("grpOpeningElement.AccessibleName");
			this.grpOpeningElement.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("grpOpeningElement.Anchor")));
			this.grpOpeningElement.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("grpOpeningElement.BackgroundImage")));
			this.grpOpeningElement.Controls.Add(this.lblElementFloorOffset);
			this.grpOpeningElement.Controls.Add(this.numElementFloorOffset);
			this.grpOpeningElement.Controls.Add(this.chkAutoElementFloorOffset);
			this.grpOpeningElement.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("grpOpeningElement.Dock")));
			this.grpOpeningElement.Enabled = ((bool)(resources.GetObject("grpOpeningElement.Enabled")));
			this.grpOpeningElement.Font = ((System.Drawing.Font)(resources.GetObject("grpOpeningElement.Font")));
			this.grpOpeningElement.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("grpOpeningElement.ImeMode")));
			this.grpOpeningElement.Location = ((System.Drawing.Point)(resources.GetObject("grpOpeningElement.Location")));
			this.grpOpeningElement.Name = "grpOpeningElement";
			this.grpOpeningElement.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("grpOpeningElement.RightToLeft")));
			this.grpOpeningElement.Size = ((System.Drawing.Size)(resources.GetObject("grpOpeningElement.Size")));
			this.grpOpeningElement.SupportThemes = false;
			this.grpOpeningElement.TabIndex = ((int)(resources.GetObject("grpOpeningElement.TabIndex")));
			this.grpOpeningElement.Text = resources.GetString("grpOpeningElement.Text");
			this.grpOpeningElement.Visible = ((bool)(resources.GetObject("grpOpeningElement.Visible")));
			// 
			// lblElementFloorOffset
			// 
			this.lblElementFloorOffset.AccessibleDescription = resources.GetString("lblElementFloorOffset.AccessibleDescription");
			this.lblElementFloorOffset.AccessibleName = resources.GetString("lblElementFloorOffset.AccessibleName");
			this.lblElementFloorOffset.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblElementFloorOffset.Anchor")));
			this.lblElementFloorOffset.AutoSize = ((bool)(resources.GetObject("lblElementFloorOffset.AutoSize")));
			this.lblElementFloorOffset.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblElementFloorOffset.Dock")));
			this.lblElementFloorOffset.Enabled = ((bool)(resources.GetObject("lblElementFloorOffset.Enabled")));
			this.lblElementFloorOffset.Font = ((System.Drawing.Font)(resources.GetObject("lblElementFloorOffset.Font")));
			this.lblElementFloorOffset.Image = ((System.Drawing.Image)(resources.GetObject("lblElementFloorOffset.Image")));
			this.lblElementFloorOffset.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblElementFloorOffset.ImageAlign")));
			this.lblElementFloorOffset.ImageIndex = ((int)(resources.GetObject("lblElementFloorOffset.ImageIndex")));
			this.lblElementFloorOffset.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblElementFloorOffset.ImeMode")));
			this.lblElementFloorOffset.Location = ((System.Drawing.Point)(resources.GetObject("lblElementFloorOffset.Location")));
			this.lblElementFloorOffset.Name = "lblElementFloorOffset";
			this.lblElementFloorOffset.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblElementFloorOffset.RightToLeft")));
			this.lblElementFloorOffset.Size = ((System.Drawing.Size)(resources.GetObject("lblElementFloorOffset.Size")));
			this.lblElementFloorOffset.TabIndex = ((int)(resources.GetObject("lblElementFloorOffset.TabIndex")));
			this.lblElementFloorOffset.Text = resources.GetString("lblElementFloorOffset.Text");
			this.lblElementFloorOffset.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblElementFloorOffset.TextAlign")));
			this.lblElementFloorOffset.Visible = ((bool)(resources.GetObject("lblElementFloorOffset.Visible")));
			// 
			// numElementFloorOffset
			// 
			this.numElementFloorOffset.AccessibleDescription = resources.GetString("numElementFloorOffset.AccessibleDescription");
			this.numElementFloorOffset.AccessibleName = resources.GetString("numElementFloorOffset.AccessibleName");
			this.numElementFloorOffset.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("numElementFloorOffset.Anchor")));
			this.numElementFloorOffset.AutoScroll = ((bool)(resources.GetObject("numElementFloorOffset.AutoScroll")));
			this.numElementFloorOffset.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("numElementFloorOffset.AutoScrollMargin")));
			this.numElementFloorOffset.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("numElementFloorOffset.AutoScrollMinSize")));
			this.numElementFloorOffset.BackColor = System.Drawing.Color.Transparent;
			this.numElementFloorOffset.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("numElementFloorOffset.BackgroundImage")));
			this.numElementFloorOffset.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("numElementFloorOffset.Dock")));
			this.numElementFloorOffset.Enabled = ((bool)(resources.GetObject("numElementFloorOffset.Enabled")));
			this.numElementFloorOffset.Font = ((System.Drawing.Font)(resources.GetObject("numElementFloorOffset.Font")));
			this.numElementFloorOffset.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("numElementFloorOffset.ImeMode")));
			this.numElementFloorOffset.LabelWidth = 24;
			this.numElementFloorOffset.Location = ((System.Drawing.Point)(resources.GetObject("numElementFloorOffset.Location")));
			this.numElementFloorOffset.MaxValue = 10;
			this.numElementFloorOffset.MinValue = -10;
			this.numElementFloorOffset.Name = "numElementFloorOffset";
			this.numElementFloorOffset.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("numElementFloorOffset.RightToLeft")));
			this.numElementFloorOffset.Size = ((System.Drawing.Size)(resources.GetObject("numElementFloorOffset.Size")));
			this.numElementFloorOffset.TabIndex = ((int)(resources.GetObject("numElementFloorOffset.TabIndex")));
			this.numElementFloorOffset.Value = 1D;
			this.numElementFloorOffset.ValueType = CyGUI.Controls.NumericValueType.NumericValueTypeLength;
			this.numElementFloorOffset.Visible = ((bool)(resources.GetObject("numElementFloorOffset.Visible")));
			this.numElementFloorOffset.ValueChanged += new System.EventHandler(this.OnVisualSubParamChanged);
			// 
			// chkAutoElementFloorOffset
			// 
			this.chkAutoElementFloorOffset.AccessibleDescription = resources.GetString("chkAutoElementFloorOffset.AccessibleDescription");
			this.chkAutoElementFloorOffset.AccessibleName = resources.GetString("chkAutoElementFloorOffset.AccessibleName");
			this.chkAutoElementFloorOffset.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("chkAutoElementFloorOffset.Anchor")));
			this.chkAutoElementFloorOffset.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("chkAutoElementFloorOffset.BackgroundImage")));
			this.chkAutoElementFloorOffset.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chkAutoElementFloorOffset.Dock")));
			this.chkAutoElementFloorOffset.Enabled = ((bool)(resources.GetObject("chkAutoElementFloorOffset.Enabled")));
			this.chkAutoElementFloorOffset.Font = ((System.Drawing.Font)(resources.GetObject("chkAutoElementFloorOffset.Font")));
			this.chkAutoElementFloorOffset.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chkAutoElementFloorOffset.ImeMode")));
			this.chkAutoElementFloorOffset.Location = ((System.Drawing.Point)(resources.GetObject("chkAutoElementFloorOffset.Location")));
			this.chkAutoElementFloorOffset.Name = "chkAutoElementFloorOffset";
			this.chkAutoElementFloorOffset.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chkAutoElementFloorOffset.RightToLeft")));
			this.chkAutoElementFloorOffset.Size = ((System.Drawing.Size)(resources.GetObject("chkAutoElementFloorOffset.Size")));
			this.chkAutoElementFloorOffset.TabIndex = ((int)(resources.GetObject("chkAutoElementFloorOffset.TabIndex")));
			this.chkAutoElementFloorOffset.Text = resources.GetString("chkAutoElementFloorOffset.Text");
			this.chkAutoElementFloorOffset.Visible = ((bool)(resources.GetObject("chkAutoElementFloorOffset.Visible")));
			this.chkAutoElementFloorOffset.CheckedChanged += new System.EventHandler(this.OnVisualSubParamChanged);
			// 
			// OpeningObjectPage
			// 
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.Controls.Add(this.grpOpeningElement);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.Name = "OpeningObjectPage";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
			this.Text = resources.GetString("$this.Text");
			((System.ComponentModel.ISupportInitialize)(this.grpOpeningElement)).EndInit();
			this.grpOpeningElement.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numElementFloorOffset)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}

	}
}
