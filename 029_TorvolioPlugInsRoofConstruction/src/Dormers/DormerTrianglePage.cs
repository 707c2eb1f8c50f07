/*
 * Dialog page that edits the pitch of a dormer's left and right roof sections through two numeric
 * editors. The host calls UpdateDialogData with false to copy the first crease pitch of each
 * section into the editors, and with true to write the editor values back. Leaving either editor
 * reports a page change, except while such a copy is running, so values set by code are not
 * reported as user edits.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Infragistics.Win.Misc;
using NineRays.Decompiler;


namespace Torvolio.PlugIns.RoofConstruction.Dormers {
    [NotDecompile]
	public class DormerTrianglePage : CyUserDialogPage {
		#region ----------------------------Fields----------------------------
		private Label label1;
		private NumericEditor numGradientLeft;
		private Label label2;
		private NumericEditor numGradientRight;
		private UltraGroupBox grpCommon;
		private IContainer components;
		#endregion //Fields ---------------------------------------------------

		#region ----------------------------Constructors----------------------
		public DormerTrianglePage() {
			this.InitializeComponent();
		}
		#endregion //Constructors -------------------------------------------

		#region ----------------------------Methods---------------------------
		protected override void Dispose(bool disposing) {
			if (disposing && this.components != null) {
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Returns NoChangesDone on a reentrant call and InputDataIsNull when Data is not
		/// DormerBaseProperties; otherwise it returns DataDisplayed or DataChanged, depending on
		/// the direction.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData) {
			if (this.updatingDialogData == true) {
				return UpdateDialogDataResult.NoChangesDone;
			}
			this.updatingDialogData = true;
			DormerBaseProperties pr = this.Data as DormerBaseProperties;
			if (pr == null) {
				// The flag is cleared before this early return; otherwise every later call and
				// every Leave event would be ignored.
				this.updatingDialogData = false;
				return UpdateDialogDataResult.InputDataIsNull;
			}
			UpdateDialogDataResult result;
			if (updateDialogData == false) {
				// Only crease index 0 of each side is read or written, so RoofCreases must hold at
				// least one entry.
				this.numGradientLeft.Value = pr.SecLeft.RoofCreases[0].Pitch;
				this.numGradientRight.Value = pr.SecRight.RoofCreases[0].Pitch;
				result = UpdateDialogDataResult.DataDisplayed;
			}
			else {
				pr.SecLeft.RoofCreases[0].Pitch = this.numGradientLeft.Value;
				pr.SecRight.RoofCreases[0].Pitch = this.numGradientRight.Value;
				result = UpdateDialogDataResult.DataChanged;
			}
			this.updatingDialogData = false;
			return result;
		}

		private void InitializeComponent() {
			ComponentResourceManager resources = new ComponentResourceManager(typeof(DormerTrianglePage));
			this.label1 = new Label();
			this.numGradientLeft = new NumericEditor();
			this.label2 = new Label();
			this.numGradientRight = new NumericEditor();
			this.grpCommon = new UltraGroupBox();
			((ISupportInitialize)this.numGradientLeft).BeginInit();
			((ISupportInitialize)this.numGradientRight).BeginInit();
			((ISupportInitialize)this.grpCommon).BeginInit();
			this.grpCommon.SuspendLayout();
			((ISupportInitialize)this).BeginInit();
			base.SuspendLayout();
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			this.numGradientLeft.BackColor = Color.Transparent;
			this.numGradientLeft.DecimalPlaces = -4;
			resources.ApplyResources(this.numGradientLeft, "numGradientLeft");
			this.numGradientLeft.MaxValue = 1000.0;
			this.numGradientLeft.MinValue = -1000.0;
			this.numGradientLeft.Name = "numGradientLeft";
			this.numGradientLeft.Value = 1.0;
			this.numGradientLeft.ValueType = NumericValueType.Double;
			this.numGradientLeft.Leave += new EventHandler(this.numGradient_Leave);
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.numGradientRight.BackColor = Color.Transparent;
			this.numGradientRight.DecimalPlaces = -4;
			resources.ApplyResources(this.numGradientRight, "numGradientRight");
			this.numGradientRight.MaxValue = 1000.0;
			this.numGradientRight.MinValue = -1000.0;
			this.numGradientRight.Name = "numGradientRight";
			this.numGradientRight.Value = 1.0;
			this.numGradientRight.ValueType = NumericValueType.Double;
			this.numGradientRight.Leave += new EventHandler(this.numGradient_Leave);
			this.grpCommon.Controls.Add(this.numGradientLeft);
			this.grpCommon.Controls.Add(this.label1);
			this.grpCommon.Controls.Add(this.numGradientRight);
			this.grpCommon.Controls.Add(this.label2);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name = "grpCommon";
			base.Controls.Add(this.grpCommon);
			base.Name = "DormerTrianglePage";
			resources.ApplyResources(this, "$this");
			((ISupportInitialize)this.numGradientLeft).EndInit();
			((ISupportInitialize)this.numGradientRight).EndInit();
			((ISupportInitialize)this.grpCommon).EndInit();
			this.grpCommon.ResumeLayout(false);
			((ISupportInitialize)this).EndInit();
			base.ResumeLayout(false);
		}

		private void numGradient_Leave(object sender, EventArgs e) {
			if (this.updatingDialogData == true) {
				return;
			}
			this.OnDialogPageChanged(sender, e);
		}
		#endregion // Methods
	}
}
