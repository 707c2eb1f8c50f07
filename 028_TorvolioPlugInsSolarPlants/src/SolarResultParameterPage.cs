/*
 * A dialog page that edits the solar yield, system-loss and locale-specific reimbursement settings
 * of a SolarResultProperties object held in Data. Controls are built either at once or later: the
 * preInitialize constructor reads only the page size and title, and PostInitialize builds the
 * controls afterwards. OnInitDialogPage fills the locale list and creates the reimbursement editor
 * for the stored locale. UpdateDialogData copies values between controls and data in either
 * direction and recomputes the results. The shared updatingDialogData flag makes every handler
 * here ignore control changes made by code, and picking a new locale swaps in default
 * reimbursement data and a matching editor.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Resources;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolarPlants
{
    public partial class SolarResultParameterPage : CyUserDialogPage
    {
        /// <summary>
        /// Locale-specific reimbursement editor from SolarReimbursementData.CreateParamsControl;
        /// its TheControl is the only child placed in paramsPanel, and it stays null when the data
        /// supplies no editor.
        /// </summary>
        private ISolarParamsControl _solarParamsControl;
        private GroupBox grpReimbursement;
        private IContainer components;
        private GroupBox grpYield;
        private Label lblRegionalSolarYield;
        private CyGUI.Controls.NumericEditor numRegionalSolarYield;
        private Label lblYieldUnit;
        private GroupBox grpSystemLosses;
        private Label lblPerformanceRatio;
        private NumericEditor numPerformanceRatio;
        private NumericEditor numInverterEfficiency;
        private NumericEditor numCommonLosses;
        private Label lblCommonLosses;
        private SolarYieldDropDownButton solarYieldDropDownButton;
        private Label lblSolarYieldButton;
        private Panel paramsPanel;
        private Label lblLocale;
        private UniqueStringObjectComboBox cboLocale;
        private Label lblCommonLossesDescription;
        private Label lblInverterEfficiency;

        /// <summary>
        /// Builds the full layout right away, the same as passing false.
        /// </summary>
        public SolarResultParameterPage() 
            : this(false)
        {
        }

        /// <summary>
        /// With preInitialize true no controls are created; only the resource size and title are
        /// stored, so the host can size and name the page before PostInitialize builds it.
        /// </summary>
        public SolarResultParameterPage(bool preInitialize)
        {
            if (preInitialize)
            {
                preInitialized = true;
                
                ResourceManager res = new ResourceManager(typeof(SolarResultParameterPage));
                preInitSize = (Size)res.GetObject("$this.Size");
                preInitText = res.GetString("$this.Text");
            }
            else
            {
                InitializeLayout();
            }
        }

        /// <summary>
        /// Disposes the component container only on explicit disposal, then lets the base class
        /// release the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                components?.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Returns right after the base call when Data is not a SolarResultProperties, leaving the
        /// locale list unfilled.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            base.OnInitDialogPage(sender, e);
            SolarResultProperties data = Data as SolarResultProperties;
            if (data == null)
            {
                return;
            }

            SolarData.InitializeComboBox(cboLocale);
            // ToList takes a copy first, because removing from Items while the lazy OfType/Where
            // query still enumerates it would break the enumeration; entries with a null or empty
            // Name are dropped.
            foreach (var unusedItem in cboLocale.Items.OfType<SolarData>().Where(a => (string.IsNullOrEmpty(a.Name))).ToList())
            {
                cboLocale.Items.Remove(unusedItem);
            }
            // The first remaining entry stays selected when there is no ReimbursementData to
            // choose a locale from.
            cboLocale.SelectedIndex = 0;
            if (data.ReimbursementData != null)
            {
                // The flag keeps the SelectedIdentifier change from running OnLocaleChanged, which
                // would otherwise replace the stored data with defaults; finally clears it even if
                // the editor setup throws.
                updatingDialogData = true;
                try
                {
                    cboLocale.SelectedIdentifier = data.ReimbursementData.Locale;
                    // The drop-down button gets the same locale as the combo box.
                    solarYieldDropDownButton.Locale = data.ReimbursementData.Locale;
                    SetupReimbursementData(data.ReimbursementData);
                }
                finally
                {
                    updatingDialogData = false;
                }
            }
        }

        /// <summary>
        /// true copies controls into data and recomputes; false loads data into controls. Results:
        /// Empty on re-entry, Failed without data, Updated or AllValuesTransfered on success, and
        /// PostExecute if an exception was caught.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
            {
                return UpdateDialogDataResult.Empty;
            }

            SolarResultProperties data = Data as SolarResultProperties;
            if (data == null)
            {
                return UpdateDialogDataResult.Failed;
            }
            UpdateDialogDataResult updateDialogDataResult = UpdateDialogDataResult.PostExecute;

            updatingDialogData = true;
            try
            {
                if (updateDialogData)
                {
                    // Only the three editable values are written back; the read-only performance
                    // ratio box is refreshed from data instead.
                    data.RegionalSolarYields = numRegionalSolarYield.Value;
                    data.CommonLosses = numCommonLosses.Value;
                    data.InverterEfficiency = numInverterEfficiency.Value;
                    numPerformanceRatio.Value = data.PerformanceRatio;
                    // The reimbursement editor writes its own fields into ReimbursementData before
                    // the recomputation below reads them.
                    _solarParamsControl?.UpdateDialogData(true, data.ReimbursementData);
                    
                    // Initialize(false) runs before Compute(true) on the updated values.
                    data.Initialize(false);
                    data.Compute(true);

                    // The Update event is raised only after Compute, so listeners see the
                    // recomputed results.
                    data.InvokeEvent(DialogDataEventType.Update, null, EventArgs.Empty);
                    updateDialogDataResult = UpdateDialogDataResult.Updated;
                }
                else
                {
                    // With the flag set, change events raised by these assignments return early in
                    // this class's handlers instead of writing values back.
                    numRegionalSolarYield.Value = data.RegionalSolarYields;
                    // The button is kept in step with the numeric box so both show the same yield.
                    solarYieldDropDownButton.SolarYield = data.RegionalSolarYields;
                    numCommonLosses.Value = data.CommonLosses;
                    numInverterEfficiency.Value = data.InverterEfficiency;
                    numPerformanceRatio.Value = data.PerformanceRatio;
                    _solarParamsControl?.UpdateDialogData(false, data.ReimbursementData);

                    updateDialogDataResult = UpdateDialogDataResult.AllValuesTransfered;
                }
            }
            catch (Exception ex)
            {
                // Errors are logged and not rethrown; the result stays PostExecute and finally
                // still clears the flag.
                Logging.Log(this, ex);
            }
            finally
            {
                updatingDialogData = false;
            }

            return updateDialogDataResult;
        }

        /// <summary>
        /// CreateParamsControl may return null, in which case no handler is attached and
        /// paramsPanel stays empty.
        /// </summary>
        private void SetupReimbursementData(SolarReimbursementData reimbursementData)
        {
            _solarParamsControl = reimbursementData.CreateParamsControl();
            if (_solarParamsControl != null)
            {
                // Subscribed before OnInitDialog, so changes raised during initialisation already
                // reach OnSolarReimbursementChanged, where the flag filters them.
                _solarParamsControl.SolarReimbursementChanged += OnSolarReimbursementChanged;

                paramsPanel.Controls.Add(_solarParamsControl.TheControl);
                _solarParamsControl.OnInitDialog(reimbursementData);
            }
        }

        /// <summary>
        /// Acts only on a real locale change: with locale A stored and B picked, defaults for B
        /// replace the data and the editor; re-picking A, or having no SolarData selected, only
        /// raises the notification.
        /// </summary>
        private void OnLocaleChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
            {
                return;
            }

            SolarResultProperties data = Data as SolarResultProperties;
            if (data == null)
            {
                return;
            }

            SolarData localeData = cboLocale.SelectedObject as SolarData;
            if (localeData != null &&
                (data.ReimbursementData == null || !localeData.Identifier.Equals(data.ReimbursementData.Locale)))
            {
                var defaultData = SolarReimbursementData.CreateDefaultData(localeData.Identifier);
                if (defaultData == null)
                {
                    // When no defaults exist for the locale, the previous ReimbursementData and the
                    // old editor are kept, and no change notification is raised.
                    return;
                }
                // The old ReimbursementData object is dropped; values entered for the previous
                // locale are not carried over.
                data.ReimbursementData = defaultData;
                // The locale is set explicitly on the default data so later comparisons in this
                // handler match the combo box identifier.
                data.ReimbursementData.Locale = localeData.Identifier;
                solarYieldDropDownButton.Locale = data.ReimbursementData.Locale;

                if (_solarParamsControl != null)
                {
                    // Detached before disposal so the discarded editor can no longer raise changes
                    // on this page.
                    _solarParamsControl.SolarReimbursementChanged -= OnSolarReimbursementChanged;
                    _solarParamsControl.TheControl.Dispose();
                }

                // The panel is emptied before the new editor is added, so only one editor is ever
                // shown.
                paramsPanel.Controls.Clear();
                SetupReimbursementData(data.ReimbursementData);
                // Loads the fresh default values into the new editor, the data-to-controls
                // direction.
                _solarParamsControl?.UpdateDialogData(false, data.ReimbursementData);
            }
            // Reached on every non-ignored selection, whether or not the locale changed, but
            // skipped when no defaults exist.
            OnNonVisualParamChanged(sender, e);
        }

        /// <summary>
        /// Forwards edits made in the reimbursement editor as a non-visual parameter change, unless
        /// the page is loading values itself.
        /// </summary>
        private void OnSolarReimbursementChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
            {
                return;
            }
            OnNonVisualParamChanged(sender, e);
        }

        /// <summary>
        /// Copies a yield chosen from the drop-down button into the numeric box so the next
        /// UpdateDialogData(true) stores it, then flags the page as changed.
        /// </summary>
        private void OnYieldDataChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
            {
                return;
            }

            numRegionalSolarYield.Value = solarYieldDropDownButton.SolarYield;
            OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Completes the deferred construction of the preInitialize constructor after the base
        /// post-initialisation.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();
            InitializeLayout();
        }

        /// <summary>
        /// Creates and wires all controls; it must run before OnInitDialogPage or UpdateDialogData,
        /// which dereference these fields. Layout and ISupportInitialize processing stay suspended
        /// until every property has been set.
        /// </summary>
        private void InitializeLayout()
        {
            // Localized positions, sizes and texts come from the page's resources through
            // ApplyResources.
            ComponentResourceManager resources = new ComponentResourceManager(typeof(SolarResultParameterPage));
            grpReimbursement = new GroupBox();
            paramsPanel = new Panel();
            grpYield = new GroupBox();
            lblSolarYieldButton = new Label();
            solarYieldDropDownButton = new SolarYieldDropDownButton();
            lblYieldUnit = new Label();
            numRegionalSolarYield = new NumericEditor();
            lblRegionalSolarYield = new Label();
            grpSystemLosses = new GroupBox();
            lblCommonLossesDescription = new Label();
            lblPerformanceRatio = new Label();
            numPerformanceRatio = new NumericEditor();
            numInverterEfficiency = new NumericEditor();
            numCommonLosses = new NumericEditor();
            lblCommonLosses = new Label();
            lblInverterEfficiency = new Label();
            lblLocale = new Label();
            cboLocale = new UniqueStringObjectComboBox();
            grpReimbursement.SuspendLayout();
            grpYield.SuspendLayout();
            ((ISupportInitialize)numRegionalSolarYield).BeginInit();
            grpSystemLosses.SuspendLayout();
            ((ISupportInitialize)numPerformanceRatio).BeginInit();
            ((ISupportInitialize)numInverterEfficiency).BeginInit();
            ((ISupportInitialize)numCommonLosses).BeginInit();
            ((ISupportInitialize)this).BeginInit();
            SuspendLayout();
            // 
            // grpReimbursement
            // 
            grpReimbursement.Controls.Add(this.paramsPanel);
            resources.ApplyResources(this.grpReimbursement, "grpReimbursement");
            this.grpReimbursement.Name = "grpReimbursement";
            this.grpReimbursement.TabStop = false;
            // 
            // paramsPanel
            // 
            resources.ApplyResources(this.paramsPanel, "paramsPanel");
            this.paramsPanel.Name = "paramsPanel";
            // 
            // grpYield
            // 
            grpYield.Controls.Add(this.lblSolarYieldButton);
            grpYield.Controls.Add(this.solarYieldDropDownButton);
            grpYield.Controls.Add(this.lblYieldUnit);
            grpYield.Controls.Add(this.numRegionalSolarYield);
            grpYield.Controls.Add(this.lblRegionalSolarYield);
            resources.ApplyResources(this.grpYield, "grpYield");
            this.grpYield.Name = "grpYield";
            this.grpYield.TabStop = false;
            // 
            // lblSolarYieldButton
            // 
            resources.ApplyResources(this.lblSolarYieldButton, "lblSolarYieldButton");
            this.lblSolarYieldButton.Name = "lblSolarYieldButton";
            // 
            // solarYieldDropDownButton
            // 
            this.solarYieldDropDownButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control;
            this.solarYieldDropDownButton.FlatAppearance.BorderSize = 0;
            this.solarYieldDropDownButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.Control;
            this.solarYieldDropDownButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control;
            resources.ApplyResources(this.solarYieldDropDownButton, "solarYieldDropDownButton");
            this.solarYieldDropDownButton.Name = "solarYieldDropDownButton";
            this.solarYieldDropDownButton.SplitButton = false;
            this.solarYieldDropDownButton.UseVisualStyleBackColor = true;
            // Event handlers are attached here, so they exist only once the layout has been built.
            this.solarYieldDropDownButton.SolarYieldChanged += OnYieldDataChanged;
            // 
            // lblYieldUnit
            // 
            resources.ApplyResources(this.lblYieldUnit, "lblYieldUnit");
            this.lblYieldUnit.Name = "lblYieldUnit";
            // 
            // numRegionalSolarYield
            // 
            numRegionalSolarYield.BackColor = Color.Transparent;
            this.numRegionalSolarYield.LabelWidth = 56;
            resources.ApplyResources(this.numRegionalSolarYield, "numRegionalSolarYield");
            // Upper input limit of 1E+07 for the regional yield in kWh/kWp.
            this.numRegionalSolarYield.MaxValue = 1E+07D;
            this.numRegionalSolarYield.Name = "numRegionalSolarYield";
            this.numRegionalSolarYield.ValueType = NumericValueType.KWhPerKWp;
            this.numRegionalSolarYield.ValueChanged += OnDialogPageChanged;
            // 
            // lblRegionalSolarYield
            // 
            resources.ApplyResources(this.lblRegionalSolarYield, "lblRegionalSolarYield");
            this.lblRegionalSolarYield.Name = "lblRegionalSolarYield";
            // 
            // grpSystemLosses
            // 
            grpSystemLosses.Controls.Add(this.lblCommonLossesDescription);
            grpSystemLosses.Controls.Add(this.lblPerformanceRatio);
            grpSystemLosses.Controls.Add(this.numPerformanceRatio);
            grpSystemLosses.Controls.Add(this.numInverterEfficiency);
            grpSystemLosses.Controls.Add(this.numCommonLosses);
            grpSystemLosses.Controls.Add(this.lblCommonLosses);
            grpSystemLosses.Controls.Add(this.lblInverterEfficiency);
            resources.ApplyResources(this.grpSystemLosses, "grpSystemLosses");
            this.grpSystemLosses.Name = "grpSystemLosses";
            this.grpSystemLosses.TabStop = false;
            // 
            // lblCommonLossesDescription
            // 
            resources.ApplyResources(this.lblCommonLossesDescription, "lblCommonLossesDescription");
            this.lblCommonLossesDescription.Name = "lblCommonLossesDescription";
            // 
            // lblPerformanceRatio
            // 
            resources.ApplyResources(this.lblPerformanceRatio, "lblPerformanceRatio");
            this.lblPerformanceRatio.Name = "lblPerformanceRatio";
            // 
            // numPerformanceRatio
            // 
            numPerformanceRatio.BackColor = Color.Transparent;
            // Display-only and not wired to ValueChanged; its value always comes from
            // data.PerformanceRatio.
            this.numPerformanceRatio.Editable = false;
            resources.ApplyResources(this.numPerformanceRatio, "numPerformanceRatio");
            this.numPerformanceRatio.Name = "numPerformanceRatio";
            this.numPerformanceRatio.ValueType = NumericValueType.Ratio;
            // 
            // numInverterEfficiency
            // 
            numInverterEfficiency.BackColor = Color.Transparent;
            resources.ApplyResources(this.numInverterEfficiency, "numInverterEfficiency");
            // Efficiency and common losses are ratios capped at 1.
            this.numInverterEfficiency.MaxValue = 1D;
            this.numInverterEfficiency.Name = "numInverterEfficiency";
            this.numInverterEfficiency.ValueType = NumericValueType.Ratio;
            // Edits to the two ratio boxes and the yield box only mark the page changed; data is
            // written in UpdateDialogData(true).
            this.numInverterEfficiency.ValueChanged += OnDialogPageChanged;
            // 
            // numCommonLosses
            // 
            numCommonLosses.BackColor = Color.Transparent;
            resources.ApplyResources(this.numCommonLosses, "numCommonLosses");
            this.numCommonLosses.MaxValue = 1D;
            this.numCommonLosses.Name = "numCommonLosses";
            this.numCommonLosses.ValueType = NumericValueType.Ratio;
            this.numCommonLosses.ValueChanged += OnDialogPageChanged;
            // 
            // lblCommonLosses
            // 
            resources.ApplyResources(this.lblCommonLosses, "lblCommonLosses");
            this.lblCommonLosses.Name = "lblCommonLosses";
            // 
            // lblInverterEfficiency
            // 
            resources.ApplyResources(this.lblInverterEfficiency, "lblInverterEfficiency");
            this.lblInverterEfficiency.Name = "lblInverterEfficiency";
            // 
            // lblLocale
            // 
            resources.ApplyResources(this.lblLocale, "lblLocale");
            this.lblLocale.Name = "lblLocale";
            // 
            // cboLocale
            // 
            this.cboLocale.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboLocale.FormattingEnabled = true;
            resources.ApplyResources(this.cboLocale, "cboLocale");
            this.cboLocale.Name = "cboLocale";
            // SelectedIndexChanged also fires on selections made by code, which is why
            // OnInitDialogPage sets the flag around SelectedIdentifier.
            this.cboLocale.SelectedIndexChanged += OnLocaleChanged;
            // 
            // SolarResultParameterPage
            // 
            Controls.Add(this.lblLocale);
            Controls.Add(this.cboLocale);
            Controls.Add(this.grpSystemLosses);
            Controls.Add(this.grpYield);
            Controls.Add(this.grpReimbursement);
            this.Name = "SolarResultParameterPage";
            // The "$this" resources hold the same size and title that the preInitialize
            // constructor reads up front.
            resources.ApplyResources(this, "$this");
            // Layout is resumed from the inner group boxes outward, the page last, after every
            // child has been added and configured.
            grpReimbursement.ResumeLayout(false);
            grpYield.ResumeLayout(false);
            grpYield.PerformLayout();
            ((ISupportInitialize)numRegionalSolarYield).EndInit();
            grpSystemLosses.ResumeLayout(false);
            grpSystemLosses.PerformLayout();
            ((ISupportInitialize)numPerformanceRatio).EndInit();
            ((ISupportInitialize)numInverterEfficiency).EndInit();
            ((ISupportInitialize)numCommonLosses).EndInit();
            ((ISupportInitialize)this).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
