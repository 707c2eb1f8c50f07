/*
 * Edits a MeasureMultiProperties object in Data: two length values and four display flags, each
 * flag shown as a check box. UpdateDialogData(false) copies the object into the controls and
 * returns Changed. UpdateDialogData(true) rebuilds the flag set from the check boxes, copies both
 * lengths back and returns Updated. Every check box and both numeric editors report edits through
 * OnMeasureSettingChanged as page changes. The updatingDialogData flag keeps a nested call from
 * running while a transfer is in progress.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.ConstructionalParts.Measurement
{
    public class MeasureMultiPropertiesPage : CyUserDialogPage
    {
        private GroupBox grpShowMeasures;
        private CheckBox chkMeasureBuildingEdge;
        private CheckBox chkMeasureOpening;
        private CheckBox chkMeasureOverall;
        private CheckBox chkMeasureInnerWall;
        private Label lblDistanceBetween;
        private Label lblDistanceInner;
        /// <summary>
        /// Both numeric editors hold lengths limited to -100 through 10000, as set in
        /// InitializeComponent.
        /// </summary>
        private NumericEditor numInnerDistance;
        private NumericEditor numDistBetween;
        private GroupBox grpMeasureHeight;

        public MeasureMultiPropertiesPage()
        {
            InitializeComponent();
        }

        #region Event handlers
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            MeasureMultiProperties multiMeasureProps = Data as MeasureMultiProperties;
            // When Data is not a MeasureMultiProperties, the method returns before the base
            // handler, so base initialization is skipped as well.
            if (multiMeasureProps == null)
                return;
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// Shared by all four check boxes and both editors, so any single edit marks the page as
        /// changed.
        /// </summary>
        private void OnMeasureSettingChanged(object sender, EventArgs e)
        {
            OnDialogPageChanged(sender, e);
        }
        #endregion

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A call made while a transfer is running returns NoAction and changes nothing.
            if (updatingDialogData) return UpdateDialogDataResult.NoAction;
            MeasureMultiProperties multiMeasureProps = Data as MeasureMultiProperties;
            if (multiMeasureProps == null)
                return UpdateDialogDataResult.Failed;
            updatingDialogData = true;
            try
            {
                // False copies object to controls; true copies controls to object.
                if (!updateDialogData)
                {
                    numDistBetween.Value = multiMeasureProps.DistanceBetween;
                    numInnerDistance.Value = multiMeasureProps.InnerDistance;
                    // Each box reflects one bit. For example, options Edges|Sum check only the
                    // building-edge and overall boxes.
                    chkMeasureBuildingEdge.Checked =
                        multiMeasureProps.DisplayOptions.HasFlag(MultiMeasureDisplayOptions.Edges);
                    chkMeasureInnerWall.Checked =
                        multiMeasureProps.DisplayOptions.HasFlag(MultiMeasureDisplayOptions.InnerWall);
                    chkMeasureOpening.Checked =
                        multiMeasureProps.DisplayOptions.HasFlag(MultiMeasureDisplayOptions.Opening);
                    chkMeasureOverall.Checked =
                        multiMeasureProps.DisplayOptions.HasFlag(MultiMeasureDisplayOptions.Sum);

                    return UpdateDialogDataResult.Changed;
                }
                // Starts from None so that flags whose boxes are now unchecked are dropped. For
                // example, Edges|Sum with Sum unchecked becomes just Edges.
                multiMeasureProps.DisplayOptions = MultiMeasureDisplayOptions.None;
                if (chkMeasureBuildingEdge.Checked)
                {
                    multiMeasureProps.DisplayOptions |= MultiMeasureDisplayOptions.Edges;
                }
                if (chkMeasureInnerWall.Checked)
                {
                    multiMeasureProps.DisplayOptions |= MultiMeasureDisplayOptions.InnerWall;
                }
                if (chkMeasureOpening.Checked)
                {
                    multiMeasureProps.DisplayOptions |= MultiMeasureDisplayOptions.Opening;
                }
                if (chkMeasureOverall.Checked)
                {
                    multiMeasureProps.DisplayOptions |= MultiMeasureDisplayOptions.Sum;
                }

                multiMeasureProps.DistanceBetween = numDistBetween.Value;
                multiMeasureProps.InnerDistance = numInnerDistance.Value;
                return UpdateDialogDataResult.Updated;
            }
            finally
            {
                // Cleared in finally so an exception does not leave later updates returning
                // NoAction.
                updatingDialogData = false;
            }
        }

        #region Generated Methods
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(MeasureMultiPropertiesPage));
            grpShowMeasures = new GroupBox();
            chkMeasureBuildingEdge = new CheckBox();
            chkMeasureOpening = new CheckBox();
            chkMeasureOverall = new CheckBox();
            chkMeasureInnerWall = new CheckBox();
            grpMeasureHeight = new GroupBox();
            numInnerDistance = new NumericEditor();
            numDistBetween = new NumericEditor();
            lblDistanceInner = new Label();
            lblDistanceBetween = new Label();
            grpShowMeasures.SuspendLayout();
            grpMeasureHeight.SuspendLayout();
            ((ISupportInitialize)(numInnerDistance)).BeginInit();
            ((ISupportInitialize)(numDistBetween)).BeginInit();
            ((ISupportInitialize)(this)).BeginInit();
            SuspendLayout();
            // 
            // grpShowMeasures
            // 
            grpShowMeasures.Controls.Add(chkMeasureBuildingEdge);
            grpShowMeasures.Controls.Add(chkMeasureOpening);
            grpShowMeasures.Controls.Add(chkMeasureOverall);
            grpShowMeasures.Controls.Add(chkMeasureInnerWall);
            resources.ApplyResources(grpShowMeasures, "grpShowMeasures");
            grpShowMeasures.Name = "grpShowMeasures";
            grpShowMeasures.TabStop = false;
            // 
            // chkMeasureBuildingEdge
            // 
            resources.ApplyResources(chkMeasureBuildingEdge, "chkMeasureBuildingEdge");
            chkMeasureBuildingEdge.Name = "chkMeasureBuildingEdge";
            chkMeasureBuildingEdge.UseVisualStyleBackColor = true;
            chkMeasureBuildingEdge.CheckedChanged += OnMeasureSettingChanged;
            // 
            // chkMeasureOpening
            // 
            resources.ApplyResources(chkMeasureOpening, "chkMeasureOpening");
            chkMeasureOpening.Name = "chkMeasureOpening";
            chkMeasureOpening.UseVisualStyleBackColor = true;
            chkMeasureOpening.CheckedChanged += OnMeasureSettingChanged;
            // 
            // chkMeasureOverall
            // 
            resources.ApplyResources(chkMeasureOverall, "chkMeasureOverall");
            chkMeasureOverall.Name = "chkMeasureOverall";
            chkMeasureOverall.UseVisualStyleBackColor = true;
            chkMeasureOverall.CheckedChanged += OnMeasureSettingChanged;
            // 
            // chkMeasureInnerWall
            // 
            resources.ApplyResources(chkMeasureInnerWall, "chkMeasureInnerWall");
            chkMeasureInnerWall.Name = "chkMeasureInnerWall";
            chkMeasureInnerWall.UseVisualStyleBackColor = true;
            chkMeasureInnerWall.CheckedChanged += OnMeasureSettingChanged;
            // 
            // grpMeasureHeight
            // 
            grpMeasureHeight.Controls.Add(numInnerDistance);
            grpMeasureHeight.Controls.Add(numDistBetween);
            grpMeasureHeight.Controls.Add(lblDistanceInner);
            grpMeasureHeight.Controls.Add(grpShowMeasures);
            grpMeasureHeight.Controls.Add(lblDistanceBetween);
            resources.ApplyResources(grpMeasureHeight, "grpMeasureHeight");
            grpMeasureHeight.Name = "grpMeasureHeight";
            grpMeasureHeight.TabStop = false;
            // 
            // numInnerDistance
            // 
            numInnerDistance.BackColor = Color.Transparent;
            resources.ApplyResources(numInnerDistance, "numInnerDistance");
            numInnerDistance.MaxValue = 10000d;
            numInnerDistance.MinValue = -100d;
            numInnerDistance.Name = "numInnerDistance";
            numInnerDistance.ValueType = NumericValueType.Length;
            numInnerDistance.ValueChanged += OnMeasureSettingChanged;
            // 
            // numDistBetween
            // 
            numDistBetween.BackColor = Color.Transparent;
            resources.ApplyResources(numDistBetween, "numDistBetween");
            numDistBetween.MaxValue = 10000d;
            numDistBetween.MinValue = -100d;
            numDistBetween.Name = "numDistBetween";
            numDistBetween.ValueType = NumericValueType.Length;
            numDistBetween.ValueChanged += OnMeasureSettingChanged;
            // 
            // lblDistanceInner
            // 
            resources.ApplyResources(lblDistanceInner, "lblDistanceInner");
            lblDistanceInner.Name = "lblDistanceInner";
            // 
            // lblDistanceBetween
            // 
            resources.ApplyResources(lblDistanceBetween, "lblDistanceBetween");
            lblDistanceBetween.Name = "lblDistanceBetween";
            // 
            // MeasureMultiPropertiesPage
            // 
            Controls.Add(grpMeasureHeight);
            Name = "MeasureMultiPropertiesPage";
            resources.ApplyResources(this, "$this");
            grpShowMeasures.ResumeLayout(false);
            grpMeasureHeight.ResumeLayout(false);
            ((ISupportInitialize)(numInnerDistance)).EndInit();
            ((ISupportInitialize)(numDistBetween)).EndInit();
            ((ISupportInitialize)(this)).EndInit();
            ResumeLayout(false);
        }
        #endregion
    }
}
