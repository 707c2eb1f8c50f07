/*
 * Builds the controls for the bar position page: a reference-plane distance editor with its label,
 * a group box of three option sets that choose where the bar sits at its start, at its end and in
 * height, and two buttons. The page writes a tool's placement enum into each option set's
 * CheckedIndex and casts it back, so the order in which items are added here must match the
 * integer values of ePlacePosTyp and ePlacePosHeightTyp. The static fields keep the last placement
 * and reference distance for every instance of the page. The two buttons route their clicks to
 * handlers in the other part of the class, which turn them into key codes for the tool.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.PrilaZo;

using DortaRo.Elements.BarElements;
using DortaRo.Elements.BarTools;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using System.Resources;


namespace DortaRo.Elements.Pages
{
  partial class BarElePositionPage
  {
    /// <summary>
    /// Element whose properties the page edits, taken from Data's Parent in OnInitDialogPage. It
    /// stays null when Data has no BarNcBaseElement parent, and then the live preview and the
    /// cancel rollback both do nothing.
    /// </summary>
    private BarNcBaseElement barNcBaseElement = null;
    private System.ComponentModel.IContainer components = null;
    private Torvolio.CyGUI.Controls.NumericEditor numRefPlaneDist;
    private UltraGroupBox groupBoxPlacePoints;

    private UltraGroupBox groupBox_Begin;
    private UltraOptionSet ultraOptionSetBegin;
    private UltraGroupBox groupBox_End;
    private UltraOptionSet ultraOptionSetEnd;
    private UltraGroupBox groupBoxHeight;
    private UltraOptionSet ultraOptionSetHeight;
    /// <summary>
    /// These four fields are static, so their values are shared by all page instances for the life
    /// of the process. refPlaneDist is written when values are sent to the tool and read when the
    /// controls are loaded, so the distance carries over from one opening of the page to the next.
    /// </summary>
    private static ePlacePosTyp placePosBegin = ePlacePosTyp.center;
    private static ePlacePosTyp placePosEnd = ePlacePosTyp.center;
    private static double refPlaneDist = 0;
    private static ePlacePosHeightTyp placePosHeight = ePlacePosHeightTyp.bottom;


    /// <summary>
    /// Creates and sets up every child control. It is called by the constructor, or later by
    /// PostInitialize when the page was built in pre-initialize mode. All controls are created
    /// first, and then each one is configured inside a BeginInit/SuspendLayout bracket.
    /// </summary>
    private void InitializeChildControls()
    {

      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BarElePositionPage));
      this.numRefPlaneDist = new Torvolio.CyGUI.Controls.NumericEditor();

      this.groupBoxPlacePoints = new UltraGroupBox();
      this.groupBox_Begin = new UltraGroupBox();   
      this.ultraOptionSetBegin = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      this.groupBox_End = new UltraGroupBox();      
      this.ultraOptionSetEnd = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      this.groupBoxHeight = new UltraGroupBox();
      this.ultraOptionSetHeight = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      this.lblRefPlaneDist = new System.Windows.Forms.Label();
      this.buttonChangeRefSide = new Infragistics.Win.Misc.UltraButton();
      this.buttonCanting = new Infragistics.Win.Misc.UltraButton();
      ((System.ComponentModel.ISupportInitialize)(this.numRefPlaneDist)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.groupBoxPlacePoints)).BeginInit();
      // The BeginInit and SuspendLayout calls here hold back initialization and layout until all
      // properties are set. Each must be matched by the EndInit or ResumeLayout at the end of this
      // method.
      this.groupBoxPlacePoints.SuspendLayout();

      ((System.ComponentModel.ISupportInitialize)(this.groupBox_Begin)).BeginInit();
      this.groupBox_Begin.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetBegin)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.groupBox_End)).BeginInit();
      this.groupBox_End.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetEnd)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.groupBoxHeight)).BeginInit();
      this.groupBoxHeight.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetHeight)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
      this.SuspendLayout();

      #region numRefPlaneDist
      this.numRefPlaneDist.BackColor = System.Drawing.Color.Transparent;
      this.numRefPlaneDist.DecimalPlaces = -4;
      this.numRefPlaneDist.LabelWidth = 40;
      // ApplyResources sets localized properties such as location, size and text from the page's
      // resources, looked up under the given key prefix.
      resources.ApplyResources(this.numRefPlaneDist, "numRefPlaneDist");
      // The editor accepts values from -1000 to 1000. ApplyKeyDown copies its value into the
      // tool's SuppHeight and into refPlaneDist.
      this.numRefPlaneDist.MaxValue = 1000;
      this.numRefPlaneDist.MinValue = -1000;
      this.numRefPlaneDist.Name = "numRefPlaneDist";
      this.numRefPlaneDist.ValueType = Torvolio.CyGUI.Controls.NumericValueType.UnsignedDistance;
      #endregion
      #region groupBoxPlacePoints
      this.groupBoxPlacePoints.Controls.Add(this.groupBox_Begin);
      this.groupBoxPlacePoints.Controls.Add(this.groupBox_End);
      this.groupBoxPlacePoints.Controls.Add(this.groupBoxHeight);
      resources.ApplyResources(this.groupBoxPlacePoints, "groupBoxPlacePoints");
      this.groupBoxPlacePoints.Name = "groupBoxPlacePoints";
      #endregion
      #region groupBox_Begin
      this.groupBox_Begin.Controls.Add(this.ultraOptionSetBegin);
      resources.ApplyResources(this.groupBox_Begin, "groupBox_Begin");
      this.groupBox_Begin.Name = "groupBox_Begin";
      #region ultraOptionSetBegin
      this.ultraOptionSetBegin.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      Infragistics.Win.ValueListItem valueListItem46 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem47 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem48 = new Infragistics.Win.ValueListItem();
      valueListItem46.DataValue = "left";
      resources.ApplyResources(valueListItem46, "valueListItem46");
      valueListItem46.ForceApplyResources = "";
      valueListItem47.DataValue = "middle";
      resources.ApplyResources(valueListItem47, "valueListItem47");
      valueListItem47.ForceApplyResources = "";
      valueListItem48.DataValue = "right";
      resources.ApplyResources(valueListItem48, "valueListItem48");
      valueListItem48.ForceApplyResources = "";
      // Item order gives CheckedIndex its meaning. Index 0 is left, 1 is middle and 2 is right,
      // and these must be the same integers as the matching ePlacePosTyp values, because
      // UpdateDialogData converts between the two with plain casts.
      this.ultraOptionSetBegin.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem46,
            valueListItem47,
            valueListItem48});
      this.ultraOptionSetBegin.ItemSpacingVertical = 3;
      resources.ApplyResources(this.ultraOptionSetBegin, "ultraOptionSetBegin");
      this.ultraOptionSetBegin.Name = "ultraOptionSetBegin";
      #endregion
      #endregion
      #region groupBox_End
      this.groupBox_End.Controls.Add(this.ultraOptionSetEnd);
      resources.ApplyResources(this.groupBox_End, "groupBox_End");
      this.groupBox_End.Name = "groupBox_End";
      #region ultraOptionSetEnd
      this.ultraOptionSetEnd.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      Infragistics.Win.ValueListItem valueListItem49 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem50 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem51 = new Infragistics.Win.ValueListItem();
      valueListItem49.DataValue = "left";
      resources.ApplyResources(valueListItem49, "valueListItem49");
      valueListItem49.ForceApplyResources = "";
      valueListItem50.DataValue = "middle";
      resources.ApplyResources(valueListItem50, "valueListItem50");
      valueListItem50.ForceApplyResources = "";
      valueListItem51.DataValue = "right";
      resources.ApplyResources(valueListItem51, "valueListItem51");
      valueListItem51.ForceApplyResources = "";
      // Same order as the begin set, because CheckedIndex is cast to ePlacePosTyp in the same way
      // for the end.
      this.ultraOptionSetEnd.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem49,
            valueListItem50,
            valueListItem51});
      this.ultraOptionSetEnd.ItemSpacingVertical = 3;
      resources.ApplyResources(this.ultraOptionSetEnd, "ultraOptionSetEnd");
      this.ultraOptionSetEnd.Name = "ultraOptionSetEnd";
      #endregion
      #endregion
      #region groupBoxHeight
      this.groupBoxHeight.Controls.Add(this.ultraOptionSetHeight);
      resources.ApplyResources(this.groupBoxHeight, "groupBoxHeight");
      this.groupBoxHeight.Name = "groupBoxHeight";
      #region ultraOptionSetHeight
      this.ultraOptionSetHeight.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      Infragistics.Win.ValueListItem valueListItem52 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem53 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem54 = new Infragistics.Win.ValueListItem();
      valueListItem52.DataValue = "top";
      resources.ApplyResources(valueListItem52, "valueListItem52");
      valueListItem52.ForceApplyResources = "";
      valueListItem53.DataValue = "middle";
      resources.ApplyResources(valueListItem53, "valueListItem53");
      valueListItem53.ForceApplyResources = "";
      valueListItem54.DataValue = "bottom";
      resources.ApplyResources(valueListItem54, "valueListItem54");
      valueListItem54.ForceApplyResources = "";
      // The order top, middle, bottom must follow the integer values of ePlacePosHeightTyp, since
      // CheckedIndex is cast to and from that enum.
      this.ultraOptionSetHeight.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem52,
            valueListItem53,
            valueListItem54});
      this.ultraOptionSetHeight.ItemSpacingVertical = 3;
      resources.ApplyResources(this.ultraOptionSetHeight, "ultraOptionSetHeight");
      this.ultraOptionSetHeight.Name = "ultraOptionSetHeight";
      #endregion
      #endregion
      #region lblRefPlaneDist
      resources.ApplyResources(this.lblRefPlaneDist, "lblRefPlaneDist");
      this.lblRefPlaneDist.Name = "lblRefPlaneDist";
      #endregion
      #region buttonChangeRefSide
      resources.ApplyResources(this.buttonChangeRefSide, "buttonChangeRefSide");
      this.buttonChangeRefSide.Name = "buttonChangeRefSide";
      // Button clicks become key codes: this button sends W to ApplyKeyDown and the canting button
      // sends U. Both therefore go through the tool's ChangeCursorStyle, just like a key press.
      this.buttonChangeRefSide.Click += new System.EventHandler(this.OnChangeRefSideClick);
      #endregion
      #region buttonCanting
      resources.ApplyResources(this.buttonCanting, "buttonCanting");
      this.buttonCanting.Name = "buttonCanting";
      this.buttonCanting.Click += new System.EventHandler(this.OnAdjustAxisClick);
      #endregion
      #region this
      // Applies the page-level resources, including the size and text that the pre-initialize
      // constructor reads from the same resource set.
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.numRefPlaneDist);
      this.Controls.Add(this.groupBoxPlacePoints);
      this.Controls.Add(this.lblRefPlaneDist);
      this.Controls.Add(this.buttonChangeRefSide);
      this.Controls.Add(this.buttonCanting);
      
      this.Name = "BarElePositionPage";

      ((System.ComponentModel.ISupportInitialize)(this.numRefPlaneDist)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.groupBoxPlacePoints)).EndInit();
      // ResumeLayout(false) ends each suspension without forcing an immediate layout pass. The
      // calls run in the same order as the SuspendLayout calls above.
      this.groupBoxPlacePoints.ResumeLayout(false);

      ((System.ComponentModel.ISupportInitialize)(this.groupBox_Begin)).EndInit();
      this.groupBox_Begin.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetBegin)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.groupBox_End)).EndInit();
      this.groupBox_End.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetEnd)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.groupBoxHeight)).EndInit();
      this.groupBoxHeight.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSetHeight)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
      this.ResumeLayout(false);
      #endregion
    }

    /// <summary>
    /// UpdateDialogData switches this label between two resource strings, depending on whether the
    /// active view manager is a top view. It hides the label together with the editor when the tool
    /// has no reference plane.
    /// </summary>
    private System.Windows.Forms.Label lblRefPlaneDist;
    /// <summary>
    /// UpdateDialogData hides both buttons and the placement group when Data has no bar tool
    /// attached.
    /// </summary>
    private Infragistics.Win.Misc.UltraButton buttonChangeRefSide;
    private Infragistics.Win.Misc.UltraButton buttonCanting;
  }
}
