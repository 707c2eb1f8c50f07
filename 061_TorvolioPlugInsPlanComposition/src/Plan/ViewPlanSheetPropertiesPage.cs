/*
 * Shows and edits a ViewPlanSheetProperties object: how the sheet size is defined, the size
 * itself, the printer and page settings, and the border display. The page keeps its own copies of
 * the printer and page settings and a table of sixteen fixed sizes in meters. UpdateDialogData
 * either fills the controls from the Data object or writes them back into it, picking the size
 * source from whichever radio button is checked. rbtFreeDimensions_CheckedChanged enables only the
 * inputs for the chosen source, and btnSelectPrinter_Click replaces the held settings through a
 * page setup dialog. Control changes are reported through OnDialogPageChanged and border line
 * changes through OnNonVisualParamChanged.
 */
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Infragistics.Win.Misc;
using System;
using System.Drawing.Printing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Resources;
using System.Drawing;

namespace Torvolio.PlugIns.PlanComposition.Plan
{
    /// <summary>
    /// Dialog Page to modify the properties of a <see cref="BViewPlanSheet"/> object.
    /// </summary>
    public class ViewPlanSheetPropertiesPage : CyUserDialogPage
    {
        #region Windows Form Designer generated code

        private UltraGroupBox grpSheetDimensions;
        private RadioButton rbtPrinterDefined;
        private RadioButton rbtFreeDimensions;
        private RadioButton rbtISO;
        private NumericEditor numHeight;
        private NumericEditor numWidth;
        private Label lblWidth;
        private Label lblHeight;
        private ComboBox cboISOFormats;
        private UltraButton btnSelectPrinter;

        private IContainer components;

        private UltraGroupBox grpSheetBorder;
        private CheckBox chkShowSheet;
        private Label lblLineStyle;
        private LinePropertiesPreview linePropertiesPreview1;
        #endregion
        /// <summary>
        /// Hands the page's settings to the page setup dialog and receives the user's choice back
        /// from it.
        /// </summary>
        private PrintDocument printDoc;
        /// <summary>
        /// Printer and page settings held by the page; they are written to the Data object on every
        /// write-back and replaced from it, when non-null, as the page is filled.
        /// </summary>
        private PrinterSettings preferences;
        private PageSettings pageSettings;
        /// <summary>
        /// Working size shared by the write-back branches; after a write-back it holds the stored
        /// SheetSize.
        /// </summary>
        private SizeF sheetSize;

        /// <summary>
        /// Width and height in meters for each of the sixteen cboISOFormats items, by index; each
        /// size appears first wide, then tall, and each pair has half the area of the one before.
        /// </summary>
        private SizeF[] sizeValues = new SizeF[16];

        /// <summary>
        /// Constructor
        /// </summary>
        public ViewPlanSheetPropertiesPage()
            : this(false)
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="preInitialize">
        /// Initializes the components if false.
        /// </param>
        public ViewPlanSheetPropertiesPage(bool preInitialize)
        {
            // With preInitialize set, no controls are created; only the page size and title are
            // read from the resources into the base class fields.
            if (preInitialize)
            {
                preInitialized = true;
                ResourceManager res = new ResourceManager(typeof(ViewPlanSheetPropertiesPage));
                preInitSize = (Size)res.GetObject("$this.Size");
                preInitText = res.GetString("$this.Text");
            }
            else
            {
                InitializeComponent();
            }
            sizeValues[0] = new SizeF(2.378f, 1.682f);
            sizeValues[1] = new SizeF(1.682f, 2.378f);
            sizeValues[2] = new SizeF(1.682f, 1.189f);
            sizeValues[3] = new SizeF(1.189f, 1.682f);
            sizeValues[4] = new SizeF(1.189f, 0.841f);
            sizeValues[5] = new SizeF(0.841f, 1.189f);
            sizeValues[6] = new SizeF(0.841f, 0.594f);
            sizeValues[7] = new SizeF(0.594f, 0.841f);
            sizeValues[8] = new SizeF(0.594f, 0.420f);
            sizeValues[9] = new SizeF(0.420f, 0.594f);
            sizeValues[10] = new SizeF(0.420f, 0.297f);
            sizeValues[11] = new SizeF(0.297f, 0.420f);
            sizeValues[12] = new SizeF(0.297f, 0.210f);
            sizeValues[13] = new SizeF(0.210f, 0.297f);
            sizeValues[14] = new SizeF(0.210f, 0.148f);
            sizeValues[15] = new SizeF(0.148f, 0.210f);
            // A fresh PrintDocument supplies starting printer and page settings until
            // UpdateDialogData loads those of the Data object.
            printDoc = new PrintDocument();
            preferences = printDoc.PrinterSettings;
            pageSettings = printDoc.DefaultPageSettings;
        }


