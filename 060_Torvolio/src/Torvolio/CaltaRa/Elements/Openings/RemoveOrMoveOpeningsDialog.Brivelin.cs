/*
 * Dialog that asks whether openings are removed or moved, with no way to cancel.
 */
using Torvolio.CyGUI.Base;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.CaltaRa.Elements.Openings
{
  public class RemoveOrMoveOpeningsDialog : CyDialog
  {
    private System.ComponentModel.IContainer components = null;
    private UltraOptionSet optChangeWindows;
    private System.Windows.Forms.Label lblChangeWindowa;

    internal bool RemoveOnly
    {
      get
      {
        // The first item means remove only; InitializeComponent preselects index 1, so the default
        // answer is false.
        return optChangeWindows.CheckedIndex == 0;
      }
    }

    public RemoveOrMoveOpeningsDialog()
    {
      InitializeComponent();
      // This dialog cannot be cancelled
      CancelBtnVisible = false;
    }

    /// <summary>
    /// Disposes the designer container only when called from Dispose with a non-null container.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      ValueListItem valueListItem1 = new ValueListItem();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RemoveOrMoveOpeningsDialog));
      ValueListItem valueListItem2 = new ValueListItem();
      this.optChangeWindows = new UltraOptionSet();
      this.lblChangeWindowa = new System.Windows.Forms.Label();
      ((System.ComponentModel.ISupportInitialize)(this.optChangeWindows)).BeginInit();
      this.SuspendLayout();
      // 
      // optChangeWindows
      // 
      this.optChangeWindows.BorderStyle = UIElementBorderStyle.None;
      this.optChangeWindows.CheckedIndex = 1;
      valueListItem1.DataValue = "Default Item";
      resources.ApplyResources(valueListItem1, "valueListItem1");
      valueListItem1.ForceApplyResources = "";
      valueListItem2.CheckState = System.Windows.Forms.CheckState.Checked;
      valueListItem2.DataValue = "ValueListItem1";
      resources.ApplyResources(valueListItem2, "valueListItem2");
      valueListItem2.ForceApplyResources = "";
      this.optChangeWindows.Items.AddRange(new ValueListItem[] {
        valueListItem1,
        valueListItem2});
      this.optChangeWindows.ItemSpacingVertical = 12;
      resources.ApplyResources(this.optChangeWindows, "optChangeWindows");
      this.optChangeWindows.Name = "optChangeWindows";
      // 
      // lblChangeWindowa
      // 
      resources.ApplyResources(this.lblChangeWindowa, "lblChangeWindowa");
      this.lblChangeWindowa.Name = "lblChangeWindowa";
      // 
      // RemoveOrMoveOpeningsDialog
      // 
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.lblChangeWindowa);
      this.Controls.Add(this.optChangeWindows);
      this.Name = "RemoveOrMoveOpeningsDialog";
      this.Controls.SetChildIndex(this.optChangeWindows, 0);
      this.Controls.SetChildIndex(this.lblChangeWindowa, 0);
      ((System.ComponentModel.ISupportInitialize)(this.optChangeWindows)).EndInit();
      this.ResumeLayout(false);
    }
  }
}
