/*
 * Shows a read-only dialog for one symbol file: one tab previews its drawing, the other shows its
 * path and its bounding-box width and height. Each constructor sets one navigation source, either
 * a list of catalog items with a current index or a tree node. Previous and Next change the
 * position within that source and update fileName. They then refresh the button states through
 * InitControlStatus and reload by calling the Load handler directly. The Load handler picks a
 * symbol loader by file extension, fills the preview and the size fields, and logs any exception
 * instead of passing it on.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Win.UltraWinTabControl;
using Torvolio.PrilaZo;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Serialization;
using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.CatalogTreeView;
using Infragistics.Win.Misc;

namespace Torvolio.CyCatalog
{
    /// <summary>
    /// Zusammenfassung für InfoSymbol.
    /// </summary>
    public class InfoSymbol : CyDialog
    {
        #region Private-Attributes
        /// <summary>
        /// Alternative Quelle wenn aus catListView direkt zugegriffen wird.
        /// </summary>
        private List<CatalogListViewItem> itemCollection = null;

        /// <summary>
        /// Alternative Quelle wenn aus dem Katalogbaum zugegriffen wird.
        /// </summary>
        private TreeNode currentNode = null;

        /// <summary>
        /// Index im der itemCollection.
        /// </summary>
        private int itemIndex = 0;

        /// <summary>
        /// Path of the symbol currently shown; the Load handler does nothing while it is null or
        /// empty.
        /// </summary>
        private string fileName = String.Empty;
        private Panel tabPanel;
        private UltraTabControl tabControl;
        private UltraTabPageControl pageView;
        private UltraTabPageControl pageDetails;
        private UltraTabSharedControlsPage ultraTabSharedControlsPage;
        private Label lblPath;
        private Label lblHeight;
        private Label lblWidth;
        private PathLabel lblPathValue;
        private UltraGroupBox grpData;
        private View2DControl view2DControl;
        private NumericEditor numHeight;
        private NumericEditor numWidth;
        private Button btnNext;
        private Button btnPrevious;
        private readonly IContainer components = null;
        #endregion

        #region Public-Methods
        /// <summary>
        /// Standardkonstruktor.
        /// </summary>
        public InfoSymbol()
            : base(DialogCreateFlags.Buttons_Cancel_OK |
            DialogCreateFlags.Showing_Images)
        {
            // Must run before anything touches the controls, because the buttons, the view and the
            // editors are created here.
            InitializeComponent();
            Icon = VersionResources.AppIcon;
        }

        /// <summary>
        /// Zeigt die Detailsinformationen des in der Baumansicht selektierten Produkts. 
        /// </summary>
        /// <param name="fileName">Der Dateiname des Symbols.</param>
        /// <param name="treeNode">Der übergebene TreeNode.</param>
        public InfoSymbol(string fileName, string internalName, TreeNode treeNode) : base(DialogCreateFlags.Buttons_Cancel_OK |
            DialogCreateFlags.Showing_Images)
        {
            InitializeComponent();
            Icon = VersionResources.AppIcon;
            // With a null node, currentNode stays null and InitControlStatus is not called, so
            // both buttons keep the state the designer gave them.
            if (treeNode != null)
            {
                this.currentNode = treeNode;
                this.InitControlStatus();
            }
            // Stored after InitControlStatus, which does not read it; the Load event reads it
            // later, when the form is first shown.
            this.fileName = fileName;
        }

        /// <summary>
        /// Zeigt die Detailsinformationen des in der ListView ausgewählten Produkts.
        /// </summary>
        /// <param name="fileName">Der Dateiname des Symbols.</param>
        /// <param name="itemCollection">Die ItemCollection enthält die nur Items des aktiven Katalogs.</param>
        public InfoSymbol(string fileName, string internalName, List<CatalogListViewItem> itemCollection) : base(DialogCreateFlags.Buttons_Cancel_OK |
            DialogCreateFlags.Showing_Images)
        {
            InitializeComponent();
            Icon = VersionResources.AppIcon;
            if (itemCollection != null)
            {
                this.itemCollection = itemCollection;
                // Finds the first item that is not a directory and whose FileName matches. If none
                // matches, FindIndex gives -1. InitControlStatus then disables Previous, because
                // -2 >= 0 fails. It enables Next when item 0 exists and is not a directory, so the
                // first click shows item 0.
                this.itemIndex = this.itemCollection.FindIndex(delegate (CatalogListViewItem itm)
                {
                    return (!itm.IsDir && itm.FileName == fileName);
                });

                InitControlStatus();
            }
            this.fileName = fileName;
        }
        #endregion

        #region Protected-Methods
        /// <summary>
        /// Wird aufgerufen wenn der Dialog das Ereignis "Schließt" auslöst
        /// </summary>
        /// <param name="sender">Der Absender</param>
        /// <param name="e">mehr Information über das Schließens des Dialogs</param>
        protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
        {
            DialogResult dr = e.Result;
        }

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            // Standard dispose pattern: the component container is released only on an explicit
            // Dispose, not from the finalizer path.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Aktualisiert die Steuerelemente des Dialogs.
        /// </summary>
        /// <param name="updateDialogData">Auf True setzen, wenn die Steuerelemente aus Properties angezeigt werden sollen; andernfalls auf False setzen.</param>
        /// <returns></returns>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // This re-entrancy guard returns NoOperation when the method is called again while an
            // update is running.
            if (this.updatingDialogData)
                return UpdateDialogDataResult.NoErrors;

            // Nothing between setting and clearing the flag reads or writes a control. The result
            // depends only on updateDialogData: false gives TextChanged, true gives ImageChanged.
            this.updatingDialogData = true;

            // When updateDialogData is false the result is DialogUpdated, and when it is true the
            // result is DataValidated.
            UpdateDialogDataResult result = (!updateDialogData ? UpdateDialogDataResult.TextChanged :
                                                     UpdateDialogDataResult.ImageChanged);

            this.updatingDialogData = false;

            return result;
        }

        #endregion

        #region Private-Methods
        /// <summary>
        /// Wird aufgerufen, wenn das Formular das erste mal angezeigt wird.
        /// </summary>
        /// <param name="sender">Der Absender.</param>
        /// <param name="e">Mehr Informationen über das Ereignis.</param>
        private void InfoSymbol_Load(object sender, EventArgs e)
        {
            // The navigation handlers also call this directly, with null arguments, which it never
            // reads. An empty fileName skips the whole block and leaves the previous preview and
            // values in place.
            if (this.view2DControl != null &&
                this.fileName != null &&
                this.fileName.Length > 0)
            {
                try
                {
                    PersistentSymbol symbol = null;
                    // The loader is chosen by the file's extension among the registered symbol
                    // loaders. The as-cast yields null when the result is not a SymbolLoader, and
                    // symbol then stays null.
                    SymbolLoader sl = IOManager.IORegistry[CyFileType.Symbol].FindLoaderByExtension(this.fileName) as SymbolLoader;

                    if (sl != null)
                        symbol = sl.LoadSymbol(this.fileName);

                    // The view, width and height are reset first and filled only when the symbol
                    // has drawing objects. Otherwise they stay empty.
                    this.view2DControl.ClearView();
                    this.numWidth.Value = 0;
                    this.numHeight.Value = 0;
                    if (symbol?.V2DObjects != null &&
                        symbol.V2DObjects.Count > 0)
                    {
                        this.view2DControl.ClearView();

                        // The box spans all drawing objects of the symbol. Its width and height go
                        // into the two read-only Distance editors.
                        V2DBoundingBox boundingBox = symbol.V2DObjects.GetBoundingBox();

                        this.numWidth.Value = boundingBox.Width;
                        this.numHeight.Value = boundingBox.Height;

                        // zoomAll fits the whole symbol into the preview after it is added.
                        this.view2DControl.Add(symbol.V2DObjects,
                                               zoomAll: true, keepLinkedObjects: false);
                    }

                    // Set even when no loader was found or the symbol had no objects, so the path
                    // shows beside an empty preview with sizes of 0.
                    this.lblPathValue.Text = this.fileName;

                    ToolTips.SetToolTip(this.lblPathValue,
                                        this.lblPathValue.Text);

                }
                catch (Exception ex)
                {
                    // An exception midway leaves the controls partly updated. For example, the
                    // preview may be cleared while the path label still shows the previous file.
                    Logging.Log(this, nameof(InfoSymbol_Load), ex, LoggingType.Error);
                }
            }
        }

        /// <summary>
        /// In list mode the index moves only when the next item exists and is not a directory, so a
        /// directory directly after the current item stops forward navigation. In tree mode the
        /// next sibling's Tag is cast to CatalogTreeNodeProduct, and its AssemblyDrawingPath
        /// becomes the file shown.
        /// </summary>
        private void btnNext_Click(object sender, EventArgs e)
        {
            if (this.itemCollection != null)
            {
                if (this.itemIndex + 1 <= this.itemCollection.Count - 1 &&
                    !this.itemCollection[this.itemIndex + 1].IsDir)
                {
                    this.itemIndex = this.itemIndex + 1;
                    this.fileName = this.itemCollection[this.itemIndex].FileName;
                }
            }
            else if (this.currentNode?.NextNode != null)
            {
                this.currentNode = this.currentNode.NextNode;
                this.fileName = ((CatalogTreeNodeProduct)this.currentNode.Tag).AssemblyDrawingPath;
            }

            // The buttons are refreshed and the symbol reloaded even when the position did not
            // change.
            this.InitControlStatus();
            this.InfoSymbol_Load(null, null);
        }

        private void btnPrevious_Click(object sender, EventArgs e)
        {
            if (this.itemCollection != null)
            {
                // Mirrors btnNext_Click: only a non-directory item directly before the current one
                // is reachable, and tree mode moves to the previous sibling.
                if (this.itemIndex - 1 >= 0 && !this.itemCollection[this.itemIndex - 1].IsDir)
                {
                    this.itemIndex = this.itemIndex - 1;
                    this.fileName = this.itemCollection[this.itemIndex].FileName;
                }
            }
            else if (this.currentNode?.PrevNode != null)
            {
                this.currentNode = this.currentNode.PrevNode;
                this.fileName = ((CatalogTreeNodeProduct)this.currentNode.Tag).AssemblyDrawingPath;
            }

            this.InitControlStatus();
            this.InfoSymbol_Load(null, null);
        }

        /// <summary>
        /// Aktiviert(Deakiviert) die Buttons zum anzeigen der Nachfolger/Vorgänger Produkten. 
        /// </summary>
        private void InitControlStatus()
        {
            if (this.itemCollection != null)
            {
                // These use the same conditions as the click handlers, so a button is enabled
                // exactly when its click would move. Example with three items at index 2: Next
                // checks 3 <= 2, which is false, so Next is disabled. Previous is enabled if item
                // 1 is not a directory.
                this.btnPrevious.Enabled = this.itemIndex - 1 >= 0 && !this.itemCollection[this.itemIndex - 1].IsDir;
                this.btnNext.Enabled = this.itemIndex + 1 <= this.itemCollection.Count - 1 && !this.itemCollection[this.itemIndex + 1].IsDir;
            }
            else
            {
                // Tree mode, and also the case where neither source was set: with a null node,
                // both buttons are disabled.
                this.btnPrevious.Enabled = (this.currentNode?.PrevNode != null);
                this.btnNext.Enabled = (this.currentNode?.NextNode != null);
            }
        }

        /// <summary>
        /// Positioniert die Gruppe mit den Symboldetails.
        /// </summary>
        private void MoveDataGroup()
        {
            // Inflate(-8, -8) shrinks the rectangle by 8 pixels on each side. A 300x200 client
            // area gives location (8, 8) and width 284. The group keeps its own height, so only
            // its position and width follow the page.
            this.pageDetails.SuspendLayout();
            System.Drawing.Rectangle clientBounds = this.pageDetails.ClientRectangle;
            clientBounds.Inflate(-8, -8);

            this.grpData.SetBounds(clientBounds.Location.X,
                                   clientBounds.Location.Y,
                                   clientBounds.Size.Width,
                                   this.grpData.Size.Height);
            this.pageDetails.ResumeLayout();
        }
        #endregion

        #region Private-Events
        /// <summary>
        /// Eine Ereignis Methode die aufgerufen wird, wenn das Layout neu berechnet wird.
        /// </summary>
        /// <param name="sender">Der Absender.</param>
        /// <param name="e">Mehr Information über das Ereignis.</param>
        private void pageDetails_Layout(object sender, LayoutEventArgs e)
        {
            // Runs on every layout pass of the details page, so the data group tracks resizing of
            // the dialog.
            this.MoveDataGroup();
        }
        #endregion

        #region Public-Properties
        /// <summary>
        /// Setting this neither refreshes the buttons nor reloads the symbol. The next click
        /// navigates relative to the new value.
        /// </summary>
        public int ItemIndex
        {
            get { return this.itemIndex; }

            set { this.itemIndex = value; }
        }
        #endregion

        #region Component-Designer generated code
        /// <summary>
        /// Vom Designer verwendete Methode. Der Inhalt dieser Methode entspricht dem,
        /// was mit dem Haupt-Editor für das Code-Modul des entsprechenden Typs erstellt wurde.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InfoSymbol));
            Infragistics.Win.UltraWinTabControl.UltraTab ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
            Infragistics.Win.UltraWinTabControl.UltraTab ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
            this.pageView = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
            this.view2DControl = new Torvolio.CyCore.V2D.View2DControl();
            this.pageDetails = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
            this.grpData = new Infragistics.Win.Misc.UltraGroupBox();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblPathValue = new Torvolio.CyGUI.Controls.PathLabel();
            this.lblPath = new System.Windows.Forms.Label();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.tabPanel = new System.Windows.Forms.Panel();
            this.btnNext = new System.Windows.Forms.Button();
            this.btnPrevious = new System.Windows.Forms.Button();
            this.tabControl = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
            this.ultraTabSharedControlsPage = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
            this.pageView.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.view2DControl)).BeginInit();
            this.pageDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpData)).BeginInit();
            this.grpData.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            this.tabPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
            this.tabControl.SuspendLayout();
            this.SuspendLayout();
            // 
            // pageView
            // 
            this.pageView.Controls.Add(this.view2DControl);
            resources.ApplyResources(this.pageView, "pageView");
            this.pageView.Name = "pageView";
            // 
            // view2DControl
            // 
            resources.ApplyResources(this.view2DControl, "view2DControl");
            this.view2DControl.BackColor = System.Drawing.Color.White;
            this.view2DControl.Name = "view2DControl";
            // 
            // pageDetails
            // 
            this.pageDetails.Controls.Add(this.grpData);
            resources.ApplyResources(this.pageDetails, "pageDetails");
            this.pageDetails.Name = "pageDetails";
            this.pageDetails.Layout += new System.Windows.Forms.LayoutEventHandler(this.pageDetails_Layout);
            // 
            // grpData
            // 
            resources.ApplyResources(this.grpData, "grpData");
            this.grpData.BackColorInternal = System.Drawing.Color.Transparent;
            this.grpData.Controls.Add(this.numHeight);
            this.grpData.Controls.Add(this.numWidth);
            this.grpData.Controls.Add(this.lblPathValue);
            this.grpData.Controls.Add(this.lblPath);
            this.grpData.Controls.Add(this.lblHeight);
            this.grpData.Controls.Add(this.lblWidth);
            this.grpData.Name = "grpData";
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            this.numHeight.Editable = false;
            this.numHeight.LabelWidth = 24;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            this.numWidth.Editable = false;
            this.numWidth.LabelWidth = 24;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // lblPathValue
            // 
            resources.ApplyResources(this.lblPathValue, "lblPathValue");
            this.lblPathValue.BackColor = System.Drawing.Color.Transparent;
            this.lblPathValue.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblPathValue.Name = "lblPathValue";
            // 
            // lblPath
            // 
            this.lblPath.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.lblPath, "lblPath");
            this.lblPath.Name = "lblPath";
            // 
            // lblHeight
            // 
            this.lblHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // lblWidth
            // 
            this.lblWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // tabPanel
            // 
            this.tabPanel.Controls.Add(this.btnNext);
            this.tabPanel.Controls.Add(this.btnPrevious);
            this.tabPanel.Controls.Add(this.tabControl);
            resources.ApplyResources(this.tabPanel, "tabPanel");
            this.tabPanel.Name = "tabPanel";
            // 
            // btnNext
            // 
            resources.ApplyResources(this.btnNext, "btnNext");
            this.btnNext.Name = "btnNext";
            this.btnNext.UseVisualStyleBackColor = true;
            this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
            // 
            // btnPrevious
            // 
            resources.ApplyResources(this.btnPrevious, "btnPrevious");
            this.btnPrevious.Name = "btnPrevious";
            this.btnPrevious.UseVisualStyleBackColor = true;
            this.btnPrevious.Click += new System.EventHandler(this.btnPrevious_Click);
            // 
            // tabControl
            // 
            this.tabControl.Controls.Add(this.ultraTabSharedControlsPage);
            this.tabControl.Controls.Add(this.pageView);
            this.tabControl.Controls.Add(this.pageDetails);
            resources.ApplyResources(this.tabControl, "tabControl");
            this.tabControl.Name = "tabControl";
            this.tabControl.SharedControlsPage = this.ultraTabSharedControlsPage;
            ultraTab1.TabPage = this.pageView;
            resources.ApplyResources(ultraTab1, "ultraTab1");
            ultraTab1.ForceApplyResources = "";
            ultraTab2.TabPage = this.pageDetails;
            resources.ApplyResources(ultraTab2, "ultraTab2");
            ultraTab2.ForceApplyResources = "";
            this.tabControl.Tabs.AddRange(new Infragistics.Win.UltraWinTabControl.UltraTab[] {
            ultraTab1,
            ultraTab2});
            // 
            // ultraTabSharedControlsPage
            // 
            resources.ApplyResources(this.ultraTabSharedControlsPage, "ultraTabSharedControlsPage");
            this.ultraTabSharedControlsPage.Name = "ultraTabSharedControlsPage";
            // 
            // InfoSymbol
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.tabPanel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
            this.Name = "InfoSymbol";
            this.Load += new System.EventHandler(this.InfoSymbol_Load);
            this.Controls.SetChildIndex(this.tabPanel, 0);
            this.pageView.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.view2DControl)).EndInit();
            this.pageDetails.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpData)).EndInit();
            this.grpData.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            this.tabPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
