/*
 * Holds a wizard page for picking views and a dialog for picking a project start category with its
 * scale. ChooseViewsData carries a ViewSelectionList; when it is asked for wizard pages it adds a
 * ChooseViewsPage bound to itself, and the page gives that list to its ViewSelectionListBox on
 * initialization. ProjectStartCategorieDlg lists the start categories and shows the scale group
 * only for 2D views. A single helper keeps a combo box of preset scales and a numeric editor in
 * step, and the chosen index and scale are exposed through properties.
 */
#region using Directives

using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using Torvolio.PrilaZo;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.Misc;


using Torvolio.CyCore.PlugIn;

#endregion

namespace Torvolio.CyCore.Views
{
    //-------------------------------------------------------------
    //	ChooseViewsDlgData
    //-------------------------------------------------------------

    #region ChooseViewsDlgData
    /// <summary>
    /// Chooser for a document publication via CyWizardDialog.
    /// </summary>
    public class ChooseViewsData : CyDialogData, ICyWizardPageProvider
    {
        /// <summary>
        /// Set once by a constructor. Because the field is readonly, CopyValuesTo changes this
        /// list's contents rather than replacing the list.
        /// </summary>
        private readonly ViewSelectionList m_viewSelection;

        #region Construction / Destruction

        public ChooseViewsData() : base()
        {
            m_viewSelection = new ViewSelectionList();
        }

        /// <summary>
        /// Keeps the passed list itself, unlike the copy constructor, which builds a new
        /// ViewSelectionList from the source's list.
        /// </summary>
        public ChooseViewsData(ViewSelectionList viewSelection) : base()
        {
            m_viewSelection = viewSelection;
        }

        public ChooseViewsData(ChooseViewsData source) : base(source)
        {
            m_viewSelection = new ViewSelectionList(source.m_viewSelection);
        }
        #endregion Construction / Destruction

        #region Properties

        public ViewSelectionList ViewSelection
        {
            [System.Diagnostics.DebuggerStepThrough()]
            get { return m_viewSelection; }
        }

        #endregion

        #region ICloneable - Explicit Interface Implementation

        /// <summary>
        /// Goes through the copy constructor, so the clone gets a newly built ViewSelectionList.
        /// </summary>
        public override object Clone()
        {
            return new ChooseViewsData(this);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Throws on a null destination or on one that is not a ChooseViewsData, and does nothing
        /// when copying onto itself. Otherwise it copies the selection values into the
        /// destination's existing list.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException(Resources.EXCEPT_A_ARGUM_DEST);
            }

            if (destination == this)
            {
                return;
            }

            ChooseViewsData destinationAs = destination as ChooseViewsData;
            if (destinationAs == null)
            {
                throw new BaseArgumentException(Resources.EXCEPT_NO_SAME_CLASS, Resources.EXCEPT_A_ARGUM_DEST);
            }

            destinationAs.m_viewSelection.CopyValuesFrom(m_viewSelection);
        }

        #endregion

        #region ICyWizardPageProvider Explicit Member Implementation

        /// <summary>
        /// Add wizard page to wizard dialog.
        /// </summary>
        /// <returns>true if data updated, otherwise false.</returns>
        public bool AddWizardPages(CyWizardPageArgs args)
        {
            // A null args returns false without adding a page.
            if (args == null)
            {
                return false;
            }

            // The page is bound to this instance, so OnInitDialogPage shows this object's
            // ViewSelection.
            ChooseViewsPage page = new ChooseViewsPage();
            page.SetDataReference(this);
            args.WizardDialog.WizardPages.Add(page);

            return (true);
        }

