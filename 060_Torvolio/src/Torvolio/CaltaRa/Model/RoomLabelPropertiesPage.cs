/*
 * Lists each RoomLabelProperties.RoomLabelFlags value as a checkable row with an editable prefix,
 * and writes the checks and prefixes back to the properties. AddComboListViewItems builds the rows
 * in Enum.GetValues order, and UpdateDialogData(true) walks that same order, so row i, flag value
 * i and prefix index i refer to the same label. Checking or clearing a row reports a page change
 * through HookComponentEvents. With preInitialize true the constructor only stores size and
 * caption, and PostInitialize must run before the list exists.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Text;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

using Torvolio.CyCore;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.ComboListView;

namespace Torvolio.CaltaRa.Model
{
    public partial class RoomLabelPropertiesPage : CyUserDialogPage
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// One row per flag: the check box holds the flag's state and the second column holds the
        /// prefix text.
        /// </summary>
        private ComboListViewControl comboListViewControl;


        /// <summary>
        /// Initializes a new instance of the RoomLabelPropertiesPage class.
        /// </summary>
        public RoomLabelPropertiesPage()
            : this(false)
        {
            // PostInitialize, called by this(false), builds the components and hooks their events.
        }


        /// <summary>
        /// True only reads the page size and caption from resources and leaves the list uncreated;
        /// false builds the list and hooks its events immediately through PostInitialize.
        /// </summary>
        public RoomLabelPropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
                // Set the preInitialized flag
                this.preInitialized = true;

                // Get the resource manager of this class
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RoomLabelPropertiesPage));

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
            // Must follow InitializeComponent, since it subscribes to the list created there.
            this.HookComponentEvents();
        }


        /// <summary>
        /// Loads by rebuilding the rows from the properties; saves by folding each row's check into
        /// the flag set and its combo text into the prefix at the same index.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // This reentrancy barrier prevent recursive calls to UpdateDialogData when all
            // component events are unhooked. Having them unhooked will lead to a performance leap.
            if (updatingDialogData) return UpdateDialogDataResult.Success;

            // Get the properties entity reference
            RoomLabelProperties props = this.Data as RoomLabelProperties;

            if (props == null)
                return UpdateDialogDataResult.UnknownError;

            // Raise reentrancy barrier
            updatingDialogData = true;

            UpdateDialogDataResult result;

            // Update room label properties
            if (updateDialogData == false)
            {
                // Cleared before rebuilding so loading twice does not add a second set of rows.
                this.comboListViewControl.Items.Clear();
                AddComboListViewItems(props);
                result = UpdateDialogDataResult.Inactive;
            }
            else
            {
                // Get all flags that may be to be set.
                Array roomLabelFlagValues = Enum.GetValues(typeof(RoomLabelProperties.RoomLabelFlags));

                // Enum.GetValues returns the values sorted by magnitude, and the flags rise by
                // powers of two in declared order, so index 0 is Name, 2 is FloorArea and 20 is
                // Volume, matching the row order.
                for (int i = 0; i < roomLabelFlagValues.Length; i++)
                {
                    // Relies on AddComboListViewItems having added one row per flag value in this
                    // order.
                    ListViewItem item = comboListViewControl.Items[i];
                    if (item == null)
                        continue;

                    // Reads the flags as left by the previous pass, so changes from earlier rows
                    // carry into this one; e.g. the pass for row 2 only decides the FloorArea bit,
                    // 0x0004.
                    int labels = (int)props.RoomLabels;
                    if (item.Checked)
                        FlagSet.SetFlag(ref labels, (int)roomLabelFlagValues.GetValue(i));
                    else
                        FlagSet.RemoveFlag(ref labels, (int)roomLabelFlagValues.GetValue(i));
                    props.RoomLabels = (RoomLabelProperties.RoomLabelFlags)labels;

                    // The prefix editor is taken from the second column's Tag; a row without one
                    // keeps its stored prefix, while SetLabelPrefix pads the prefix list with
                    // empty strings up to index i.
                    ComboBox comboBox = item.SubItems[1].Tag as ComboBox;
                    if (comboBox != null)
                        props.SetLabelPrefix(i, comboBox.Text);
                }

                result = UpdateDialogDataResult.Updated;
            }

            // Lower reentrancy barrier
            updatingDialogData = false;

            return result;
        }
        #endregion


        #region Event handling
        /// <summary>
        /// A label row checked or cleared in the list changes the page.
        /// </summary>
        private void HookComponentEvents()
        {
            // Only check changes are hooked here; prefix text edits do not pass through
            // OnDialogPageChanged.
            this.comboListViewControl.ItemChecked += new ItemCheckedEventHandler(OnDialogPageChanged);
        }

        /// <summary>
        /// Forwards to the base handler; the private method exists so it can serve as an
        /// ItemCheckedEventHandler.
        /// </summary>
        private void OnDialogPageChanged(object sender, EventArgs e)
        {
            base.OnDialogPageChanged(sender, e);
        }
        #endregion


        #region Helper
        /// <summary>
        /// Builds one row per flag in Enum.GetValues order: label text, stored prefix, suggestion
        /// list and check state.
        /// </summary>
        private void AddComboListViewItems(RoomLabelProperties props)
        {
            // Get all flags that may be added as label.
            Array roomLabelFlagValues = Enum.GetValues(typeof(RoomLabelProperties.RoomLabelFlags));

            for (int i = 0; i < roomLabelFlagValues.Length; i++)
            {
                // Get room label flag value
                RoomLabelProperties.RoomLabelFlags labelValue =
                    (RoomLabelProperties.RoomLabelFlags)roomLabelFlagValues.GetValue(i);

                ComboBox subComboBox = new ComboBox();
                List<string> strings = new List<string>();

                subComboBox.DropDownStyle = ComboBoxStyle.DropDown;

                // Add suggestions to combo box
                switch (labelValue)
                {
                    // Area, outline and volume flags each get two prefix suggestions from the
                    // resources; every other flag gets an empty suggestion list.
                    case RoomLabelProperties.RoomLabelFlags.FloorArea:
                    case RoomLabelProperties.RoomLabelFlags.Din277NetAreaLower:
                    case RoomLabelProperties.RoomLabelFlags.Din277NetAreaUpper:
                    case RoomLabelProperties.RoomLabelFlags.Din277NetAreaSum:
                    case RoomLabelProperties.RoomLabelFlags.WoFlVArea:
                        subComboBox.Items.Add(ResourceHelper.GetString("strRoomLabelPrefixArea01"));
                        subComboBox.Items.Add(ResourceHelper.GetString("strRoomLabelPrefixArea02"));
                        strings.Add(ResourceHelper.GetString("strRoomLabelPrefixArea01"));
                        strings.Add(ResourceHelper.GetString("strRoomLabelPrefixArea02"));
                        break;
                    case RoomLabelProperties.RoomLabelFlags.FloorOutline:
                        subComboBox.Items.Add(ResourceHelper.GetString("strRoomLabelPrefixOutline01"));
                        subComboBox.Items.Add(ResourceHelper.GetString("strRoomLabelPrefixOutline02"));
                        strings.Add(ResourceHelper.GetString("strRoomLabelPrefixOutline01"));
                        strings.Add(ResourceHelper.GetString("strRoomLabelPrefixOutline02"));
                        break;
                    case RoomLabelProperties.RoomLabelFlags.ContourVolume:
                    case RoomLabelProperties.RoomLabelFlags.Din277NetVolume:
                        subComboBox.Items.Add(ResourceHelper.GetString("strRoomLabelPrefixVolume01"));
                        subComboBox.Items.Add(ResourceHelper.GetString("strRoomLabelPrefixVolume02"));
                        strings.Add(ResourceHelper.GetString("strRoomLabelPrefixVolume01"));
                        strings.Add(ResourceHelper.GetString("strRoomLabelPrefixVolume02"));
                        break;
                }

                subComboBox.Text = props.GetLabelPrefix(i);

                subComboBox.Leave += new EventHandler(OnDialogPageMayChanged);
                subComboBox.TextChanged += new EventHandler(OnDialogPageChanging);

                // The label key is built from the flag name, e.g. FloorArea gives
                // strRoomLabelFloorArea; GetLabelPrefix returns an empty string for an index
                // beyond the stored prefixes, and the check state comes from testing labelValue
                // against RoomLabels.
                comboListViewControl.AddItem(
                    ResourceHelper.GetString("strRoomLabel" + labelValue.ToString()),
                    props.GetLabelPrefix(i),
                    strings,
                    FlagSet.AllFlagsSet(props.RoomLabels, labelValue));
            }

            // Resizes the header once, after every row has been added.
            comboListViewControl.AutoResizeHeader();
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoomLabelPropertiesPage));
            this.comboListViewControl = new Torvolio.CyGUI.Controls.ComboListView.ComboListViewControl();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // comboListViewControl
            // 
            resources.ApplyResources(this.comboListViewControl, "comboListViewControl");
            this.comboListViewControl.CheckBoxes = true;
            this.comboListViewControl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown;
            this.comboListViewControl.Name = "comboListViewControl";
            // 
            // RoomLabelPropertiesPage
            // 
            this.Controls.Add(this.comboListViewControl);
            this.Name = "RoomLabelPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
        #endregion
    }
}