        #region Windows Form Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">
        /// 	<see langword="true"/> if managed resources should be disposed; otherwise, <see langword="false"/>.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        /// <summary>
        /// Updates the Dialog Page and Dialog Data depending on the parameter updateDialogData and the need for updating.
        /// </summary>
        /// <param name="updateDialogData">
        /// Specifies the way to update. If <see langword="true"/> then the <see cref="ViewPlanSheetProperties"/>
        /// object will be filled with the values from the dialog controls.
        /// If <see langword="false"/> then the dialog controls will be filled with the values of
        /// the <see cref="ViewPlanSheetProperties"/> object.
        /// </param>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A call arriving while an update runs returns at once, since the control assignments
            // below can raise change events that report back to the dialog.
            if (updatingDialogData)
                return UpdateDialogDataResult.WaitingForCompletion;

            ViewPlanSheetProperties props = Data as ViewPlanSheetProperties;
            if (props == null)
                return UpdateDialogDataResult.Failed;

            updatingDialogData = true;

            UpdateDialogDataResult result;
            if (updateDialogData)
            {
                if (rbtISO.Checked)
                {
                    props.FormatDefinedBy = ViewPlanSheetProperties.DefinitionSource.ISOFormats;
                    // With no ISO item selected, the stored SheetSize is left as it was and only
                    // the source changes.
                    if (cboISOFormats.SelectedIndex >= 0)
                        props.SheetSize = sizeValues[cboISOFormats.SelectedIndex];
                }
                else if (rbtPrinterDefined.Checked)
                {
                    props.FormatDefinedBy = ViewPlanSheetProperties.DefinitionSource.Printer;
                    // PrintableArea is in hundredths of an inch: dividing by 100 gives inches,
                    // multiplying by 25.4 gives millimeters, and dividing by 1000 gives meters.
                    // E.g. 827 becomes 8.27 in, then 210.058 mm, then about 0.210 m.
                    sheetSize.Width = pageSettings.PrintableArea.Width / 100 * 25.4f / 1000;
                    sheetSize.Height = pageSettings.PrintableArea.Height / 100 * 25.4f / 1000;
                    // For landscape pages the two values are swapped, so a 0.210 by 0.297 area is
                    // stored as 0.297 by 0.210.
                    if (pageSettings.Landscape)
                    {
                        float tmp = sheetSize.Width;
                        sheetSize.Width = sheetSize.Height;
                        sheetSize.Height = tmp;
                    }
                    props.SheetSize = sheetSize;
                }
                else if (rbtFreeDimensions.Checked)
                {
                    props.FormatDefinedBy = ViewPlanSheetProperties.DefinitionSource.Free;
                    sheetSize.Width = (float)numWidth.Value;
                    sheetSize.Height = (float)numHeight.Value;
                    props.SheetSize = sheetSize;
                }
                // Always written, whatever the source; the properties' setters ignore null.
                props.PrinterSettings = preferences;
                props.PageSettings = pageSettings;
                props.ShowSheet = chkShowSheet.Checked;
                sheetSize = props.SheetSize;
                // For printer and free sizes the combo box is set to the ISO entry of the same
                // size, found by exact float equality, or cleared when none is equal; e.g. a free
                // size of 0.297 by 0.210 selects index 12.
                if (props.FormatDefinedBy != ViewPlanSheetProperties.DefinitionSource.ISOFormats)
                {
                    cboISOFormats.SelectedIndex = -1;
                    for (int i = 0; i < sizeValues.Length; i++)
                    {
                        if (sheetSize == sizeValues[i])
                        {
                            cboISOFormats.SelectedIndex = i;
                            break;
                        }
                    }
                }
                // Shows the stored size in the editors, so a printer or ISO size becomes the
                // starting point for free entry.
                numWidth.Value = sheetSize.Width;
                numHeight.Value = sheetSize.Height;
                result = UpdateDialogDataResult.ValueChanged;
            }
            else
            {
                // Cleared first so a size without an exact table match leaves no item selected.
                cboISOFormats.SelectedIndex = -1;
                SizeF tmp = props.SheetSize;
                numWidth.Value = tmp.Width;
                numHeight.Value = tmp.Height;
                for (int i = 0; i < sizeValues.Length; i++)
                {
                    if (tmp == sizeValues[i])
                    {
                        cboISOFormats.SelectedIndex = i;
                        break;
                    }
                }
                if (props.FormatDefinedBy == ViewPlanSheetProperties.DefinitionSource.ISOFormats)
                {
                    rbtISO.Checked = true;
                    // The handler is called directly so the enabled controls match the source even
                    // when Checked did not change and no CheckedChanged event fires.
                    rbtFreeDimensions_CheckedChanged(rbtISO, new EventArgs());
                }
                else if (props.FormatDefinedBy == ViewPlanSheetProperties.DefinitionSource.Printer)
                {
                    rbtPrinterDefined.Checked = true;
                    rbtFreeDimensions_CheckedChanged(rbtPrinterDefined, new EventArgs());
                }
                else
                {
                    rbtFreeDimensions.Checked = true;
                    rbtFreeDimensions_CheckedChanged(rbtFreeDimensions, new EventArgs());
                }
                // Taken over only when set; otherwise the page keeps its current settings.
                if (props.PageSettings != null)
                    pageSettings = props.PageSettings;

                if (props.PrinterSettings != null)
                    preferences = props.PrinterSettings;

                linePropertiesPreview1.LineProperties = props.LineProps;
                chkShowSheet.Checked = props.ShowSheet;
                result = UpdateDialogDataResult.ValueEqualized;
            }
            updatingDialogData = false;
            return result;
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ViewPlanSheetPropertiesPage));
            grpSheetDimensions = new UltraGroupBox();
            cboISOFormats = new ComboBox();
            btnSelectPrinter = new UltraButton();
            lblHeight = new Label();
            lblWidth = new Label();
            numHeight = new NumericEditor();
            numWidth = new NumericEditor();
            rbtPrinterDefined = new RadioButton();
            rbtFreeDimensions = new RadioButton();
            rbtISO = new RadioButton();
            grpSheetBorder = new UltraGroupBox();
            chkShowSheet = new CheckBox();
            lblLineStyle = new Label();
            linePropertiesPreview1 = new LinePropertiesPreview();
            ((ISupportInitialize)(grpSheetDimensions)).BeginInit();
            grpSheetDimensions.SuspendLayout();
            ((ISupportInitialize)(numHeight)).BeginInit();
            ((ISupportInitialize)(numWidth)).BeginInit();
            ((ISupportInitialize)(grpSheetBorder)).BeginInit();
            grpSheetBorder.SuspendLayout();
            ((ISupportInitialize)(this)).BeginInit();
            SuspendLayout();
            grpSheetDimensions.Controls.Add(cboISOFormats);
            grpSheetDimensions.Controls.Add(btnSelectPrinter);
            grpSheetDimensions.Controls.Add(lblHeight);
            grpSheetDimensions.Controls.Add(lblWidth);
            grpSheetDimensions.Controls.Add(numHeight);
            grpSheetDimensions.Controls.Add(numWidth);
            grpSheetDimensions.Controls.Add(rbtPrinterDefined);
            grpSheetDimensions.Controls.Add(rbtFreeDimensions);
            grpSheetDimensions.Controls.Add(rbtISO);
            resources.ApplyResources(grpSheetDimensions, "grpSheetDimensions");
            grpSheetDimensions.Name = "grpSheetDimensions";
            cboISOFormats.DropDownStyle = ComboBoxStyle.DropDownList;
            resources.ApplyResources(cboISOFormats, "cboISOFormats");
            cboISOFormats.FormattingEnabled = true;
            cboISOFormats.Items.AddRange(new object[] {
            resources.GetString("cboISOFormats.Items"),
            resources.GetString("cboISOFormats.Items1"),
            resources.GetString("cboISOFormats.Items2"),
            resources.GetString("cboISOFormats.Items3"),
            resources.GetString("cboISOFormats.Items4"),
            resources.GetString("cboISOFormats.Items5"),
            resources.GetString("cboISOFormats.Items6"),
            resources.GetString("cboISOFormats.Items7"),
            resources.GetString("cboISOFormats.Items8"),
            resources.GetString("cboISOFormats.Items9"),
            resources.GetString("cboISOFormats.Items10"),
            resources.GetString("cboISOFormats.Items11"),
            resources.GetString("cboISOFormats.Items12"),
            resources.GetString("cboISOFormats.Items13"),
            resources.GetString("cboISOFormats.Items14"),
            resources.GetString("cboISOFormats.Items15")});
            cboISOFormats.Name = "cboISOFormats";
            cboISOFormats.SelectedIndexChanged += new EventHandler(cboISOFormats_SelectedIndexChanged);
            btnSelectPrinter.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton;
            resources.ApplyResources(btnSelectPrinter, "btnSelectPrinter");
            btnSelectPrinter.Name = "btnSelectPrinter";
            btnSelectPrinter.Click += new EventHandler(btnSelectPrinter_Click);
            resources.ApplyResources(lblHeight, "lblHeight");
            lblHeight.Name = "lblHeight";
            resources.ApplyResources(lblWidth, "lblWidth");
            lblWidth.Name = "lblWidth";
            numHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(numHeight, "numHeight");
            numHeight.MaxValue = 10000D;
            numHeight.Name = "numHeight";
            numHeight.Value = 1D;
            numHeight.ValueType = NumericValueType.Length;
            numHeight.ValueChanged += new EventHandler(numDimension_ValueChanged);
            numWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(numWidth, "numWidth");
            numWidth.MaxValue = 10000D;
            numWidth.Name = "numWidth";
            numWidth.Value = 1D;
            numWidth.ValueType = NumericValueType.Length;
            numWidth.ValueChanged += new EventHandler(numDimension_ValueChanged);
            resources.ApplyResources(rbtPrinterDefined, "rbtPrinterDefined");
            rbtPrinterDefined.Name = "rbtPrinterDefined";
            rbtPrinterDefined.UseVisualStyleBackColor = true;
            rbtPrinterDefined.CheckedChanged += new EventHandler(rbtFreeDimensions_CheckedChanged);
            resources.ApplyResources(rbtFreeDimensions, "rbtFreeDimensions");
            rbtFreeDimensions.Name = "rbtFreeDimensions";
            rbtFreeDimensions.UseVisualStyleBackColor = true;
            rbtFreeDimensions.CheckedChanged += new EventHandler(rbtFreeDimensions_CheckedChanged);
            resources.ApplyResources(rbtISO, "rbtISO");
            rbtISO.Name = "rbtISO";
            rbtISO.UseVisualStyleBackColor = true;
            grpSheetBorder.Controls.Add(chkShowSheet);
            grpSheetBorder.Controls.Add(lblLineStyle);
            grpSheetBorder.Controls.Add(linePropertiesPreview1);
            resources.ApplyResources(grpSheetBorder, "grpSheetBorder");
            grpSheetBorder.Name = "grpSheetBorder";
            resources.ApplyResources(chkShowSheet, "chkShowSheet");
            chkShowSheet.Name = "chkShowSheet";
            chkShowSheet.UseVisualStyleBackColor = true;
            chkShowSheet.CheckedChanged += new System.EventHandler(this.chkShowSheet_CheckedChanged);
            resources.ApplyResources(lblLineStyle, "lblLineStyle");
            lblLineStyle.Name = "lblLineStyle";
            linePropertiesPreview1.Cursor = Cursors.Hand;
            resources.ApplyResources(linePropertiesPreview1, "linePropertiesPreview1");
            linePropertiesPreview1.Name = "linePropertiesPreview1";
            linePropertiesPreview1.PropertiesChanged += new PropertiesChangedEventHandler(linePropertiesPreview1_PropertiesChanged);
            Controls.Add(grpSheetBorder);
            Controls.Add(grpSheetDimensions);
            Name = "ViewPlanSheetPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((ISupportInitialize)(grpSheetDimensions)).EndInit();
            grpSheetDimensions.ResumeLayout(false);
            grpSheetDimensions.PerformLayout();
            ((ISupportInitialize)(numHeight)).EndInit();
            ((ISupportInitialize)(numWidth)).EndInit();
            ((ISupportInitialize)(grpSheetBorder)).EndInit();
            grpSheetBorder.ResumeLayout(false);
            grpSheetBorder.PerformLayout();
            ((ISupportInitialize)(this)).EndInit();
            ResumeLayout(false);
        }

        #region Event Handling

        private void cboISOFormats_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Handles the printer and free radio buttons and is also called directly from
        /// UpdateDialogData. It disables every size input, then enables only those of the checked
        /// source, with the numeric editors as the fallback when neither ISO nor printer is
        /// checked.
        /// </summary>
        private void rbtFreeDimensions_CheckedChanged(object sender, EventArgs e)
        {
            if (sender is RadioButton)
            {
                cboISOFormats.Enabled = false;
                btnSelectPrinter.Enabled = false;
                lblHeight.Enabled = false;
                lblWidth.Enabled = false;
                numHeight.Enabled = false;
                numWidth.Enabled = false;
                if (rbtISO.Checked)
                {
                    cboISOFormats.Enabled = true;
                }
                else if (rbtPrinterDefined.Checked)
                {
                    btnSelectPrinter.Enabled = true;
                }
                else
                {
                    lblHeight.Enabled = true;
                    lblWidth.Enabled = true;
                    numHeight.Enabled = true;
                    numWidth.Enabled = true;
                }
            }
        }

        private void btnSelectPrinter_Click(object sender, EventArgs e)
        {
            // The dialog starts from the page's current settings; only on OK are the edited
            // settings taken back and a change reported, so Cancel leaves them untouched.
            printDoc.DefaultPageSettings = pageSettings;
            printDoc.PrinterSettings = preferences;
            PageSetupDialog psd = new PageSetupDialog();
            psd.Document = printDoc;
            psd.AllowMargins = false;
            if (psd.ShowDialog() == DialogResult.OK)
            {
                preferences = printDoc.PrinterSettings;
                pageSettings = printDoc.DefaultPageSettings;
                this.OnDialogPageChanged(sender, e);
            }
        }

        private void numDimension_ValueChanged(object sender, EventArgs e)
        {
            this.OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Border line edits are reported through OnNonVisualParamChanged rather than
        /// OnDialogPageChanged, which the other controls use.
        /// </summary>
        private void linePropertiesPreview1_PropertiesChanged(object sender, CyGUI.Drawing.PropertiesPreviewEventArgs e)
        {
            this.OnNonVisualParamChanged(sender, e);
        }

        private void chkShowSheet_CheckedChanged(object sender, System.EventArgs e)
        {
            this.OnDialogPageChanged(sender, e);
        }

        #endregion Event Handling
    }
}
