/*
 * Lays out a column group and a row group of facade options. The column group holds field-layout
 * and X-alignment option sets plus element-width and Y-distance editors. The row group holds
 * element-height and X-distance editors. All editors take lengths, and the two distance editors
 * are capped at 1000.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Wall {
    using Torvolio.CyCore.Tools;
    using Torvolio.CyGUI.Controls;
    using System.Drawing;
    using System.Windows.Forms;

    public class ToolFacadeWallControl : ToolOptionsControl {
        System.Windows.Forms.GroupBox grpColumnSettings;

        Infragistics.Win.UltraWinEditors.UltraOptionSet optFieldLayout;

        Label lblElementWidth;

        NumericEditor numElementWidth;

        Infragistics.Win.UltraWinEditors.UltraOptionSet optAlignmentX;

        Label lblDistanceY;

        NumericEditor numDistanceY;

        GroupBox grpRowSettings;

        Label lblElementHeight;

        NumericEditor numElementHeight;

        Label lblDistanceX;

        NumericEditor numDistanceX;

        public ToolFacadeWallControl() : this(null) {
        }

        public ToolFacadeWallControl(ExtendWallTool parentTool) : base(parentTool) {
            InitializeComponent();
        }

        /// <summary>
        /// Null when no tool, or a tool of another type, was passed in.
        /// </summary>
        ExtendWallTool ExtendTool => base.ParentTool as ExtendWallTool;

        void InitializeComponent() {
            Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolExtendWallControl));
            Infragistics.Win.ValueListItem valueListItem13 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem14 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem15 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem16 = new Infragistics.Win.ValueListItem();
            grpColumnSettings = new GroupBox();
            optFieldLayout = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            lblElementWidth = new Label();
            numElementWidth = new NumericEditor();
            optAlignmentX = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            lblDistanceY = new Label();
            numDistanceY = new NumericEditor();
            grpRowSettings = new GroupBox();
            lblElementHeight = new Label();
            numElementHeight = new NumericEditor();
            lblDistanceX = new Label();
            numDistanceX = new NumericEditor();
            grpColumnSettings.SuspendLayout();
            optFieldLayout.BeginInit();
            numElementWidth.BeginInit();
            optAlignmentX.BeginInit();
            numDistanceY.BeginInit();
            grpRowSettings.SuspendLayout();
            numElementHeight.BeginInit();
            numDistanceX.BeginInit();
            SuspendLayout();
            grpColumnSettings.Controls.Add(optFieldLayout);
            grpColumnSettings.Controls.Add(lblElementWidth);
            grpColumnSettings.Controls.Add(numElementWidth);
            grpColumnSettings.Controls.Add(optAlignmentX);
            grpColumnSettings.Controls.Add(lblDistanceY);
            grpColumnSettings.Controls.Add(numDistanceY);
            resources.ApplyResources(grpColumnSettings, "grpColumnSettings");
            grpColumnSettings.Name = "grpColumnSettings";
            grpColumnSettings.TabStop = false;
            optFieldLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem3.DataValue = "ValueListItem1";
            resources.ApplyResources(valueListItem3, "valueListItem3");
            valueListItem3.ForceApplyResources = "";
            valueListItem13.DataValue = "Default Item";
            resources.ApplyResources(valueListItem13, "valueListItem13");
            valueListItem13.ForceApplyResources = "";
            optFieldLayout.Items.AddRange(new Infragistics.Win.ValueListItem[] { valueListItem3, valueListItem13 });
            resources.ApplyResources(optFieldLayout, "optFieldLayout");
            optFieldLayout.Name = "optFieldLayout";
            resources.ApplyResources(lblElementWidth, "lblElementWidth");
            lblElementWidth.Name = "lblElementWidth";
            numElementWidth.BackColor = System.Drawing.Color.Transparent;
            numElementWidth.LabelWidth = 24;
            resources.ApplyResources(numElementWidth, "numElementWidth");
            numElementWidth.Name = "numElementWidth";
            numElementWidth.ValueType = NumericValueType.Length;
            optAlignmentX.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem14.DataValue = "Default Item";
            resources.ApplyResources(valueListItem14, "valueListItem14");
            valueListItem14.ForceApplyResources = "";
            valueListItem15.DataValue = "ValueListItem1";
            resources.ApplyResources(valueListItem15, "valueListItem15");
            valueListItem15.ForceApplyResources = "";
            valueListItem16.DataValue = "ValueListItem2";
            resources.ApplyResources(valueListItem16, "valueListItem16");
            valueListItem16.ForceApplyResources = "";
            optAlignmentX.Items.AddRange(new Infragistics.Win.ValueListItem[] { valueListItem14, valueListItem15, valueListItem16 });
            resources.ApplyResources(optAlignmentX, "optAlignmentX");
            optAlignmentX.Name = "optAlignmentX";
            resources.ApplyResources(lblDistanceY, "label1");
            lblDistanceY.Name = "label1";
            numDistanceY.BackColor = System.Drawing.Color.Transparent;
            numDistanceY.LabelWidth = 24;
            resources.ApplyResources(numDistanceY, "numDistanceY");
            numDistanceY.MaxValue = 1000.0;
            numDistanceY.Name = "numDistanceY";
            numDistanceY.ValueType = NumericValueType.Length;
            grpRowSettings.Controls.Add(lblElementHeight);
            grpRowSettings.Controls.Add(numElementHeight);
            grpRowSettings.Controls.Add(lblDistanceX);
            grpRowSettings.Controls.Add(numDistanceX);
            resources.ApplyResources(grpRowSettings, "grpRowSettings");
            grpRowSettings.Name = "grpRowSettings";
            grpRowSettings.TabStop = false;
            resources.ApplyResources(lblElementHeight, "lblElementHeight");
            lblElementHeight.Name = "lblElementHeight";
            numElementHeight.BackColor = System.Drawing.Color.Transparent;
            numElementHeight.LabelWidth = 24;
            resources.ApplyResources(numElementHeight, "numElementHeight");
            numElementHeight.Name = "numElementHeight";
            numElementHeight.ValueType = NumericValueType.Length;
            resources.ApplyResources(lblDistanceX, "lblDistanceX");
            lblDistanceX.Name = "lblDistanceX";
            numDistanceX.BackColor = System.Drawing.Color.Transparent;
            numDistanceX.LabelWidth = 24;
            resources.ApplyResources(numDistanceX, "numDistanceX");
            numDistanceX.MaxValue = 1000.0;
            numDistanceX.Name = "numDistanceX";
            numDistanceX.ValueType = NumericValueType.Length;
            Controls.Add(grpColumnSettings);
            Controls.Add(grpRowSettings);
            Name = "ToolExtendWallControl";
            resources.ApplyResources(this, "$this");
            grpColumnSettings.ResumeLayout(false);
            grpColumnSettings.PerformLayout();
            optFieldLayout.EndInit();
            numElementWidth.EndInit();
            optAlignmentX.EndInit();
            numDistanceY.EndInit();
            grpRowSettings.ResumeLayout(false);
            grpRowSettings.PerformLayout();
            numElementHeight.EndInit();
            numDistanceX.EndInit();
            ResumeLayout(false);
        }
    }
}
