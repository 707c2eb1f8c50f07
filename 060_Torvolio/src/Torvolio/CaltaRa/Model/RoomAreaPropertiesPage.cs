/*
 * Shows a room's area figures on a dialog page and edits its RoomAreaProperties: the WoFlV
 * contribution choice, the DIN 277 area type and the boundary type. OnInitDialogPage fills the
 * combo boxes, reads the DIN 277 net areas and volume from the BRoom that owns the data, and
 * caches the room's WoFlV area in roomArea. UpdateDialogData then either loads the properties into
 * the controls (false) or writes the controls back (true), recomputing the displayed WoFlV area
 * from roomArea each time. With preInitialize true the constructor only stores size and caption,
 * and PostInitialize must run before the controls exist.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;

using Infragistics.Win.Misc;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

using Torvolio.CyCore;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.CaltaRa.Model
{
    public class RoomAreaPropertiesPage : CyUserDialogPage
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private UltraGroupBox grpWoFlV;

        private Label lblWoFlVArea;

        private UltraGroupBox grpDin277;

        private ComboBox cboAreaContribution;

        private Label lblAreaContribution;

        /// <summary>
        /// Edits the DIN 277 area type entry; its EntryChanged event is hooked in PostInitialize
        /// like the two combo boxes.
        /// </summary>
        private RoomAreaTypeSelector areaTypeSelector;

        /// <summary>
        /// Read-only display (Editable is false) of roomArea times the selected contribution
        /// factor.
        /// </summary>
        private NumericEditor numWoFlVArea;

        private Label lblBounds;

        private Label lblAreaType;

        private ComboBox cboBounds;

        private Label lblNetVolume;

        private Label lblNetAreaSum;

        private Label lblNetAreaLower;

        private Label lblNetAreaUpper;

        private NumericEditor numNetAreaUpper;

        private NumericEditor numNetVolume;

        private NumericEditor numNetAreaSum;

        private NumericEditor numNetAreaLower;

        // the floor area including areas with contribution factors of 50%, 25% and 0%
        private double roomArea = 0.0;


        /// <summary>
        /// Initializes a new instance of the RoomAreaPropertiesPage class.
        /// </summary>
        public RoomAreaPropertiesPage()
            : this(false)
        {
            // The chained constructor already ran PostInitialize, which calls InitializeComponent,
            // so the controls are only built here if that has not happened.
            if (this.grpWoFlV == null)
                InitializeComponent();
        }


        /// <summary>
        /// With preInitialize true only the page size and caption are read from the resources and
        /// no controls are created; otherwise PostInitialize builds and wires the page at once.
        /// </summary>
        public RoomAreaPropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
                // Set the preInitialized flag
                this.preInitialized = true;

                // Get the resource manager of this class
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RoomAreaPropertiesPage));

                // Store some initialized values
                this.preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
                this.preInitText = resources.GetString("$this.Text");
            }
            else
            {
                // Initialize this page manually
                this.PostInitialize();
            }
        }


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        #region Overrides
        public override void PostInitialize()
        {
            base.PostInitialize();

            this.InitializeComponent();

            // Subscribed after InitializeComponent because the controls are created there; a
            // change to contribution, area type or boundary reaches OnNonVisualParamChanged.
            this.cboAreaContribution.SelectedIndexChanged += new EventHandler(OnNonVisualParamChanged);
            this.areaTypeSelector.EntryChanged += new EventHandler(OnNonVisualParamChanged);
            this.cboBounds.SelectedIndexChanged += new EventHandler(OnNonVisualParamChanged);
        }


        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // Cleared first so a repeated init does not duplicate items; this item order fixes the
            // index mapping used in UpdateDialogData: 0 is 100%, 1 is 50%, 2 is 25%, 3 is 0%.
            this.cboAreaContribution.Items.Clear();
            this.cboAreaContribution.Items.Add(ResourceHelper.GetString("strRoomAreaContribution100"));
            this.cboAreaContribution.Items.Add(ResourceHelper.GetString("strRoomAreaContribution050"));
            this.cboAreaContribution.Items.Add(ResourceHelper.GetString("strRoomAreaContribution025"));
            this.cboAreaContribution.Items.Add(ResourceHelper.GetString("strRoomAreaContribution000"));

            this.cboBounds.Items.Clear();
            // The selected index is cast directly to RoomAreaProperties.BoundaryType, so these
            // three items must stay in the enum's value order.
            this.cboBounds.Items.Add(ResourceHelper.GetString("strRoomBoundaryTypeA"));
            this.cboBounds.Items.Add(ResourceHelper.GetString("strRoomBoundaryTypeB"));
            this.cboBounds.Items.Add(ResourceHelper.GetString("strRoomBoundaryTypeC"));

            // The split height is formatted with one decimal in the current culture, so a value of
            // 1.5 appears as 1.5 or 1,5 depending on the culture.
            this.lblNetAreaUpper.Text = string.Format(ResourceHelper.GetString("strNetAreaUpper"), BRoom.SplitHeightDIN277.ToString("F1", System.Windows.Forms.Application.CurrentCulture));
            this.lblNetAreaLower.Text = string.Format(ResourceHelper.GetString("strNetAreaLower"), BRoom.SplitHeightDIN277.ToString("F1", System.Windows.Forms.Application.CurrentCulture));

            // If Data is not a RoomAreaProperties or has no BRoom parent, the DIN 277 fields keep
            // their values and roomArea is not refreshed.
            RoomAreaProperties props = this.Data as RoomAreaProperties;
            BRoom broom = null;

            if (props != null)
                broom = props.Parent as BRoom;

            if (broom != null)
            {
                this.numNetAreaLower.Value = broom.GetArea(
                    BRoom.AreaType.Din277NetAreaLower);
                this.numNetAreaUpper.Value = broom.GetArea(
                    BRoom.AreaType.Din277NetAreaUpper);
                this.numNetAreaSum.Value = broom.GetArea(
                    BRoom.AreaType.Din277NetAreaSum);
                this.numNetVolume.Value = broom.GetVolume(
                        BRoom.VolumeType.Din277NetVolume);
            }

            if (broom != null)
            {
                // The stored factor is saved, forced to 1.0 for the WoFlV read and then restored,
                // so roomArea is read at full contribution and the properties end with the factor
                // they started with.
                double fac = broom.AreaProps.ContributionFactor;
                broom.AreaProps.ContributionFactor = 1.0;
                roomArea = broom.GetArea(
                    BRoom.AreaType.WoFlVArea);
                broom.AreaProps.ContributionFactor = fac;
            }

            // roomArea is set before this base call, and UpdateDialogData reads it for the WoFlV
            // display.
            base.OnInitDialogPage(sender, e);
        }


        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // This reentrancy barrier prevent recursive calls to UpdateDialogData when all
            // component events are unhooked. Having them unhooked will lead to a performance leap.
            if (updatingDialogData) return UpdateDialogDataResult.Success;

            RoomAreaProperties props = this.Data as RoomAreaProperties;

            // Returns before the barrier is raised, so a missing data object leaves
            // updatingDialogData false.
            if (props == null)
                return UpdateDialogDataResult.UnknownError;

            // Raise reentrancy barrier
            updatingDialogData = true;

            UpdateDialogDataResult result;

            // Update WoFlV area properties
            if (updateDialogData == false)
            {
                // Only exactly 0, 0.25 and 0.5 select their own entries; any other factor, such as
                // 0.75 or 1.0, shows as index 0.
                if (props.ContributionFactor == 0)
                    this.cboAreaContribution.SelectedIndex = 3;
                else if (props.ContributionFactor == 0.25)
                    this.cboAreaContribution.SelectedIndex = 2;
                else if (props.ContributionFactor == 0.5)
                    this.cboAreaContribution.SelectedIndex = 1;
                else
                    this.cboAreaContribution.SelectedIndex = 0;

                // E.g. roomArea 40.0 with factor 0.5 displays 20.0.
                this.numWoFlVArea.Value = roomArea * props.ContributionFactor;
                this.areaTypeSelector.Entry = props.AreaTypeEntry;
                // Precondition: Bounds must correspond to one of the three boundary items, since
                // its numeric value is used as the combo index.
                this.cboBounds.SelectedIndex = (int)props.Bounds;

                result = UpdateDialogDataResult.Inactive;
            }
            else
            {
                // Inverse of the mapping above; an index of -1 (nothing selected) also falls
                // through to 1.0.
                if (this.cboAreaContribution.SelectedIndex == 3)
                    props.ContributionFactor = 0.0;
                else if (this.cboAreaContribution.SelectedIndex == 2)
                    props.ContributionFactor = 0.25;
                else if (this.cboAreaContribution.SelectedIndex == 1)
                    props.ContributionFactor = 0.50;
                else
                    props.ContributionFactor = 1.0;

                // Recomputed on write-back so the read-only area follows the newly chosen factor,
                // e.g. switching from 100% to 25% on 40.0 shows 10.0.
                this.numWoFlVArea.Value = roomArea * props.ContributionFactor;
                props.AreaTypeEntry = this.areaTypeSelector.Entry;
                props.Bounds = (RoomAreaProperties.BoundaryType)this.cboBounds.SelectedIndex;

                result = UpdateDialogDataResult.Updated;
            }

            // Lower reentrancy barrier
            updatingDialogData = false;

            return result;
        }
        #endregion


        #region Lifecycle
        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support. This method must not be
        /// modified by the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoomAreaPropertiesPage));
            this.grpWoFlV = new Infragistics.Win.Misc.UltraGroupBox();
            this.numWoFlVArea = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblWoFlVArea = new System.Windows.Forms.Label();
            this.cboAreaContribution = new System.Windows.Forms.ComboBox();
            this.lblAreaContribution = new System.Windows.Forms.Label();
            this.grpDin277 = new Infragistics.Win.Misc.UltraGroupBox();
            this.numNetVolume = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numNetAreaSum = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numNetAreaLower = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblNetVolume = new System.Windows.Forms.Label();
            this.lblNetAreaSum = new System.Windows.Forms.Label();
            this.lblNetAreaLower = new System.Windows.Forms.Label();
            this.lblNetAreaUpper = new System.Windows.Forms.Label();
            this.numNetAreaUpper = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblBounds = new System.Windows.Forms.Label();
            this.lblAreaType = new System.Windows.Forms.Label();
            this.cboBounds = new System.Windows.Forms.ComboBox();
            this.areaTypeSelector = new Torvolio.CaltaRa.Model.RoomAreaTypeSelector();
            ((System.ComponentModel.ISupportInitialize)(this.grpWoFlV)).BeginInit();
            this.grpWoFlV.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numWoFlVArea)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpDin277)).BeginInit();
            this.grpDin277.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numNetVolume)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numNetAreaSum)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numNetAreaLower)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numNetAreaUpper)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.areaTypeSelector)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpWoFlV
            // 
            this.grpWoFlV.Controls.Add(this.numWoFlVArea);
            this.grpWoFlV.Controls.Add(this.lblWoFlVArea);
            this.grpWoFlV.Controls.Add(this.cboAreaContribution);
            this.grpWoFlV.Controls.Add(this.lblAreaContribution);
            resources.ApplyResources(this.grpWoFlV, "grpWoFlV");
            this.grpWoFlV.Name = "grpWoFlV";
            // 
            // numWoFlVArea
            // 
            this.numWoFlVArea.BackColor = System.Drawing.Color.Transparent;
            this.numWoFlVArea.Editable = false;
            resources.ApplyResources(this.numWoFlVArea, "numWoFlVArea");
            this.numWoFlVArea.MaxValue = 100000D;
            this.numWoFlVArea.Name = "numWoFlVArea";
            this.numWoFlVArea.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Area;
            // 
            // lblWoFlVArea
            // 
            resources.ApplyResources(this.lblWoFlVArea, "lblWoFlVArea");
            this.lblWoFlVArea.Name = "lblWoFlVArea";
            // 
            // cboAreaContribution
            // 
            this.cboAreaContribution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboAreaContribution, "cboAreaContribution");
            this.cboAreaContribution.Name = "cboAreaContribution";
            // 
            // lblAreaContribution
            // 
            resources.ApplyResources(this.lblAreaContribution, "lblAreaContribution");
            this.lblAreaContribution.Name = "lblAreaContribution";
            // 
            // grpDin277
            // 
            this.grpDin277.Controls.Add(this.numNetVolume);
            this.grpDin277.Controls.Add(this.numNetAreaSum);
            this.grpDin277.Controls.Add(this.numNetAreaLower);
            this.grpDin277.Controls.Add(this.lblNetVolume);
            this.grpDin277.Controls.Add(this.lblNetAreaSum);
            this.grpDin277.Controls.Add(this.lblNetAreaLower);
            this.grpDin277.Controls.Add(this.lblNetAreaUpper);
            this.grpDin277.Controls.Add(this.numNetAreaUpper);
            this.grpDin277.Controls.Add(this.lblBounds);
            this.grpDin277.Controls.Add(this.lblAreaType);
            this.grpDin277.Controls.Add(this.cboBounds);
            this.grpDin277.Controls.Add(this.areaTypeSelector);
            resources.ApplyResources(this.grpDin277, "grpDin277");
            this.grpDin277.Name = "grpDin277";
            // 
            // numNetVolume
            // 
            this.numNetVolume.BackColor = System.Drawing.Color.Transparent;
            this.numNetVolume.Editable = false;
            resources.ApplyResources(this.numNetVolume, "numNetVolume");
            this.numNetVolume.MaxValue = 100000D;
            this.numNetVolume.Name = "numNetVolume";
            this.numNetVolume.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Volume;
            // 
            // numNetAreaSum
            // 
            this.numNetAreaSum.BackColor = System.Drawing.Color.Transparent;
            this.numNetAreaSum.Editable = false;
            resources.ApplyResources(this.numNetAreaSum, "numNetAreaSum");
            this.numNetAreaSum.MaxValue = 100000D;
            this.numNetAreaSum.Name = "numNetAreaSum";
            this.numNetAreaSum.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Area;
            // 
            // numNetAreaLower
            // 
            this.numNetAreaLower.BackColor = System.Drawing.Color.Transparent;
            this.numNetAreaLower.Editable = false;
            resources.ApplyResources(this.numNetAreaLower, "numNetAreaLower");
            this.numNetAreaLower.MaxValue = 100000D;
            this.numNetAreaLower.Name = "numNetAreaLower";
            this.numNetAreaLower.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Area;
            // 
            // lblNetVolume
            // 
            resources.ApplyResources(this.lblNetVolume, "lblNetVolume");
            this.lblNetVolume.Name = "lblNetVolume";
            // 
            // lblNetAreaSum
            // 
            resources.ApplyResources(this.lblNetAreaSum, "lblNetAreaSum");
            this.lblNetAreaSum.Name = "lblNetAreaSum";
            // 
            // lblNetAreaLower
            // 
            resources.ApplyResources(this.lblNetAreaLower, "lblNetAreaLower");
            this.lblNetAreaLower.Name = "lblNetAreaLower";
            // 
            // lblNetAreaUpper
            // 
            resources.ApplyResources(this.lblNetAreaUpper, "lblNetAreaUpper");
            this.lblNetAreaUpper.Name = "lblNetAreaUpper";
            // 
            // numNetAreaUpper
            // 
            this.numNetAreaUpper.BackColor = System.Drawing.Color.Transparent;
            this.numNetAreaUpper.Editable = false;
            resources.ApplyResources(this.numNetAreaUpper, "numNetAreaUpper");
            this.numNetAreaUpper.MaxValue = 100000D;
            this.numNetAreaUpper.Name = "numNetAreaUpper";
            this.numNetAreaUpper.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Area;
            // 
            // lblBounds
            // 
            resources.ApplyResources(this.lblBounds, "lblBounds");
            this.lblBounds.Name = "lblBounds";
            // 
            // lblAreaType
            // 
            resources.ApplyResources(this.lblAreaType, "lblAreaType");
            this.lblAreaType.Name = "lblAreaType";
            // 
            // cboBounds
            // 
            this.cboBounds.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboBounds.DropDownWidth = 380;
            resources.ApplyResources(this.cboBounds, "cboBounds");
            this.cboBounds.Name = "cboBounds";
            // 
            // areaTypeSelector
            // 
            resources.ApplyResources(this.areaTypeSelector, "areaTypeSelector");
            this.areaTypeSelector.Name = "areaTypeSelector";
            // 
            // RoomAreaPropertiesPage
            // 
            this.Controls.Add(this.grpDin277);
            this.Controls.Add(this.grpWoFlV);
            this.Name = "RoomAreaPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.grpWoFlV)).EndInit();
            this.grpWoFlV.ResumeLayout(false);
            this.grpWoFlV.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numWoFlVArea)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpDin277)).EndInit();
            this.grpDin277.ResumeLayout(false);
            this.grpDin277.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numNetVolume)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numNetAreaSum)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numNetAreaLower)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numNetAreaUpper)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.areaTypeSelector)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
        #endregion
    }
}
