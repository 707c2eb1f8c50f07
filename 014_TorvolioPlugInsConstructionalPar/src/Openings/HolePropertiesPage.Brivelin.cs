/*
 * Builds the hole properties page layout: a dimensions group with width, height and parapet-height
 * length editors, and a contour group with a three-choice option set and element width and height
 * editors limited to at least 0.01, all placed and labelled from resources.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
   partial class HolePropertiesPage
   {
      #region Component Designer generated code

      /// <summary>
      /// Initialize the page content.
      /// </summary>
      private void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(HolePropertiesPage));
         Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
         Infragistics.Win.ValueListItem valueListItem5 = new Infragistics.Win.ValueListItem();
         Infragistics.Win.ValueListItem valueListItem6 = new Infragistics.Win.ValueListItem();
         this.grpDimensions = new Infragistics.Win.Misc.UltraGroupBox();
         this.edtParapetHeight = new Torvolio.CyGUI.Controls.NumericEditor();
         this.edtHeight = new Torvolio.CyGUI.Controls.NumericEditor();
         this.edtWidth = new Torvolio.CyGUI.Controls.NumericEditor();
         this.lblParapetHeight = new System.Windows.Forms.Label();
         this.lblHeight = new System.Windows.Forms.Label();
         this.lblWidth = new System.Windows.Forms.Label();
         this.grpContour = new Infragistics.Win.Misc.UltraGroupBox();
         this.optContourType = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
         this.numElementHeight = new Torvolio.CyGUI.Controls.NumericEditor();
         this.numElementWidth = new Torvolio.CyGUI.Controls.NumericEditor();
         this.lblElementHeight = new System.Windows.Forms.Label();
         this.lblElementWidth = new System.Windows.Forms.Label();
         ((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).BeginInit();
         this.grpDimensions.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.edtParapetHeight)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.edtHeight)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.edtWidth)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.grpContour)).BeginInit();
         this.grpContour.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.optContourType)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.numElementHeight)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.numElementWidth)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
         this.SuspendLayout();
         // 
         // grpDimensions
         // 
         this.grpDimensions.Controls.Add(this.edtParapetHeight);
         this.grpDimensions.Controls.Add(this.edtHeight);
         this.grpDimensions.Controls.Add(this.edtWidth);
         this.grpDimensions.Controls.Add(this.lblParapetHeight);
         this.grpDimensions.Controls.Add(this.lblHeight);
         this.grpDimensions.Controls.Add(this.lblWidth);
         resources.ApplyResources(this.grpDimensions, "grpDimensions");
         this.grpDimensions.Name = "grpDimensions";
         // 
         // edtParapetHeight
         // 
         this.edtParapetHeight.BackColor = System.Drawing.Color.Transparent;
         this.edtParapetHeight.LabelWidth = 24;
         resources.ApplyResources(this.edtParapetHeight, "edtParapetHeight");
         this.edtParapetHeight.Name = "edtParapetHeight";
         this.edtParapetHeight.Value = 1D;
         this.edtParapetHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
         // 
         // edtHeight
         // 
         this.edtHeight.BackColor = System.Drawing.Color.Transparent;
         this.edtHeight.LabelWidth = 24;
         resources.ApplyResources(this.edtHeight, "edtHeight");
         this.edtHeight.Name = "edtHeight";
         this.edtHeight.Value = 1D;
         this.edtHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
         // 
         // edtWidth
         // 
         this.edtWidth.BackColor = System.Drawing.Color.Transparent;
         this.edtWidth.LabelWidth = 24;
         resources.ApplyResources(this.edtWidth, "edtWidth");
         this.edtWidth.Name = "edtWidth";
         this.edtWidth.Value = 1D;
         this.edtWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
         // 
         // lblParapetHeight
         // 
         resources.ApplyResources(this.lblParapetHeight, "lblParapetHeight");
         this.lblParapetHeight.Name = "lblParapetHeight";
         // 
         // lblHeight
         // 
         resources.ApplyResources(this.lblHeight, "lblHeight");
         this.lblHeight.Name = "lblHeight";
         // 
         // lblWidth
         // 
         resources.ApplyResources(this.lblWidth, "lblWidth");
         this.lblWidth.Name = "lblWidth";
         // 
         // grpContour
         // 
         this.grpContour.Controls.Add(this.numElementHeight);
         this.grpContour.Controls.Add(this.numElementWidth);
         this.grpContour.Controls.Add(this.lblElementHeight);
         this.grpContour.Controls.Add(this.lblElementWidth);
         this.grpContour.Controls.Add(this.optContourType);
         resources.ApplyResources(this.grpContour, "grpContour");
         this.grpContour.Name = "grpContour";
         // 
         // optContourType
         // 
         this.optContourType.BackColor = System.Drawing.Color.Transparent;
         this.optContourType.BackColorInternal = System.Drawing.Color.Transparent;
         this.optContourType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
         valueListItem4.DataValue = 0;
         resources.ApplyResources(valueListItem4, "valueListItem4");
         valueListItem5.DataValue = 1;
         resources.ApplyResources(valueListItem5, "valueListItem5");
         valueListItem6.DataValue = 2;
         resources.ApplyResources(valueListItem6, "valueListItem6");
         this.optContourType.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem4,
            valueListItem5,
            valueListItem6});
         this.optContourType.ItemSpacingVertical = 2;
         resources.ApplyResources(this.optContourType, "optContourType");
         this.optContourType.Name = "optContourType";
         this.optContourType.TextIndentation = 2;
         // 
         // numElementHeight
         // 
         this.numElementHeight.BackColor = System.Drawing.Color.Transparent;
         this.numElementHeight.LabelWidth = 24;
         resources.ApplyResources(this.numElementHeight, "numElementHeight");
         this.numElementHeight.MinValue = ((double)(0.01));
         this.numElementHeight.Name = "numElementHeight";
         this.numElementHeight.Value = 1D;
         this.numElementHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
         // 
         // numElementWidth
         // 
         this.numElementWidth.BackColor = System.Drawing.Color.Transparent;
         this.numElementWidth.LabelWidth = 24;
         resources.ApplyResources(this.numElementWidth, "numElementWidth");
         this.numElementWidth.MinValue = ((double)(0.01));
         this.numElementWidth.Name = "numElementWidth";
         this.numElementWidth.Value = 1D;
         this.numElementWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
         // 
         // lblElementHeight
         // 
         resources.ApplyResources(this.lblElementHeight, "lblElementHeight");
         this.lblElementHeight.Name = "lblElementHeight";
         // 
         // lblElementWidth
         // 
         resources.ApplyResources(this.lblElementWidth, "lblElementWidth");
         this.lblElementWidth.Name = "lblElementWidth";
         // 
         // HolePropertiesPage
         // 
         this.Controls.Add(this.grpContour);
         this.Controls.Add(this.grpDimensions);
         this.Name = "HolePropertiesPage";
         resources.ApplyResources(this, "$this");
         ((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).EndInit();
         this.grpDimensions.ResumeLayout(false);
         this.grpDimensions.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.edtParapetHeight)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.edtHeight)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.edtWidth)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.grpContour)).EndInit();
         this.grpContour.ResumeLayout(false);
         this.grpContour.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.optContourType)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.numElementHeight)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.numElementWidth)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
         this.ResumeLayout(false);

      }
      #endregion

	  private Infragistics.Win.Misc.UltraGroupBox grpDimensions;
	  private System.Windows.Forms.Label lblWidth;
	  private Torvolio.CyGUI.Controls.NumericEditor edtWidth;
	  private Torvolio.CyGUI.Controls.NumericEditor edtHeight;
	  private System.Windows.Forms.Label lblHeight;
	  private Torvolio.CyGUI.Controls.NumericEditor edtParapetHeight;
	  private System.Windows.Forms.Label lblParapetHeight;
	  private Infragistics.Win.Misc.UltraGroupBox grpContour;
	  /// <summary>
	  /// Item data values 0, 1 and 2 follow item order, and CheckedIndex is cast to the contour
	  /// type, so reordering items changes the mapping.
	  /// </summary>
	  private Infragistics.Win.UltraWinEditors.UltraOptionSet optContourType;
	  private Torvolio.CyGUI.Controls.NumericEditor numElementHeight;
	  private Torvolio.CyGUI.Controls.NumericEditor numElementWidth;
	  private System.Windows.Forms.Label lblElementHeight;
	  private System.Windows.Forms.Label lblElementWidth;
   }
}
