/*
 * Wizard page where the user picks room type, hall construction, drawing scale, grid, length unit
 * and view options for a new project, and moves those choices between its controls and the
 * wizard's NewProjectData. OnInitDialogPage runs first: it builds the scale list that lines up
 * with the scale combo, fills the unit combo from the application's length unit and preselects
 * scale and grid size. UpdateDialogData then copies page to data (also pushing unit and precision
 * settings into application settings) or data to page, and afterwards recomputes which controls
 * are enabled. The base class's updatingDialogData flag guards both methods, so a nested
 * UpdateDialogData call during their writes returns Unrecognized without acting. Checking the last
 * room type option marks this page as the wizard's last.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using Torvolio.CyCore;
using Torvolio.CyCore.Measurement;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using ProjectWizard;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.StartWizard
{
    /// <summary>
    /// This is the page that bases the unit settings of the new project.
    /// </summary>
    public sealed class NewProjectPage : CyWizardPage
    {
        #region Static Fields

        /// <summary>
        /// Grid sizes with precalculated values to select from.
        /// </summary>
        private static List<float> gridSizes;

        #endregion

        #region Fields

        /// <summary>
        /// The first roof data found in the dialog data.
        /// </summary>
        private NewRoofData firstRoofData;

        /// <summary>
        /// The scales to select from.
        /// </summary>
        private List<float> scales;

        /// <summary>
        /// The units listed as Imperial
        /// </summary>
        private readonly List<String> imperialUnitsList = new List<string>();

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components;

        private PictureBox pictureBox2;
        private PictureBox pictureBox4;
        private PictureBox pictureBox6;
        private PictureBox pictureBox7;
        private PictureBox pictureBox8;
        private Label lblUnit;
        private GroupBox grpSettings;
        private GroupBox grpPlan;
        /// <summary>
        /// Its checked index is cast directly to RoomType, so item order must follow the enum;
        /// checking the last of its six items makes this page the wizard's last.
        /// </summary>
        private UltraOptionSet optsetRoomType;
        private CheckBox chkTerrainVisible;
        private CheckBox chkGridEnabled;
        private CheckBox chkUseImperialFormat;
        /// <summary>
        /// Filled in OnInitDialogPage in the order of the length unit's descriptions, so its
        /// selected index is stored as NewProjectData.UnitId.
        /// </summary>
        private ComboBox comboUnits;
        private NumericEditor numEditGridSize;
        private CheckBox chkUserGridSize;
        private Label label1;
        private GroupBox grpScale;
        private Label lblMeasure;
        /// <summary>
        /// Its nine items line up by index with the scales list built in OnInitDialogPage.
        /// </summary>
        private ComboBox comboScale;
        private GroupBox grpGrid;
        private CheckBox chkUserScale;
        private NumericEditor numUserScale;
        private Panel pnlGrid;
        /// <summary>
        /// Its four options line up by index with gridSizes: 0.125, 0.25, 0.5 and 0.1.
        /// </summary>
        private UltraOptionSet optDefaultGridSize;
        private Label label2;
        private CheckBox chk3DView;
        private GroupBox groupBox2;
        private GroupBox groupBox1;
        private CheckBox chkSaveSettings;
        private GroupBox groupBox3;
        private CheckBox chkHallConstruction;

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        public NewProjectPage()
        {
            this.InitializeComponent();

            // The option sets, the combos, both numeric editors and the checkboxes other than
            // chkSaveSettings report changes through the base class's OnWizardPageChanged; the
            // numeric editors hook both ValueChanging and ValueChanged, so edits in progress are
            // reported too.
            this.optsetRoomType.ValueChanged += this.OnWizardPageChanged;
            this.comboScale.SelectedIndexChanged += this.OnWizardPageChanged;
            this.comboUnits.SelectedIndexChanged += this.OnWizardPageChanged;
            this.chkGridEnabled.CheckedChanged += this.OnWizardPageChanged;
            this.chkTerrainVisible.CheckedChanged += this.OnWizardPageChanged;
            this.chkUseImperialFormat.CheckedChanged += this.OnWizardPageChanged;
            this.chkUserGridSize.CheckedChanged += this.OnWizardPageChanged;
            this.chkUserScale.CheckedChanged += this.OnWizardPageChanged;
            this.numEditGridSize.ValueChanging += this.OnWizardPageChanged;
            this.numEditGridSize.ValueChanged += this.OnWizardPageChanged;
            this.numUserScale.ValueChanging += this.OnWizardPageChanged;
            this.numUserScale.ValueChanged += this.OnWizardPageChanged;
            this.optDefaultGridSize.ValueChanged += this.OnWizardPageChanged;

            // The static list is recreated by each new page, and its order must match
            // optDefaultGridSize, because UpdateDialogData indexes it by CheckedIndex and maps
            // stored sizes back to option positions.
            gridSizes = new List<float>();
            this.chk3DView.CheckedChanged += this.OnWizardPageChanged;
            this.chkHallConstruction.CheckedChanged += this.OnWizardPageChanged;

            gridSizes.Add(0.125f);
            gridSizes.Add(0.250f);
            gridSizes.Add(0.500f);
            gridSizes.Add(0.100f);

            // Index 2 is the starting scale entry and index 0 the starting room type until stored
            // data is loaded.
            this.comboScale.SelectedIndex = 2;
            this.optsetRoomType.CheckedIndex = 0;
            this.Dock = DockStyle.Fill;
        }

        #endregion

        #region CyWizardPage Overrides

        /// <summary>
        /// Occurs when the first time the page is displayed. Subclass your overrides
        /// with a call to base at the end to ensure base's method is intitated too.
        /// </summary>
        /// <param name="sender">The instance that raised the event.</param>
        /// <param name="e">Additional data for the event carried by an instance of the CyInitDialogEventArgs class.</param>    
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // The title prefix is built from this page's position among the wizard's pages (the
            // story data has no page of its own). For example, the second of four pages gives 2 and 4.
            base.Text = String.Format(ResourceHelper.GetString("strTitlePages"),
                ParentWizard.WizardPages.IndexOf(this) + 1, ParentWizard.WizardPages.Count) + base.Text;

            // While set, UpdateDialogData returns Unrecognized, so the control writes below cannot
            // start a data update halfway through setup.
            this.updatingDialogData = true;
            var setupData = base.Data as NewProjectData;
            if (setupData != null)
            {
                // The list must line up with comboScale: every item but the last three is parsed
                // as a number, and the last three get the fixed values 48, 96 and 192. With nine
                // items, indexes 0 to 5 come from the item text and 6 to 8 from the constants.
                this.scales = new List<float>(this.comboScale.Items.Count);
                for (var i = 0; i < this.comboScale.Items.Count - 3; i++)
                {
                    this.scales.Add(Convert.ToSingle(this.comboScale.Items[i]));
                }

                this.scales.Add(48.0f);
                this.scales.Add(96.0f);
                this.scales.Add(192.0f);

                // A scale not in the list, for example 30, disables the combo and shows the value
                // in the free scale editor instead.
                var index = this.scales.IndexOf(setupData.Scale);
                if (index >= 0)
                {
                    this.comboScale.SelectedIndex = index;
                }
                else
                {
                    this.comboScale.Enabled = false;
                    this.numUserScale.Value = setupData.Scale;
                }



                // Exact float comparisons against the same literals as gridSizes; any other size
                // leaves the option set as it is and is shown only in the numeric editor below.
                var gridSize = setupData.GridSize;
                if (gridSize == 0.125f)
                {
                    this.optDefaultGridSize.CheckedIndex = 0;
                }
                else if (gridSize == 0.25f)
                {
                    this.optDefaultGridSize.CheckedIndex = 1;
                }
                else if (gridSize == 0.5f)
                {
                    this.optDefaultGridSize.CheckedIndex = 2;
                }
                else if (gridSize == 0.1f)
                {
                    this.optDefaultGridSize.CheckedIndex = 3;
                }

                this.numEditGridSize.Value = setupData.GridSize;
                // A new Unit built from the application's length unit (index 1) gets the stored
                // UnitId applied, and its descriptions fill comboUnits in order. Descriptions
                // whose internal name is Feet or Inch are remembered by localized name, which
                // later decides whether the imperial format checkbox is enabled.
                var unit = new Unit(Application.Settings.Unit.Units[1]);
                unit.SetPresentationDescription(setupData.UnitId);
                foreach (UnitDescription desc in unit.Descriptions)
                {
                    this.comboUnits.Items.Add(desc.LocalizedName);
                    if (desc.Name == "Feet" || desc.Name == "Inch")
                    {
                        this.imperialUnitsList.Add(desc.LocalizedName);
                    }
                }
            }

            // Cleared before the base call, so UpdateDialogData is no longer blocked from then on.
            this.updatingDialogData = false;

            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// Called after the wizard page has been activated.
        /// </summary>
        /// <param name="sender">The instance that wrapped the CyWizardPage.</param>
        /// <param name="cea">The CyWizardPageSelectionCancelEventArgs object input argument pointing to the object called 
        /// when the ActivatePage function was called.</param>
        public override void OnPageActivated(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
        {
            // The wizard ends on this page exactly when the last room type option is checked.
            this.ParentWizard.CurrentPageIsLastPage = this.optsetRoomType.CheckedIndex == this.optsetRoomType.Items.Count - 1;

            // it can happen that the inserted title is inserted twice
            var title = String.Format(ResourceHelper.GetString("strTitlePages"),
                ParentWizard.WizardPages.IndexOf(this) + 1, ParentWizard.WizardPages.Count);
            // Adds the page-number prefix only when it is missing, so repeated activations don't
            // stack it.
            if (!Text.Contains(title))
            {
                base.Text = String.Format(ResourceHelper.GetString("strTitlePages"),
                    ParentWizard.WizardPages.IndexOf(this) + 1, ParentWizard.WizardPages.Count) + base.Text;
            }
        }

        /// <summary>
        /// Called after the wizard page has been deactivated.
        /// </summary>
        /// <param name="sender">The instance that wrapped the CyWizardPage.</param>
        /// <param name="cea">The CyWizardPageSelectionCancelEventArgs object input argument pointing to the object called 
        /// when the ActivatePage function was called.</param>
        public override void OnPageDeactivated(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
        {
            // Clears the last-page flag set on activation, so it doesn't carry over to other
            // pages.
            this.ParentWizard.CurrentPageIsLastPage = false;
        }

        /// <summary>
        /// Updates the data in the dialog with the data in this page. Thie will ultimately update the
        /// data group this page reflects. If <see param="updateDialogData"/> is false, update the page with
        /// the current dialog data instead of vice versa. A good implementation of this method will
        /// early escape if the data group passed in is not intended for use by this page.
        /// </summary>
        /// <param name="updateDialogData">True means update the dialog with the data from the page. Otherwise, it is vice versa.</param>
        /// <returns>An UpdateDialogDataResult code.</returns>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Calls made while this method or OnInitDialogPage is writing controls are ignored.
            if (updatingDialogData)
            {
                return UpdateDialogDataResult.Unrecognized;
            }

            var setupData = base.Data as NewProjectData;
            if (setupData == null)
            {
                return UpdateDialogDataResult.Failed;
            }

            this.updatingDialogData = true;

            // Falls back to a new NewRoofData that is not part of the dialog data, so a hall
            // construction choice written to it reaches no stored object.
            this.firstRoofData = base.Data.DialogDataObjects.OfType<NewRoofData>().FirstOrDefault()
                                 ?? new NewRoofData();

            UpdateDialogDataResult retVal;
            if (updateDialogData)
            {
                // write data from page to data group
                if (!this.chkHallConstruction.Checked)
                {
                    // Without hall construction the room type is the option index cast to the
                    // enum.
                    setupData.RoomType = (RoomType) this.optsetRoomType.CheckedIndex;
                }
                else
                {
                    // Hall construction forces a rectangular room and resets the option set to
                    // match.
                    setupData.RoomType = RoomType.Rectangle;
                    this.optsetRoomType.CheckedIndex = 0;
                }

                setupData.UseImperial = this.chkUseImperialFormat.Checked;
                setupData.ShowTerrain = this.chkTerrainVisible.Checked;
                // The free value wins when its checkbox is set; otherwise the combo index picks
                // from scales.
                if (this.chkUserScale.Checked) setupData.Scale = (float) this.numUserScale.Value;
                else setupData.Scale = this.scales[this.comboScale.SelectedIndex];

                
                // Likewise the grid size is the numeric editor value or gridSizes at the checked
                // option index, so an option must be checked whenever the user size is off.
                setupData.GridSize =
                    (float)(chkUserGridSize.Checked ? numEditGridSize.Value : gridSizes[this.optDefaultGridSize.CheckedIndex]);
                setupData.ShowGrid = this.chkGridEnabled.Checked;
                // The combo index serves as the unit id because the combo was filled in
                // description order.
                setupData.UnitId = this.comboUnits.SelectedIndex;

                if (this.firstRoofData != null)
                {
                    this.firstRoofData.IsHallConstruction = this.chkHallConstruction.Checked;
                }

                setupData.SaveSettings = this.chkSaveSettings.Checked;

                // update the unit for length measures
                Application.Settings.Unit.Units[1]
                    .SetPresentationDescription(setupData.UnitId);

                // Applies the chosen description to the application's shared length unit, not only
                // to this project's data.
                Application.Settings.Unit.Units[1].SetPresentationDescription(
                    this.comboUnits.SelectedIndex);

                // The measure properties come from the BMeasure base properties at index 0.
                var metricsProps = (MeasureProperties) Application.BaseProps.FindBaseProperties(typeof(BMeasure), 0);

                // set metrics per plugin or globally
                if (this.chkUseImperialFormat.Checked)
                {
                    // Imperial format turns on global precision in the application unit flags and
                    // global units in the measure properties; otherwise both are turned off.
                    Application.Settings.Unit.Flags |= UnitFlags.UseGlobalPrecision;
                    metricsProps.UseGlobalUnit = true;
                }
                else
                {
                    Application.Settings.Unit.Flags &= ~UnitFlags.UseGlobalPrecision;
                    metricsProps.UseGlobalUnit = false;
                }

                // Copies the flags into Unit's static Flags so they match the application
                // settings.
                Unit.Flags = Application.Settings.Unit.Flags;

                setupData.Open3DView = this.chk3DView.Checked;
                // Lets the grid-size editor refresh for the unit that was just set.
                this.numEditGridSize.OnUnitSettingsChanged();
                // Hall construction may have reset the room type above, so the last-page flag is
                // recomputed.
                this.ParentWizard.CurrentPageIsLastPage =
                    this.optsetRoomType.CheckedIndex == this.optsetRoomType.Items.Count - 1;
                retVal = UpdateDialogDataResult.Successful;
            }
            else
            {
                // write data from data group to page
                this.comboUnits.SelectedIndex = setupData.UnitId;

                // Scale example: a stored 30 is not in scales, so the combo falls back to index 2,
                // the free scale box is checked and the combo disabled.
                var index = this.scales.IndexOf(setupData.Scale);
                this.comboScale.SelectedIndex = index >= 0 ? index : 2;
                this.chkUserScale.Checked = index < 0;
                this.comboScale.Enabled = !this.chkUserScale.Checked;

                this.optsetRoomType.CheckedIndex = (int) setupData.RoomType;
                this.chkUseImperialFormat.Checked = setupData.UseImperial;
                this.chkTerrainVisible.Checked = setupData.ShowTerrain;

                // Grid example: a stored 0.3 is not in gridSizes, so option 2 (0.5) is checked,
                // the numeric editor shows 0.3 and the user grid size box is checked; a stored
                // 0.25 checks option 1 and clears the box.
                this.optDefaultGridSize.CheckedIndex = gridSizes.IndexOf(setupData.GridSize) == -1
                    ? 2
                    : gridSizes.IndexOf(setupData.GridSize);
                this.numEditGridSize.Value = setupData.GridSize;
                this.chkUserGridSize.Checked = gridSizes.IndexOf(setupData.GridSize) < 0;

                this.chk3DView.Checked = setupData.Open3DView;

                // update the hall checkbox from dialog
                if (this.firstRoofData != null)
                {
                    this.chkHallConstruction.Checked = this.firstRoofData.IsHallConstruction;
                }

                // The read direction reports SuccessfulNotParent rather than Successful.
                retVal = UpdateDialogDataResult.SuccessfulNotParent;
            }

            // Runs for both directions; after a write it echoes the scale just stored.
            this.numUserScale.Value = setupData.Scale;

            // The guard is cleared before the enable-state updates below, which write no values.
            this.updatingDialogData = false;

            // Enable states follow the final checkbox values: the grid controls only with the grid
            // on, and within them the user size editor and the preset options exclude each other.
            this.pnlGrid.Enabled = chkGridEnabled.Checked;
            if (this.pnlGrid.Enabled)
            {
                this.numEditGridSize.Enabled = this.chkUserGridSize.Checked;
                this.optDefaultGridSize.Enabled = !this.chkUserGridSize.Checked;
            }

            // The free scale and the preset combo exclude each other, room types lock during hall
            // construction, and terrain needs the 3D view.
            this.numUserScale.Enabled = this.chkUserScale.Checked;
            this.comboScale.Enabled = !this.numUserScale.Enabled;
            this.optsetRoomType.Enabled = this.firstRoofData != null && !this.firstRoofData.IsHallConstruction;
            this.chkTerrainVisible.Enabled = this.chk3DView.Checked;
            // Imperial formatting is offered only for units recorded as Feet or Inch, and this
            // needs an item selected in comboUnits.
            if (this.imperialUnitsList.Contains(comboUnits.SelectedItem.ToString()))
            {
                this.chkUseImperialFormat.Enabled = true;
            }
            else { this.chkUseImperialFormat.Enabled = false; }

            return retVal;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Only managed disposal releases the designer container, which is null when the
            // designer created none.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new ComponentResourceManager(typeof(NewProjectPage));
            var appearance1 = new Infragistics.Win.Appearance();
            var valueListItem1 = new ValueListItem();
            var valueListItem2 = new ValueListItem();
            var valueListItem3 = new ValueListItem();
            var valueListItem4 = new ValueListItem();
            var appearance2 = new Infragistics.Win.Appearance();
            var valueListItem5 = new ValueListItem();
            var valueListItem6 = new ValueListItem();
            var valueListItem7 = new ValueListItem();
            var valueListItem8 = new ValueListItem();
            var valueListItem9 = new ValueListItem();
            var valueListItem10 = new ValueListItem();
            this.pictureBox2 = new PictureBox();
            this.pictureBox4 = new PictureBox();
            this.pictureBox6 = new PictureBox();
            this.pictureBox7 = new PictureBox();
            this.pictureBox8 = new PictureBox();
            this.lblUnit = new Label();
            this.grpSettings = new GroupBox();
            this.groupBox2 = new GroupBox();
            this.chkSaveSettings = new CheckBox();
            this.groupBox3 = new GroupBox();
            this.chk3DView = new CheckBox();
            this.chkTerrainVisible = new CheckBox();
            this.groupBox1 = new GroupBox();
            this.comboUnits = new ComboBox();
            this.chkUseImperialFormat = new CheckBox();
            this.grpScale = new GroupBox();
            this.label2 = new Label();
            this.chkUserScale = new CheckBox();
            this.numUserScale = new NumericEditor();
            this.lblMeasure = new Label();
            this.comboScale = new ComboBox();
            this.grpGrid = new GroupBox();
            this.pnlGrid = new Panel();
            this.optDefaultGridSize = new UltraOptionSet();
            this.label1 = new Label();
            this.chkUserGridSize = new CheckBox();
            this.numEditGridSize = new NumericEditor();
            this.chkGridEnabled = new CheckBox();
            this.grpPlan = new GroupBox();
            this.chkHallConstruction = new CheckBox();
            this.optsetRoomType = new UltraOptionSet();
            ((ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((ISupportInitialize)(this.pictureBox4)).BeginInit();
            ((ISupportInitialize)(this.pictureBox6)).BeginInit();
            ((ISupportInitialize)(this.pictureBox7)).BeginInit();
            ((ISupportInitialize)(this.pictureBox8)).BeginInit();
            this.grpSettings.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.grpScale.SuspendLayout();
            ((ISupportInitialize)(this.numUserScale)).BeginInit();
            this.grpGrid.SuspendLayout();
            this.pnlGrid.SuspendLayout();
            ((ISupportInitialize)(this.optDefaultGridSize)).BeginInit();
            ((ISupportInitialize)(this.numEditGridSize)).BeginInit();
            this.grpPlan.SuspendLayout();
            ((ISupportInitialize)(this.optsetRoomType)).BeginInit();
            this.SuspendLayout();
            // 
            // pictureBox2
            // 
            this.pictureBox2.BackColor = Color.Transparent;
            resources.ApplyResources(this.pictureBox2, "pictureBox2");
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox4
            // 
            this.pictureBox4.BackColor = Color.Transparent;
            resources.ApplyResources(this.pictureBox4, "pictureBox4");
            this.pictureBox4.Name = "pictureBox4";
            this.pictureBox4.TabStop = false;
            // 
            // pictureBox6
            // 
            this.pictureBox6.BackColor = Color.Transparent;
            resources.ApplyResources(this.pictureBox6, "pictureBox6");
            this.pictureBox6.Name = "pictureBox6";
            this.pictureBox6.TabStop = false;
            // 
            // pictureBox7
            // 
            this.pictureBox7.BackColor = Color.Transparent;
            resources.ApplyResources(this.pictureBox7, "pictureBox7");
            this.pictureBox7.Name = "pictureBox7";
            this.pictureBox7.TabStop = false;
            // 
            // pictureBox8
            // 
            this.pictureBox8.BackColor = Color.Transparent;
            resources.ApplyResources(this.pictureBox8, "pictureBox8");
            this.pictureBox8.Name = "pictureBox8";
            this.pictureBox8.TabStop = false;
            // 
            // lblUnit
            // 
            resources.ApplyResources(this.lblUnit, "lblUnit");
            this.lblUnit.BackColor = Color.Transparent;
            this.lblUnit.Name = "lblUnit";
            // 
            // grpSettings
            // 
            this.grpSettings.BackColor = Color.Transparent;
            this.grpSettings.Controls.Add(this.groupBox2);
            this.grpSettings.Controls.Add(this.groupBox3);
            this.grpSettings.Controls.Add(this.groupBox1);
            this.grpSettings.Controls.Add(this.grpScale);
            this.grpSettings.Controls.Add(this.grpGrid);
            resources.ApplyResources(this.grpSettings, "grpSettings");
            this.grpSettings.Name = "grpSettings";
            this.grpSettings.TabStop = false;
            // 
            // groupBox2
            // 
            this.groupBox2.BackColor = Color.Transparent;
            this.groupBox2.Controls.Add(this.chkSaveSettings);
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // chkSaveSettings
            // 
            this.chkSaveSettings.BackColor = Color.Transparent;
            this.chkSaveSettings.Checked = true;
            this.chkSaveSettings.CheckState = CheckState.Checked;
            resources.ApplyResources(this.chkSaveSettings, "chkSaveSettings");
            this.chkSaveSettings.Name = "chkSaveSettings";
            this.chkSaveSettings.UseVisualStyleBackColor = false;
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.chk3DView);
            this.groupBox3.Controls.Add(this.chkTerrainVisible);
            resources.ApplyResources(this.groupBox3, "groupBox3");
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.TabStop = false;
            // 
            // chk3DView
            // 
            this.chk3DView.Checked = true;
            this.chk3DView.CheckState = CheckState.Checked;
            resources.ApplyResources(this.chk3DView, "chk3DView");
            this.chk3DView.Name = "chk3DView";
            // 
            // chkTerrainVisible
            // 
            this.chkTerrainVisible.Checked = true;
            this.chkTerrainVisible.CheckState = CheckState.Checked;
            resources.ApplyResources(this.chkTerrainVisible, "chkTerrainVisible");
            this.chkTerrainVisible.Name = "chkTerrainVisible";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.comboUnits);
            this.groupBox1.Controls.Add(this.chkUseImperialFormat);
            this.groupBox1.Controls.Add(this.lblUnit);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // comboUnits
            // 
            this.comboUnits.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboUnits.FormattingEnabled = true;
            resources.ApplyResources(this.comboUnits, "comboUnits");
            this.comboUnits.Name = "comboUnits";
            // 
            // chkUseImperialFormat
            // 
            resources.ApplyResources(this.chkUseImperialFormat, "chkUseImperialFormat");
            this.chkUseImperialFormat.Checked = true;
            this.chkUseImperialFormat.CheckState = CheckState.Checked;
            this.chkUseImperialFormat.Name = "chkUseImperialFormat";
            // 
            // grpScale
            // 
            this.grpScale.Controls.Add(this.label2);
            this.grpScale.Controls.Add(this.chkUserScale);
            this.grpScale.Controls.Add(this.numUserScale);
            this.grpScale.Controls.Add(this.lblMeasure);
            this.grpScale.Controls.Add(this.comboScale);
            resources.ApplyResources(this.grpScale, "grpScale");
            this.grpScale.Name = "grpScale";
            this.grpScale.TabStop = false;
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.BackColor = Color.Transparent;
            this.label2.Name = "label2";
            // 
            // chkUserScale
            // 
            resources.ApplyResources(this.chkUserScale, "chkUserScale");
            this.chkUserScale.Name = "chkUserScale";
            // 
            // numUserScale
            // 
            this.numUserScale.BackColor = Color.Transparent;
            resources.ApplyResources(this.numUserScale, "numUserScale");
            this.numUserScale.LabelVisibility = LabelVisibility.Hidden;
            this.numUserScale.MaxValue = 200d;
            this.numUserScale.Name = "numUserScale";
            this.numUserScale.Value = 20d;
            // 
            // lblMeasure
            // 
            resources.ApplyResources(this.lblMeasure, "lblMeasure");
            this.lblMeasure.BackColor = Color.Transparent;
            this.lblMeasure.Name = "lblMeasure";
            // 
            // comboScale
            // 
            this.comboScale.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboScale.FormattingEnabled = true;
            this.comboScale.Items.AddRange(new object[]
            {
                resources.GetString("comboScale.Items"),
                resources.GetString("comboScale.Items1"),
                resources.GetString("comboScale.Items2"),
                resources.GetString("comboScale.Items3"),
                resources.GetString("comboScale.Items4"),
                resources.GetString("comboScale.Items5"),
                resources.GetString("comboScale.Items6"),
                resources.GetString("comboScale.Items7"),
                resources.GetString("comboScale.Items8")
            });
            resources.ApplyResources(this.comboScale, "comboScale");
            this.comboScale.Name = "comboScale";
            // 
            // grpGrid
            // 
            this.grpGrid.Controls.Add(this.pnlGrid);
            this.grpGrid.Controls.Add(this.chkGridEnabled);
            resources.ApplyResources(this.grpGrid, "grpGrid");
            this.grpGrid.Name = "grpGrid";
            this.grpGrid.TabStop = false;
            // 
            // pnlGrid
            // 
            this.pnlGrid.Controls.Add(this.optDefaultGridSize);
            this.pnlGrid.Controls.Add(this.label1);
            this.pnlGrid.Controls.Add(this.chkUserGridSize);
            this.pnlGrid.Controls.Add(this.numEditGridSize);
            resources.ApplyResources(this.pnlGrid, "pnlGrid");
            this.pnlGrid.Name = "pnlGrid";
            // 
            // optDefaultGridSize
            // 
            appearance1.BackColorDisabled = Color.Transparent;
            appearance1.BackColorDisabled2 = Color.Transparent;
            this.optDefaultGridSize.Appearance = appearance1;
            this.optDefaultGridSize.BorderStyle = UIElementBorderStyle.None;
            valueListItem1.DataValue = "Default Item";
            resources.ApplyResources(valueListItem1, "valueListItem1");
            valueListItem1.ForceApplyResources = "";
            valueListItem2.DataValue = "ValueListItem1";
            resources.ApplyResources(valueListItem2, "valueListItem2");
            valueListItem2.ForceApplyResources = "";
            valueListItem3.DataValue = "ValueListItem2";
            resources.ApplyResources(valueListItem3, "valueListItem3");
            valueListItem3.ForceApplyResources = "";
            valueListItem4.DataValue = "ValueListItem3";
            resources.ApplyResources(valueListItem4, "valueListItem4");
            valueListItem4.ForceApplyResources = "";
            this.optDefaultGridSize.Items.AddRange(new ValueListItem[]
            {
                valueListItem1,
                valueListItem2,
                valueListItem3,
                valueListItem4
            });
            this.optDefaultGridSize.ItemSpacingHorizontal = 10;
            resources.ApplyResources(this.optDefaultGridSize, "optDefaultGridSize");
            this.optDefaultGridSize.Name = "optDefaultGridSize";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.BackColor = Color.Transparent;
            this.label1.Name = "label1";
            // 
            // chkUserGridSize
            // 
            resources.ApplyResources(this.chkUserGridSize, "chkUserGridSize");
            this.chkUserGridSize.Name = "chkUserGridSize";
            // 
            // numEditGridSize
            // 
            this.numEditGridSize.BackColor = Color.Transparent;
            resources.ApplyResources(this.numEditGridSize, "numEditGridSize");
            this.numEditGridSize.MaxValue = 200d;
            this.numEditGridSize.Name = "numEditGridSize";
            this.numEditGridSize.Value = 0.5;
            this.numEditGridSize.ValueType = NumericValueType.Length;
            // 
            // chkGridEnabled
            // 
            this.chkGridEnabled.Checked = true;
            this.chkGridEnabled.CheckState = CheckState.Checked;
            resources.ApplyResources(this.chkGridEnabled, "chkGridEnabled");
            this.chkGridEnabled.Name = "chkGridEnabled";
            // 
            // grpPlan
            // 
            this.grpPlan.BackColor = Color.Transparent;
            this.grpPlan.Controls.Add(this.chkHallConstruction);
            this.grpPlan.Controls.Add(this.optsetRoomType);
            this.grpPlan.Controls.Add(this.pictureBox2);
            this.grpPlan.Controls.Add(this.pictureBox8);
            this.grpPlan.Controls.Add(this.pictureBox4);
            this.grpPlan.Controls.Add(this.pictureBox7);
            this.grpPlan.Controls.Add(this.pictureBox6);
            this.grpPlan.FlatStyle = FlatStyle.Flat;
            resources.ApplyResources(this.grpPlan, "grpPlan");
            this.grpPlan.Name = "grpPlan";
            this.grpPlan.TabStop = false;
            // 
            // chkHallConstruction
            // 
            resources.ApplyResources(this.chkHallConstruction, "chkHallConstruction");
            this.chkHallConstruction.Name = "chkHallConstruction";
            // 
            // optsetRoomType
            // 
            appearance2.BackColorDisabled = Color.Transparent;
            appearance2.BackColorDisabled2 = Color.Transparent;
            this.optsetRoomType.Appearance = appearance2;
            this.optsetRoomType.BorderStyle = UIElementBorderStyle.None;
            this.optsetRoomType.GlyphInfo = UIElementDrawParams.StandardRadioButtonGlyphInfo;
            valueListItem5.DataValue = "Default Item";
            resources.ApplyResources(valueListItem5, "valueListItem5");
            valueListItem5.ForceApplyResources = "";
            valueListItem6.DataValue = "ValueListItem1";
            resources.ApplyResources(valueListItem6, "valueListItem6");
            valueListItem6.ForceApplyResources = "";
            valueListItem7.DataValue = "ValueListItem2";
            resources.ApplyResources(valueListItem7, "valueListItem7");
            valueListItem7.ForceApplyResources = "";
            valueListItem8.DataValue = "ValueListItem4";
            resources.ApplyResources(valueListItem8, "valueListItem8");
            valueListItem8.ForceApplyResources = "";
            valueListItem9.DataValue = "ValueListItem3";
            resources.ApplyResources(valueListItem9, "valueListItem9");
            valueListItem9.ForceApplyResources = "";
            valueListItem10.DataValue = "ValueListItem5";
            resources.ApplyResources(valueListItem10, "valueListItem10");
            valueListItem10.ForceApplyResources = "";
            this.optsetRoomType.Items.AddRange(new ValueListItem[]
            {
                valueListItem5,
                valueListItem6,
                valueListItem7,
                valueListItem8,
                valueListItem9,
                valueListItem10
            });
            this.optsetRoomType.ItemSpacingVertical = 21;
            resources.ApplyResources(this.optsetRoomType, "optsetRoomType");
            this.optsetRoomType.Name = "optsetRoomType";
            this.optsetRoomType.UseFlatMode = DefaultableBoolean.True;
            // 
            // NewProjectPage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = Color.White;
            this.Controls.Add(this.grpPlan);
            this.Controls.Add(this.grpSettings);
            this.Name = "NewProjectPage";
            ((ISupportInitialize)(this.pictureBox2)).EndInit();
            ((ISupportInitialize)(this.pictureBox4)).EndInit();
            ((ISupportInitialize)(this.pictureBox6)).EndInit();
            ((ISupportInitialize)(this.pictureBox7)).EndInit();
            ((ISupportInitialize)(this.pictureBox8)).EndInit();
            this.grpSettings.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.groupBox3.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.grpScale.ResumeLayout(false);
            this.grpScale.PerformLayout();
            ((ISupportInitialize)(this.numUserScale)).EndInit();
            this.grpGrid.ResumeLayout(false);
            this.pnlGrid.ResumeLayout(false);
            this.pnlGrid.PerformLayout();
            ((ISupportInitialize)(this.optDefaultGridSize)).EndInit();
            ((ISupportInitialize)(this.numEditGridSize)).EndInit();
            this.grpPlan.ResumeLayout(false);
            ((ISupportInitialize)(this.optsetRoomType)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