        #endregion ICyWizardPageProvider Explicit Member Implementation

    }
    #endregion ChooseViewsDlgData

    //-------------------------------------------------------------
    //	ChooseViewsDlg
    //-------------------------------------------------------------

    #region ChooseViewsDlg
    /// <summary>
    /// Chooser for a document publication.
    /// </summary>
    public class ChooseViewsPage : CyWizardPage
    {
        private System.ComponentModel.IContainer components;          // Required designer variable. Keep in ctor for visual editor.
        private System.Windows.Forms.Button m_buttonSelectNone;
        private System.Windows.Forms.Button m_buttonSelectionInvert;
        private System.Windows.Forms.Button m_buttonSelectAll;
        private ViewSelectionListBox m_viewSelectionListBox;

        #region Construction / Destruction

        /// <summary>
        /// Create instance of ChooseViewsDlg
        /// </summary>
        public ChooseViewsPage()
        {
            InitializeComponent();
            // Every change in the list box is reported through OnWizardPageChanged.
            this.m_viewSelectionListBox.ViewSelectionChanged += new System.EventHandler(this.OnWizardPageChanged);
        }

        #endregion Construction / Destruction

        /// <summary>
        /// The list box receives the data's ViewSelection before the base initialization runs. When
        /// Data is not a ChooseViewsData, the list box keeps its current list.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            ChooseViewsData dlgData = Data as ChooseViewsData;
            if (dlgData != null)
            {
                this.m_viewSelectionListBox.ViewSelection = dlgData.ViewSelection;
            }
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// The updatingDialogData flag makes a call that arrives while an update is running return
        /// None. Without ChooseViewsData the result is NoChange; otherwise it is DataChanged when
        /// updateDialogData is true and None when it is false. No values are moved between the
        /// controls and the data here.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
            {
                return UpdateDialogDataResult.None;
            }
            if (Data as ChooseViewsData == null)
            {
                return UpdateDialogDataResult.NoChange;
            }

            updatingDialogData = true;
            UpdateDialogDataResult result = updateDialogData ? UpdateDialogDataResult.DataChanged : UpdateDialogDataResult.None;
            updatingDialogData = false;

            return result;
        }

        #region Helper Methods

        #endregion Helper Methods

        #region Event Handling and Text Out

        private void OnSelectAll(object sender, System.EventArgs e)
        {
            m_viewSelectionListBox.SelectAll();
        }
        private void OnSelectNone(object sender, System.EventArgs e)
        {
            m_viewSelectionListBox.SelectNone();
        }
        private void OnSelectionInvert(object sender, System.EventArgs e)
        {
            m_viewSelectionListBox.SelectionInvert();
        }
        #endregion Event Handling and Text Out


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer components only on explicit disposal, then leaves the rest to
            // the base class.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Texts and layout come from the resource file. Each button is wired to one list-box
        /// selection method, and the list box toggles a check on a single click.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChooseViewsPage));
            this.m_buttonSelectNone = new System.Windows.Forms.Button();
            this.m_buttonSelectionInvert = new System.Windows.Forms.Button();
            this.m_buttonSelectAll = new System.Windows.Forms.Button();
            this.m_viewSelectionListBox = new Torvolio.CyCore.Views.ViewSelectionListBox();
            this.SuspendLayout();
            // 
            // m_buttonSelectNone
            // 
            resources.ApplyResources(this.m_buttonSelectNone, "m_buttonSelectNone");
            this.m_buttonSelectNone.Name = "m_buttonSelectNone";
            this.m_buttonSelectNone.Click += new System.EventHandler(this.OnSelectNone);
            // 
            // m_buttonSelectionInvert
            // 
            resources.ApplyResources(this.m_buttonSelectionInvert, "m_buttonSelectionInvert");
            this.m_buttonSelectionInvert.Name = "m_buttonSelectionInvert";
            this.m_buttonSelectionInvert.Click += new System.EventHandler(this.OnSelectionInvert);
            // 
            // m_buttonSelectAll
            // 
            resources.ApplyResources(this.m_buttonSelectAll, "m_buttonSelectAll");
            this.m_buttonSelectAll.Name = "m_buttonSelectAll";
            this.m_buttonSelectAll.Click += new System.EventHandler(this.OnSelectAll);
            // 
            // m_viewSelectionListBox
            // 
            this.m_viewSelectionListBox.CheckOnClick = true;
            this.m_viewSelectionListBox.FormattingEnabled = true;
            resources.ApplyResources(this.m_viewSelectionListBox, "m_viewSelectionListBox");
            this.m_viewSelectionListBox.Name = "m_viewSelectionListBox";
            // 
            // ChooseViewsPage
            // 
            this.Controls.Add(this.m_viewSelectionListBox);
            this.Controls.Add(this.m_buttonSelectNone);
            this.Controls.Add(this.m_buttonSelectionInvert);
            this.Controls.Add(this.m_buttonSelectAll);
            resources.ApplyResources(this, "$this");
            this.Name = "ChooseViewsPage";
            this.ResumeLayout(false);

        }
    }
    #endregion ChooseViewsDlg

    //-------------------------------------------------------------
    //	ProjektStartCategorieDlg
    //-------------------------------------------------------------

    public class ProjectStartCategorieDlg : System.Windows.Forms.Form
    {

        #region Data Members

        /// <summary>
        /// Categories in list-box order. The list-box index is used directly as an index into this
        /// list, so the two orders must match.
        /// </summary>
        private System.Collections.Generic.List<ProjectStartCategorie> m_projectstartcategorielist;
        private Document m_document;

        private System.ComponentModel.IContainer components;
        private Infragistics.Win.Misc.UltraGroupBox groupBox1;
        private System.Windows.Forms.ListBox m_lstProjectStartCategories;
        private System.Windows.Forms.Button m_btnCancel;
        private System.Windows.Forms.Button m_btnOkay;
        private Infragistics.Win.Misc.UltraGroupBox groupBox2;
        private System.Windows.Forms.TextBox m_txtProjectType;
        private Infragistics.Win.Misc.UltraGroupBox m_grpScale;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox1;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor m_chkConstScale;
        private System.Windows.Forms.ComboBox m_cblScale;
        private System.Windows.Forms.Label m_lblScale;
        private Torvolio.CyGUI.Controls.NumericEditor m_ctrlNumScale;

        #endregion Data Members

        /// <summary>
        /// Create instance of ProjektStartCategorieDlg
        /// </summary>
        public ProjectStartCategorieDlg(System.Collections.Generic.List<ProjectStartCategorie> projectStartCategorieList, Document newDocument)
        {
            // The list box stays empty until OnFormLoaded fills it from this list.
            InitializeComponent();
            this.m_projectstartcategorielist = projectStartCategorieList;
            this.m_document = newDocument;
        }        

        #region Properties

        /// <summary>
        /// Selected Project Start-Categorie
        /// </summary>
        public int SelectedStartProjectCategorie
        {
            [System.Diagnostics.DebuggerStepThrough()]
            get
            {
                // Returns 0 both when nothing is selected and when the first entry is selected.
                if (this.m_lstProjectStartCategories.SelectedIndex >= 0)
                {
                    return this.m_lstProjectStartCategories.SelectedIndex;
                }
                return 0;
            }
        }

        /// <summary>
        /// Chosen scale factor.
        /// </summary>
        public double dScale
        {
            [System.Diagnostics.DebuggerStepThrough()]
            get
            {
                // The numeric editor holds the scale in both modes, because m_applyValue copies
                // the combo box value into it whenever the check box is cleared.
                return this.m_ctrlNumScale.Value;
            }
        }

        #endregion Properties

        #region Event Handling and Text Out

        private void OnFormLoaded(object sender, System.EventArgs e)
        {
            try
            {

                // Insert list of categories.

                if (this.m_projectstartcategorielist == null)
                {
                    // Without a list the form keeps its designer defaults and no entry is
                    // selected.
                    return;
                }
                foreach (ProjectStartCategorie item in this.m_projectstartcategorielist)
                {
                    int nItemsNow = this.m_lstProjectStartCategories.Items.Add(item.StartViewName);
                }

                // Message is shown if no views exist in start-drawing.
                if (this.m_lstProjectStartCategories.Items.Count <= 0)
                {
                    this.m_cblScale.SelectedItem = Resources.PROJESTATE_NOSTART_NEWENTRY_PARTSCALE;
                }
                else
                {
                    // Select first entry per default.
                    this.m_lstProjectStartCategories.SelectedIndex = 0;

                    // Set scale according to project start categorie.
                    this.SetScale(this.m_projectstartcategorielist[0].StartScale);
                }
            }
            catch (Exception ex)
            {
                // Any failure while filling the list is only logged as information with its stack
                // trace; the form still opens.
                Logging.Log(this, ex.StackTrace, LoggingType.Information);
            }
        }

        /// <summary>
        /// Catch if selection has changed and initialize designations of new 'start-drawing'.
        /// </summary>
        private void OnStartViewChanged(object sender, System.EventArgs e)
        {
            try
            {
                // When the selection is cleared the index is -1 and this lookup throws; the catch
                // logs it and clears the type text.
                this.m_txtProjectType.Text = this.m_projectstartcategorielist[this.m_lstProjectStartCategories.SelectedIndex].StartViewName;

                // Visibility of planar scale defined.
                if (this.m_projectstartcategorielist[this.m_lstProjectStartCategories.SelectedIndex].Is2DView)
                {
                    this.m_grpScale.Visible = true;
                }
                else
                {
                    this.m_grpScale.Visible = false;
                }

                // SetScale either picks a matching preset or switches to the free numeric value.
                double dScale = this.m_projectstartcategorielist[this.m_lstProjectStartCategories.SelectedIndex].StartScale;

                this.SetScale(dScale);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Information);
                this.m_txtProjectType.Clear();
            }
        }

        /// <summary>
        /// Changes to the combo selection, the check box and the numeric editor all end in
        /// m_applyValue.
        /// </summary>
        private void OnScaleFactorSelected(object sender, System.EventArgs e)
        {
            this.m_applyValue();
        }

        private void OnScaleFactorChecked(object sender, System.EventArgs e)
        {
            this.m_applyValue();
        }

        private void OnScaleFactorChanged(object sender, System.EventArgs e)
        {
            this.m_applyValue();
        }

        #endregion Event Handling and Text Out

        #region Helper Methods
        /// <summary>
        /// Apply combox value or numeric editor value depending on state of checkeditor.
        /// </summary>
        private void m_applyValue()
        {
            try
            {
                if (this.m_chkConstScale.Checked)
                {
                    this.m_cblScale.Enabled = false;
                    this.m_ctrlNumScale.Enabled = true;
                }
                else
                {
                    this.m_cblScale.Enabled = true;
                    this.m_ctrlNumScale.Enabled = false;
                    this.m_ctrlNumScale.Value = System.Convert.ToDouble(m_cblScale.SelectedItem);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Information);
            }
        }

        /// <summary>
        /// Set hard scale if scale exists in the combobox, otherwise set soft scale.
        /// </summary>
        private void SetScale(double scale)
        {
            // Looks for a combo item within 0.00001 of scale; items that are not strings are
            // passed over. Example: a scale of 100 with an item that parses to 100 selects that
            // item and clears the check box. A scale that matches no item sets the check box and
            // goes only into the numeric editor.
            int indexSelectedFound = -1;
            foreach (object item in m_cblScale.Items)
            {
                string itemAsString = item as string;
                if (itemAsString != null)
                {
                    // Parsed with the current culture. An item that does not parse throws out of
                    // SetScale into the try block of its caller, OnFormLoaded or
                    // OnStartViewChanged.
                    double itemDouble = System.Convert.ToDouble(itemAsString);
                    if (Math.Abs(scale - itemDouble) < 0.00001)
                    {
                        indexSelectedFound = m_cblScale.Items.IndexOf(item);
                        break;
                    }
                }
            }
            if (indexSelectedFound >= 0)
            {
                // Setting SelectedIndex and Checked can raise their change events, which run
                // m_applyValue and reset the enabled states from the check box.
                this.m_cblScale.Enabled = true;
                this.m_cblScale.SelectedIndex = indexSelectedFound;
                this.m_ctrlNumScale.Value = scale;
                this.m_chkConstScale.Checked = false;
            }
            else
            {
                this.m_chkConstScale.Checked = true;
                this.m_cblScale.Enabled = false;
                this.m_ctrlNumScale.Value = scale;
            }
        }

        #endregion HelperMethods


        #region UI Code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer components only on explicit disposal, before the base form
            // cleanup.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the controls and wires the events: the list selection goes to OnStartViewChanged,
        /// the check box, combo box and numeric editor each go to a scale handler, and Load goes to
        /// OnFormLoaded. The numeric editor is limited to the range 1 to 1000 with a start value of
        /// 1. The OK and Cancel buttons carry a DialogResult, which closes the form when it is
        /// shown modally.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProjectStartCategorieDlg));
            this.groupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.m_lstProjectStartCategories = new System.Windows.Forms.ListBox();
            this.m_btnCancel = new System.Windows.Forms.Button();
            this.m_btnOkay = new System.Windows.Forms.Button();
            this.groupBox2 = new Infragistics.Win.Misc.UltraGroupBox();
            this.m_txtProjectType = new System.Windows.Forms.TextBox();
            this.m_grpScale = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraGroupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.m_chkConstScale = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.m_cblScale = new System.Windows.Forms.ComboBox();
            this.m_lblScale = new System.Windows.Forms.Label();
            this.m_ctrlNumScale = new Torvolio.CyGUI.Controls.NumericEditor();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox1)).BeginInit();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox2)).BeginInit();
            this.groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_grpScale)).BeginInit();
            this.m_grpScale.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).BeginInit();
            this.ultraGroupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_chkConstScale)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_ctrlNumScale)).BeginInit();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.m_lstProjectStartCategories);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            // 
            // m_lstProjectStartCategories
            // 
            resources.ApplyResources(this.m_lstProjectStartCategories, "m_lstProjectStartCategories");
            this.m_lstProjectStartCategories.FormattingEnabled = true;
            this.m_lstProjectStartCategories.Name = "m_lstProjectStartCategories";
            this.m_lstProjectStartCategories.SelectedIndexChanged += new System.EventHandler(this.OnStartViewChanged);
            // 
            // m_btnCancel
            // 
            resources.ApplyResources(this.m_btnCancel, "m_btnCancel");
            this.m_btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.m_btnCancel.Name = "m_btnCancel";
            this.m_btnCancel.UseVisualStyleBackColor = true;
            // 
            // m_btnOkay
            // 
            resources.ApplyResources(this.m_btnOkay, "m_btnOkay");
            this.m_btnOkay.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.m_btnOkay.Name = "m_btnOkay";
            this.m_btnOkay.UseVisualStyleBackColor = true;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.m_txtProjectType);
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Name = "groupBox2";
            // 
            // m_txtProjectType
            // 
            resources.ApplyResources(this.m_txtProjectType, "m_txtProjectType");
            this.m_txtProjectType.Name = "m_txtProjectType";
            this.m_txtProjectType.ReadOnly = true;
            // 
            // m_grpScale
            // 
            this.m_grpScale.Controls.Add(this.ultraGroupBox1);
            resources.ApplyResources(this.m_grpScale, "m_grpScale");
            this.m_grpScale.Name = "m_grpScale";
            // 
            // ultraGroupBox1
            // 
            this.ultraGroupBox1.Controls.Add(this.m_chkConstScale);
            this.ultraGroupBox1.Controls.Add(this.m_cblScale);
            this.ultraGroupBox1.Controls.Add(this.m_lblScale);
            this.ultraGroupBox1.Controls.Add(this.m_ctrlNumScale);
            resources.ApplyResources(this.ultraGroupBox1, "ultraGroupBox1");
            this.ultraGroupBox1.Name = "ultraGroupBox1";
            // 
            // m_chkConstScale
            // 
            resources.ApplyResources(this.m_chkConstScale, "m_chkConstScale");
            this.m_chkConstScale.Name = "m_chkConstScale";
            this.m_chkConstScale.CheckedChanged += new System.EventHandler(this.OnScaleFactorChecked);
            // 
            // m_cblScale
            // 
            this.m_cblScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.m_cblScale, "m_cblScale");
            this.m_cblScale.Items.AddRange(new object[] {
            resources.GetString("m_cblScale.Items"),
            resources.GetString("m_cblScale.Items1"),
            resources.GetString("m_cblScale.Items2"),
            resources.GetString("m_cblScale.Items3"),
            resources.GetString("m_cblScale.Items4"),
            resources.GetString("m_cblScale.Items5")});
            this.m_cblScale.Name = "m_cblScale";
            this.m_cblScale.SelectedIndexChanged += new System.EventHandler(this.OnScaleFactorSelected);
            // 
            // m_lblScale
            // 
            resources.ApplyResources(this.m_lblScale, "m_lblScale");
            this.m_lblScale.Name = "m_lblScale";
            // 
            // m_ctrlNumScale
            // 
            this.m_ctrlNumScale.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.m_ctrlNumScale, "m_ctrlNumScale");
            this.m_ctrlNumScale.MaxValue = 1000D;
            this.m_ctrlNumScale.MinValue = 1D;
            this.m_ctrlNumScale.Name = "m_ctrlNumScale";
            this.m_ctrlNumScale.Value = 1D;
            this.m_ctrlNumScale.ValueChanged += new System.EventHandler(this.OnScaleFactorChanged);
            // 
            // ProjectStartCategorieDlg
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_grpScale);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.m_btnOkay);
            this.Controls.Add(this.m_btnCancel);
            this.Controls.Add(this.groupBox1);
            this.Name = "ProjectStartCategorieDlg";
            this.ShowIcon = false;
            this.Load += new System.EventHandler(this.OnFormLoaded);
            ((System.ComponentModel.ISupportInitialize)(this.groupBox1)).EndInit();
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupBox2)).EndInit();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_grpScale)).EndInit();
            this.m_grpScale.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).EndInit();
            this.ultraGroupBox1.ResumeLayout(false);
            this.ultraGroupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_chkConstScale)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_ctrlNumScale)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion UI Code
  }
}
