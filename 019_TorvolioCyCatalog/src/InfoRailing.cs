/*
 * Shows a catalog object in a 3D preview tab and its details in a second tab, and lets the user
 * change the object's drop mode and the base height behind its DefaultZ. LoadObject loads the file
 * through a preview loader from the IO registry, fills the labels from the object's info chunk and
 * measures its world extents. StoreInitialValues then records drop mode and base height as a
 * baseline and copies them into the controls. UpdateDialogData moves values between controls and
 * the object in either direction. On OK, or before Previous/Next switches item, current values are
 * compared with the baseline and the file is saved only if they differ, after confirmation when
 * navigating.
 */
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using CatalogTreeView = Torvolio.CyGUI.Controls.CatalogTreeView;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinTabControl;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyCatalog
{
    /// <summary>
    /// Informationsdialog
    /// </summary>
    public class InfoRailing : CyDialog
    {
        private Panel tabPanel;
        private UltraTabControl tabControl;
        private UltraTabPageControl pageView;
        private UltraTabPageControl pageDetails;
        private UltraGroupBox grpCommon;
        private Panel pagePanel;
        private Panel prvPanel;
        private TorvolioPreview prvControl;
        private UltraTabSharedControlsPage ultraTabSharedControlsPage;
        private Label lblProductValue;
        private Label lblProduct;
        private Label lblDepth;
        private Label lblHeight;
        private Label lblWidth;
        private Label lblPath;
        private PathLabel lblPathValue;
        private Torvolio.CyGUI.Controls.NumericEditor numWidth;
        private Torvolio.CyGUI.Controls.NumericEditor numHeight;
        private Torvolio.CyGUI.Controls.NumericEditor numDepth;
        private UltraGroupBox grpData;
        private Label lblCompanyLink;
        private Label lblProductLink;
        private Label lblCompanyValue;
        private Label lblCompany;
        private CyLinkLabel lnkProductLink;
        private CyLinkLabel lnkCompanyLink;
        private PdfChunkButton btnPDF;
        private Button btnNext;
        private Button btnPrevious;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Path of the file last handled by a preview loader; SaveObject writes back to it. Keeps
        /// the earlier path when no preview loader accepts a new file.
        /// </summary>
        private string currentFileName;
        /// <summary>
        /// Decoded info chunk of a loaded object; replaced only when an info chunk is found and
        /// decodes, so it can still hold data from an earlier object.
        /// </summary>
        private Torvolio.CyVisu.Files.CygFileInfo fileInfo;
        /// <summary>
        /// World extents of the loaded object. Its z value is the height used to convert between
        /// the object's DefaultZ and the base value shown in numDefaultZ; x and y fill width and
        /// depth.
        /// </summary>
        private Torvolio.CyMath.Vector3 worldExtends;
        /// <summary>
        /// Baseline captured by StoreInitialValues after each load: the drop mode and the base
        /// height (DefaultZ minus half the height). It is compared with current values to decide
        /// whether to save.
        /// </summary>
        private Torvolio.CyVisu.Public.DropMode initialDropMode;
        private double initialDefaultZ;
        /// <summary>
        /// List navigation source; when set, it takes precedence over currentTreeNode in every
        /// navigation method.
        /// </summary>
        private readonly List<CatalogListViewItem> itemCollection;
        /// <summary>
        /// Position of the shown entry in itemCollection.
        /// </summary>
        private int itemIndex;
        private Label lblDropMode;
        private ComboBox cboDropMode;
        private Label lblDefaultZ;
        private Torvolio.CyGUI.Controls.NumericEditor numDefaultZ;
        /// <summary>
        /// Tree navigation source used when itemCollection is null; navigation moves between
        /// sibling nodes whose Tag is a CatalogTreeNodeProduct.
        /// </summary>
        private TreeNode currentTreeNode;

        /// <summary>
        /// Konstruktor
        /// </summary>
        public InfoRailing()
            : base(DialogCreateFlags.SizableBounds
            | DialogCreateFlags.UseCurrentAppIcon)
        {
            InitializeComponent();
            this.Icon = VersionResources.AppIcon;
            // Stays empty because this constructor loads no file and sets neither navigation
            // source.
            currentFileName = string.Empty;
        }

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="fileName">Dateiname</param>
        /// <param name="internalName">Bezeichner</param>
        /// <param name="treeNode">Knoten für die Navigation</param>
        public InfoRailing(string fileName, string internalName, TreeNode treeNode = null)
            : base(DialogCreateFlags.SizableBounds
            | DialogCreateFlags.UseCurrentAppIcon)
        {
            InitializeComponent();
            // Without a tree node the navigation buttons keep their designer state, and clicking
            // them does nothing.
            if (treeNode != null)
            {
                currentTreeNode = treeNode;
                UpdateNavigationButtons();
            }

            LoadObject(fileName, internalName);
        }
        /// <summary>
        /// Konstuktor nur für den .XSI2
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="internalName"></param>
        /// <param name="itemCollection"></param>
        public InfoRailing(string fileName, string internalName, List<CatalogListViewItem> itemCollection = null)
            : base(DialogCreateFlags.SizableBounds
            | DialogCreateFlags.UseCurrentAppIcon)
        {
            InitializeComponent();

            if (itemCollection != null)
            {
                this.itemCollection = itemCollection;
                // Directory entries are skipped by the match. If fileName is not in the list,
                // FindIndex returns -1, so Previous is disabled and Next targets the first entry
                // when that entry is a file.
                itemIndex = this.itemCollection.FindIndex(e => !e.IsDir && e.FileName == fileName);
                UpdateNavigationButtons();
            }

            LoadObject(fileName, internalName);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.components?.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// OnInitDialog
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">EventArgs</param>
        protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
        {
            base.OnInitDialog(sender, e);

            // Runs after the constructor has loaded the object, so the baseline holds the values
            // as loaded from the file and the controls show them.
            StoreInitialValues();
        }

        /// <summary>
        /// UpdateDialogData
        /// </summary>
        /// <param name="updateDialogData">Flag für Übertragungsrichtung</param>
        /// <returns>UpdateDialogDataResult</returns>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Setting cboDropMode.SelectedItem below raises SelectedValueChanged, whose handler
            // calls back into this method. The base-class flag turns that nested call into a no-op
            // returning None, so half-updated control state is not written back into the object.
            if (this.updatingDialogData)
            {
                return UpdateDialogDataResult.None;
            }

            // With nothing loaded, report Error without touching the controls or the flag.
            if (this.prvControl.CurrentObject == null)
            {
                return UpdateDialogDataResult.Error;
            }

            this.updatingDialogData = true;

            try
            {
                UpdateDialogDataResult retVal;
                if (updateDialogData)
                {
                    if (this.prvControl.CurrentObject != null)
                    {
                        this.prvControl.CurrentObject.DropMode = (DropMode)this.cboDropMode.SelectedItem;

                        if (this.prvControl.CurrentObject != null
                            && this.worldExtends != null)
                        {
                            // The object stores DefaultZ at its centre: entered base plus half the
                            // height. Example: height 2.0 and entered base 0.75 give DefaultZ
                            // 1.75. Without extents, DefaultZ is left unchanged.
                            this.prvControl.CurrentObject.DefaultZ = this.numDefaultZ.Value + 0.5 * this.worldExtends.z;
                        }
                    }

                    retVal = UpdateDialogDataResult.FromControl;
                }
                else
                {
                    if (this.prvControl.CurrentObject != null)
                    {
                        this.cboDropMode.SelectedItem = this.prvControl.CurrentObject.DropMode;

                        if (this.worldExtends != null)
                        {
                            // Inverse of the conversion in the control-to-object branch: the centre
                            // DefaultZ minus half the world height gives the base shown to the
                            // user, so a load and save round-trip keeps the value.
                            this.numDefaultZ.Value = this.prvControl.CurrentObject.DefaultZ - 0.5 * this.worldExtends.z;
                        }

                    }

                    retVal = UpdateDialogDataResult.FromObject;
                }

                // The base height is editable only in ObjectSnap mode. This runs after either
                // direction, so it follows both user picks and loaded values.
                this.numDefaultZ.Enabled = (DropMode)this.cboDropMode.SelectedItem == DropMode.ObjectSnap ? true : false;


                return retVal;
            }
            finally
            {
                // Reset in finally so an exception does not leave every later call returning None.
                this.updatingDialogData = false;
            }
        }

        /// <summary>
        /// OnFinishingDialog
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">EventArgs</param>
        protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
        {
            base.OnFinishingDialog(sender, e);

            // Any result other than OK leaves the file untouched.
            if (e.Result != DialogResult.OK)
            {
                return;
            }

            // Pull the final control values into the object before comparing them with the
            // baseline.
            UpdateDialogData(true);

            DropMode actualDropMode = DropMode.World;
            double actualDefaultZ = 0d;

            if (this.prvControl.CurrentObject != null)
            {
                actualDropMode = this.prvControl.CurrentObject.DropMode;

                if (this.worldExtends != null)
                {
                    // Same conversion as StoreInitialValues, so both sides of the comparison are
                    // base heights. Without extents the value stays 0.
                    actualDefaultZ = this.prvControl.CurrentObject.DefaultZ - 0.5 * this.worldExtends.z;
                }
            }

            if (this.prvControl.CurrentObject != null)
            {
                if (!Util.NearEqual(this.initialDefaultZ, actualDefaultZ)
                    || this.initialDropMode != actualDropMode)
                {
                    this.prvControl.SaveObject(this.prvControl.CurrentObject, this.currentFileName);
                }
            }
        }

        /// <summary>
        /// Wird ausgelöst wenn sich seitens des Layoutsystems die Einstellungen von Controls ändern.
        /// </summary>
        /// <param name="e">Der Absender.</param>
        /// <param name="x">Die Ereignisargumente.</param>
        private void pageDetails_Layout(object e, System.Windows.Forms.LayoutEventArgs x)
        {
            if (x == null)
            {
                return;
            }

            // Only a Bounds change whose affected control is a tab page triggers rearranging.
            // Layout events raised for child controls, such as the group boxes that ArrangeDetails
            // resizes, are ignored.
            if (!(x.AffectedControl is Infragistics.Win.UltraWinTabControl.UltraTabPageControl))
            {
                return;
            }

            if (x.AffectedProperty != "Bounds")
            {
                return;
            }

            ArrangeDetails();
        }


        /// <summary>
        /// Der Handler des SelectedValueChanged-Ereignisses der Absetzmodus-Auswahl.
        /// </summary>
        /// <param name="e">Der Absender.</param>
        /// <param name="x">Die Ereignisargumente.</param>
        private void cboDropMode_SelectedValueChanged(object e, System.EventArgs x)
        {
            // Pushes the chosen drop mode into the object at once, which also updates whether
            // numDefaultZ is enabled. During UpdateDialogData's own writes the guard makes this
            // call a no-op.
            UpdateDialogData(true);
        }

        /// <summary>
        /// previousChunk aufruf (.XSI2)
        /// </summary>
        /// <param name="e"></param>
        /// <param name="x"></param>
        private void btnPrevious_Click(object e, EventArgs x)
        {
            // With neither a list nor a tree node there is nothing to move through.
            if (itemCollection == null && currentTreeNode == null)
                return;
            // Offers to save the current object before it is replaced. Choosing Cancel only skips
            // the save; navigation still goes ahead.
            AskSaveChanges();
            if (itemCollection != null)
            {
                // Moves only onto a file entry. At the start of the list, or when the previous
                // entry is a directory, the index stays put and LoadCurrentItem reloads the same
                // item.
                if (itemIndex - 1 >= 0 && !itemCollection[itemIndex - 1].IsDir)
                {
                    itemIndex--;
                }
            }
            else
            {
                // PrevNode is the previous sibling, so tree navigation stays under the node's
                // parent.
                if (currentTreeNode.PrevNode != null)
                    currentTreeNode = currentTreeNode.PrevNode;
            }
            LoadCurrentItem();
        }

        /// <summary>
        /// nextChunk aufruf (.XSI2)
        /// </summary>
        /// <param name="e"></param>
        /// <param name="x"></param>
        private void btnNext_Click(object e, EventArgs x)
        {
            if (itemCollection == null && currentTreeNode == null)
                return;
            AskSaveChanges();
            if (itemCollection != null)
            {
                // Mirror of Previous: at the end of the list, or before a directory, the index
                // stays and the same item is reloaded.
                if (itemIndex + 1 <= itemCollection.Count - 1 && !itemCollection[itemIndex + 1].IsDir)
                {
                    itemIndex++;
                }
            }
            else
            {
                if (currentTreeNode.NextNode != null)
                    currentTreeNode = currentTreeNode.NextNode;
            }
            LoadCurrentItem();
        }

        /// <summary>
        /// Pushes control values into the object, then asks whether to save when drop mode or base
        /// height differ from the baseline set by StoreInitialValues. The object is saved to
        /// currentFileName only on OK. Does nothing when no object is loaded.
        /// </summary>
        private void AskSaveChanges()
        {
            UpdateDialogData(true);
            if (this.prvControl.CurrentObject != null)
            {
                double actualDefaultZ = 0d;
                DropMode actualDropMode = this.prvControl.CurrentObject.DropMode;

                if (this.worldExtends != null)
                {
                    actualDefaultZ = this.prvControl.CurrentObject.DefaultZ - 0.5 * this.worldExtends.z;
                }
                if (!Util.NearEqual(this.initialDefaultZ, actualDefaultZ)
                    || this.initialDropMode != actualDropMode)
                {
                    DialogResult res = MessageBox.Show("Möchten Sie das geänderte Objekt speichern?", "Achtung!", MessageBoxButtons.OKCancel, MessageBoxIcon.Question);
                    if (res == DialogResult.OK)
                    {
                        this.prvControl.SaveObject(this.prvControl.CurrentObject, this.currentFileName);
                    }
                }

            }
        }

        /// <summary>
        /// Buttons are updated from the new position before loading. In list mode the entry's Text
        /// becomes the product label; in tree mode the label starts empty and only an info chunk
        /// fills it. StoreInitialValues runs last, so the new object's values become the baseline.
        /// </summary>
        private void LoadCurrentItem()
        {
            UpdateNavigationButtons();
            if (itemCollection != null)
                LoadObject(itemCollection[itemIndex].FileName, itemCollection[itemIndex].Text);
            else
                LoadObject(((CatalogTreeView.CatalogTreeNodeProduct)currentTreeNode.Tag).AssemblyDrawingPath, string.Empty);
            StoreInitialValues();
        }

        /// <summary>
        /// Records the loaded object's drop mode and base height as the baseline, then copies them
        /// into the controls. If extents are unknown, initialDefaultZ keeps its earlier value.
        /// </summary>
        private void StoreInitialValues()
        {
            if (this.prvControl.CurrentObject != null)
            {
                this.initialDropMode = this.prvControl.CurrentObject.DropMode;
                if (this.worldExtends != null)
                {
                    this.initialDefaultZ = this.prvControl.CurrentObject.DefaultZ - 0.5 * this.worldExtends.z;
                }
                this.UpdateDialogData(false);
            }
        }

        /// <summary>
        /// Each button is enabled only when the neighbouring position holds a file: a non-directory
        /// list entry, or an existing sibling tree node. Example: list [dir, a, b] at index 1
        /// disables Previous and enables Next.
        /// </summary>
        private void UpdateNavigationButtons()
        {
            if (itemCollection != null)
            {
                btnPrevious.Enabled = (itemIndex - 1 >= 0 && !itemCollection[itemIndex - 1].IsDir);
                btnNext.Enabled = (itemIndex + 1 <= itemCollection.Count - 1 && !itemCollection[itemIndex + 1].IsDir);
            }
            else
            {
                btnPrevious.Enabled = (currentTreeNode.PrevNode != null ? true : false);
                btnNext.Enabled = (currentTreeNode.NextNode != null ? true : false);
            }


        }

        /// <summary>
        /// Chooses a loader from the IO registry by the file's extension, using it only if it can
        /// produce a preview node. If no loader matches, the previous scene, current object and
        /// currentFileName remain, but the labels are still reset and the path label shows the new
        /// name.
        /// </summary>
        private void LoadObject(string fileName, string internalName)
        {
            // Rebinding lists every DropMode value again on each load.
            this.cboDropMode.DataSource = Enum.GetValues(typeof(DropMode));
            this.Icon = VersionResources.AppIcon;
            ILoaderPreviewNodeProvider obj = IOManager.IORegistry[CyFileType.Cg2FileExtension3]
                .FindLoaderByExtension(fileName) as ILoaderPreviewNodeProvider;

            if (obj != null)
            {
                ISceneNode previewNode = obj.LoadPreviewObject(fileName);

                this.currentFileName = fileName;
                this.prvControl.ClearScene();
                this.prvControl.Scene.AddObject(previewNode);
                this.prvControl.CurrentObject = previewNode;

                if (this.prvControl.CurrentObject != null)
                {
                    // Keeps the object from being moved in the preview.
                    this.prvControl.CurrentObject.Moveable = false;
                }

                this.prvControl.ShowAll();
            }

            // Defaults come first: the passed name, the preview's ObjectURL and the company
            // strings from resources. An info chunk found below overrides them.
            this.lblProductValue.Text = internalName;

            this.lnkProductLink.SetValues(this.prvControl.ObjectURL, this.prvControl.ObjectURL);

            this.lblCompanyValue.Text = ResourceHelper.GetString("strDefaultObjectCompany");

            this.lnkCompanyLink.SetValues(
                ResourceHelper.GetString("strDefaultObjectCompanyLink"),
                ResourceHelper.GetString("strDefaultObjectCompanyLinkText"));

            if (this.prvControl.CurrentObject != null)
            {
                this.worldExtends = this.prvControl.CurrentObject.GetWorldExtends();

                // Extents map x to width, z to height and y to depth.
                this.numWidth.Value = this.worldExtends.x;
                this.numHeight.Value = this.worldExtends.z;
                this.numDepth.Value = this.worldExtends.y;

                // Cleared first so a PDF from the previous object is not offered. If several PDF
                // chunks exist, the last one wins.
                this.btnPDF.PdfChunk = null;
                foreach (FileChunk item in this.prvControl.CurrentObject.NonVisualChunks)
                {
                    if (item.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PDF)
                    {
                        this.btnPDF.PdfChunk = item;
                    }

                    if (item.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
                    {
                        this.fileInfo = CygFile.DecodeInfoChunk(item);

                        // A null decode result leaves the default labels in place.
                        if (this.fileInfo != null)
                        {
                            this.lblProductValue.Text = this.fileInfo.Product;

                            this.lnkProductLink.SetValues(
                                this.fileInfo.ProductLink,
                                this.fileInfo.ProductLinkText);

                            this.lblCompanyValue.Text = this.fileInfo.Company;

                            this.lnkCompanyLink.SetValues(
                                this.fileInfo.CompanyLink,
                                this.fileInfo.CompanyLinkText);
                        }
                    }
                }
            }

            this.lblPathValue.Text = fileName;
            this.ToolTips.SetToolTip(this.lblPathValue, this.lblPathValue.Text);

        }

        /// <summary>
        /// Informationsbildschirm
        /// </summary>
        private void ArrangeDetails()
        {
            // Lays out the details tab with an 8-pixel margin. grpCommon spans the inner width at
            // its own height, grpData sits 8 pixels below it, and value labels stretch to 8 pixels
            // short of the PDF button or the group's right edge. Example: a 400-pixel-wide page
            // gives groups 384 pixels wide starting at (8, 8).
            this.pageDetails.SuspendLayout();
            Rectangle rect = this.pageDetails.ClientRectangle;
            rect.Inflate(-8, -8);
            this.grpCommon.SetBounds(rect.Location.X, rect.Location.Y, rect.Size.Width, this.grpCommon.Size.Height);

            this.lblProductValue.Width = this.btnPDF.Location.X - this.lblProductValue.Location.X - 8;
            this.lnkProductLink.Width = this.btnPDF.Location.X - this.lnkProductLink.Location.X - 8;

            this.lblCompanyValue.Width = this.grpCommon.Width - this.lblCompanyValue.Location.X - 8;
            this.lnkCompanyLink.Width = this.grpCommon.Width - this.lnkCompanyLink.Location.X - 8;

            rect.Offset(0, this.grpCommon.Size.Height + 8);
            this.grpData.SetBounds(rect.Location.X, rect.Location.Y, rect.Size.Width, this.grpData.Size.Height);
            this.lblPathValue.Width = this.grpData.Width - this.lblPathValue.Location.X - 8;

            this.pageDetails.ResumeLayout();
        }

        /// <summary>
        /// Setting this changes only the stored position. Buttons and the shown object are not
        /// updated; the next Previous or Next click works from this index.
        /// </summary>
        public int ItemIndex
        {
            get { return itemIndex; }
            set { itemIndex = value; }
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// InitializeComponent
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources =
                new System.ComponentModel.ComponentResourceManager(typeof(InfoRailing));
            Infragistics.Win.UltraWinTabControl.UltraTab tab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
            Infragistics.Win.UltraWinTabControl.UltraTab tab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();

            this.pageView = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
            this.pagePanel = new System.Windows.Forms.Panel();
            this.prvPanel = new System.Windows.Forms.Panel();
            this.prvControl = new Torvolio.Preview.TorvolioPreview();
            this.pageDetails = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
            this.grpData = new Infragistics.Win.Misc.UltraGroupBox();
            this.numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblPathValue = new Torvolio.CyGUI.Controls.PathLabel();
            this.lblPath = new System.Windows.Forms.Label();
            this.lblDepth = new System.Windows.Forms.Label();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.grpCommon = new Infragistics.Win.Misc.UltraGroupBox();
            this.btnPDF = new Torvolio.CyGUI.Controls.PdfChunkButton();
            this.lnkCompanyLink = new Torvolio.CyGUI.Controls.CyLinkLabel();
            this.lnkProductLink = new Torvolio.CyGUI.Controls.CyLinkLabel();
            this.lblCompanyLink = new System.Windows.Forms.Label();
            this.lblProductLink = new System.Windows.Forms.Label();
            this.lblCompanyValue = new System.Windows.Forms.Label();
            this.lblCompany = new System.Windows.Forms.Label();
            this.lblProductValue = new System.Windows.Forms.Label();
            this.lblProduct = new System.Windows.Forms.Label();
            this.tabPanel = new System.Windows.Forms.Panel();
            this.btnNext = new System.Windows.Forms.Button();
            this.btnPrevious = new System.Windows.Forms.Button();
            this.tabControl = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
            this.ultraTabSharedControlsPage = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
            this.numDefaultZ = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDefaultZ = new System.Windows.Forms.Label();
            this.lblDropMode = new System.Windows.Forms.Label();
            this.cboDropMode = new System.Windows.Forms.ComboBox();
            this.pageView.SuspendLayout();
            this.pagePanel.SuspendLayout();
            this.prvPanel.SuspendLayout();
            this.pageDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpData)).BeginInit();
            this.grpData.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numDepth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).BeginInit();
            this.grpCommon.SuspendLayout();
            this.tabPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
            this.tabControl.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numDefaultZ)).BeginInit();
            this.SuspendLayout();
            // 
            // pageView
            // 
            resources.ApplyResources(this.pageView, "pageView");
            this.pageView.Controls.Add(this.pagePanel);
            this.pageView.Name = "pageView";
            // 
            // pagePanel
            // 
            this.pagePanel.BackColor = System.Drawing.SystemColors.ControlLightLight;
            resources.ApplyResources(this.pagePanel, "pagePanel");
            this.pagePanel.Controls.Add(this.prvPanel);
            this.pagePanel.Name = "pagePanel";
            // 
            // prvPanel
            // 
            this.prvPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.prvPanel, "prvPanel");
            this.prvPanel.Controls.Add(this.prvControl);
            this.prvPanel.Name = "prvPanel";
            // 
            // prvControl
            // 
            resources.ApplyResources(this.prvControl, "prvControl");
            this.prvControl.AllowTorvolioTransfer = false;
            this.prvControl.AllowDrop = true;
            this.prvControl.BackgroundBottomColor = System.Drawing.Color.FromArgb(((int)(((byte)(127)))), ((int)(((byte)(255)))), ((int)(((byte)(127)))), ((int)(((byte)(0)))));
            this.prvControl.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.prvControl.BackgroundHighColor = System.Drawing.Color.FromArgb(((int)(((byte)(127)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))), ((int)(((byte)(0)))));
            this.prvControl.BackgroundLowColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(102)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.prvControl.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.HighQuality;
            this.prvControl.BackgroundTopColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))), ((int)(((byte)(0)))));
            this.prvControl.BackpicURL = "";
            this.prvControl.CurrentObject = null;
            this.prvControl.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.Shaded;
            this.prvControl.DrawSnapGhost = true;
            this.prvControl.FixedLineColor = System.Drawing.Color.Black;
            this.prvControl.FixedLines = false;
            this.prvControl.InternalLightsOn = true;
            this.prvControl.MaterialBasePath = "";
            this.prvControl.MeasurementFactor = 1D;
            this.prvControl.MeasurementLabel = "m";
            this.prvControl.MeasurementsVisible = true;
            this.prvControl.MenuEnabled = true;
            this.prvControl.Name = "prvControl";
            this.prvControl.ObjectBasePath = "";
            this.prvControl.ObjectsLightsOn = false;
            this.prvControl.ObjectURL = "";
            this.prvControl.Ortho = false;
            this.prvControl.PhiPsiLocked = false;
            this.prvControl.PickRadius = 7.5D;
            this.prvControl.RayAntialias = Torvolio.Preview.AntialiasMode.Default;
            this.prvControl.ShowFaceNormals = false;
            this.prvControl.ShowVertexNormals = false;
            this.prvControl.SnapEditing = false;
            this.prvControl.SnapEnabled = true;
            this.prvControl.SnapPointColor = System.Drawing.Color.FromArgb(((int)(((byte)(127)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.prvControl.SnapPointHighlightColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.prvControl.SnapPointRadius = 16;
            this.prvControl.SnapPointsVisible = false;
            this.prvControl.SnapPointTransparency = 0.25D;
            this.prvControl.SnapRadius = 0.3D;
            this.prvControl.SnapsOn = Torvolio.CyVisu.Public.SnapFlags.Vertex;
            this.prvControl.TextureBasePath = "";
            this.prvControl.UIEnabled = true;
            this.prvControl.ViewLocked = false;
            this.prvControl.Zoom = 100D;
            // 
            // pageDetails
            // 
            this.pageDetails.Controls.Add(this.grpData);
            this.pageDetails.Controls.Add(this.grpCommon);
            resources.ApplyResources(this.pageDetails, "pageDetails");
            this.pageDetails.Name = "pageDetails";
            this.pageDetails.Layout += new System.Windows.Forms.LayoutEventHandler(this.pageDetails_Layout);
            // 
            // grpData
            // 
            resources.ApplyResources(this.grpData, "grpData");
            this.grpData.BackColorInternal = System.Drawing.Color.Transparent;
            this.grpData.Controls.Add(this.lblDropMode);
            this.grpData.Controls.Add(this.cboDropMode);
            this.grpData.Controls.Add(this.lblDefaultZ);
            this.grpData.Controls.Add(this.numDefaultZ);
            this.grpData.Controls.Add(this.numDepth);
            this.grpData.Controls.Add(this.numHeight);
            this.grpData.Controls.Add(this.numWidth);
            this.grpData.Controls.Add(this.lblPathValue);
            this.grpData.Controls.Add(this.lblPath);
            this.grpData.Controls.Add(this.lblDepth);
            this.grpData.Controls.Add(this.lblHeight);
            this.grpData.Controls.Add(this.lblWidth);
            this.grpData.Name = "grpData";
            // 
            // numDepth
            // 
            resources.ApplyResources(this.numDepth, "numDepth");
            this.numDepth.BackColor = System.Drawing.Color.Transparent;
            this.numDepth.Editable = false;
            this.numDepth.LabelWidth = 24;
            this.numDepth.Name = "numDepth";
            this.numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal2Places;
            // 
            // numHeight
            // 
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            this.numHeight.Editable = false;
            this.numHeight.LabelWidth = 24;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal2Places;
            // 
            // numWidth
            // 
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            this.numWidth.Editable = false;
            this.numWidth.LabelWidth = 24;
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal2Places;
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
            resources.ApplyResources(this.lblPath, "lblPath");
            this.lblPath.BackColor = System.Drawing.Color.Transparent;
            this.lblPath.Name = "lblPath";
            // 
            // lblDepth
            // 
            resources.ApplyResources(this.lblDepth, "lblDepth");
            this.lblDepth.BackColor = System.Drawing.Color.Transparent;
            this.lblDepth.Name = "lblDepth";
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.BackColor = System.Drawing.Color.Transparent;
            this.lblHeight.Name = "lblHeight";
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.BackColor = System.Drawing.Color.Transparent;
            this.lblWidth.Name = "lblWidth";
            // 
            // grpCommon
            // 
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.BackColorInternal = System.Drawing.Color.Transparent;
            this.grpCommon.Controls.Add(this.btnPDF);
            this.grpCommon.Controls.Add(this.lnkCompanyLink);
            this.grpCommon.Controls.Add(this.lnkProductLink);
            this.grpCommon.Controls.Add(this.lblCompanyLink);
            this.grpCommon.Controls.Add(this.lblProductLink);
            this.grpCommon.Controls.Add(this.lblCompanyValue);
            this.grpCommon.Controls.Add(this.lblCompany);
            this.grpCommon.Controls.Add(this.lblProductValue);
            this.grpCommon.Controls.Add(this.lblProduct);
            this.grpCommon.Name = "grpCommon";
            // 
            // btnPDF
            // 
            resources.ApplyResources(this.btnPDF, "btnPDF");
            this.btnPDF.Name = "btnPDF";
            // 
            // lnkCompanyLink
            // 
            resources.ApplyResources(this.lnkCompanyLink, "lnkCompanyLink");
            this.lnkCompanyLink.Name = "lnkCompanyLink";
            // 
            // lnkProductLink
            // 
            resources.ApplyResources(this.lnkProductLink, "lnkProductLink");
            this.lnkProductLink.Name = "lnkProductLink";
            // 
            // lblCompanyLink
            // 
            resources.ApplyResources(this.lblCompanyLink, "lblCompanyLink");
            this.lblCompanyLink.BackColor = System.Drawing.Color.Transparent;
            this.lblCompanyLink.Name = "lblCompanyLink";
            // 
            // lblProductLink
            // 
            resources.ApplyResources(this.lblProductLink, "lblProductLink");
            this.lblProductLink.BackColor = System.Drawing.Color.Transparent;
            this.lblProductLink.Name = "lblProductLink";
            // 
            // lblCompanyValue
            // 
            resources.ApplyResources(this.lblCompanyValue, "lblCompanyValue");
            this.lblCompanyValue.BackColor = System.Drawing.Color.Transparent;
            this.lblCompanyValue.Name = "lblCompanyValue";
            // 
            // lblCompany
            // 
            resources.ApplyResources(this.lblCompany, "lblCompany");
            this.lblCompany.BackColor = System.Drawing.Color.Transparent;
            this.lblCompany.Name = "lblCompany";
            // 
            // lblProductValue
            // 
            resources.ApplyResources(this.lblProductValue, "lblProductValue");
            this.lblProductValue.BackColor = System.Drawing.Color.Transparent;
            this.lblProductValue.Name = "lblProductValue";
            // 
            // lblProduct
            // 
            resources.ApplyResources(this.lblProduct, "lblProduct");
            this.lblProduct.BackColor = System.Drawing.Color.Transparent;
            this.lblProduct.Name = "lblProduct";
            // 
            // tabPanel
            // 
            resources.ApplyResources(this.tabPanel, "tabPanel");
            this.tabPanel.Controls.Add(this.btnNext);
            this.tabPanel.Controls.Add(this.btnPrevious);
            this.tabPanel.Controls.Add(this.tabControl);
            this.tabPanel.Name = "tabPanel";
            // 
            // btnNext
            // 
            resources.ApplyResources(this.btnNext, "btnNext");
            this.btnNext.Name = "btnNext";
            this.btnNext.UseVisualStyleBackColor = true;
            this.btnNext.Click += new System.EventHandler(btnNext_Click);
            // 
            // btnPrevious
            // 
            resources.ApplyResources(this.btnPrevious, "btnPrevious");
            this.btnPrevious.Name = "btnPrevious";
            this.btnPrevious.UseVisualStyleBackColor = true;
            this.btnPrevious.Click += new System.EventHandler(btnPrevious_Click);
            // 
            // tabControl
            // 
            resources.ApplyResources(this.tabControl, "tabControl");
            this.tabControl.Controls.Add(this.ultraTabSharedControlsPage);
            this.tabControl.Controls.Add(this.pageView);
            this.tabControl.Controls.Add(this.pageDetails);
            this.tabControl.Name = "tabControl";
            this.tabControl.SharedControlsPage = this.ultraTabSharedControlsPage;
            tab1.TabPage = this.pageView;
            resources.ApplyResources(tab1, "ultraTab1");
            tab1.ForceApplyResources = "";
            tab2.TabPage = this.pageDetails;
            resources.ApplyResources(tab2, "ultraTab2");
            tab2.ForceApplyResources = "";
            this.tabControl.Tabs.AddRange(new Infragistics.Win.UltraWinTabControl.UltraTab[] {
            tab1,
            tab2});
            // 
            // ultraTabSharedControlsPage
            // 
            resources.ApplyResources(this.ultraTabSharedControlsPage, "ultraTabSharedControlsPage");
            this.ultraTabSharedControlsPage.Name = "ultraTabSharedControlsPage";
            // 
            // numDefaultZ
            // 
            resources.ApplyResources(this.numDefaultZ, "numDefaultZ");
            this.numDefaultZ.BackColor = System.Drawing.Color.Transparent;
            this.numDefaultZ.LabelWidth = 24;
            this.numDefaultZ.MaxValue = 1000D;
            this.numDefaultZ.MinValue = -1000D;
            this.numDefaultZ.Name = "numDefaultZ";
            this.numDefaultZ.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal2Places;
            // 
            // lblDefaultZ
            // 
            resources.ApplyResources(this.lblDefaultZ, "lblDefaultZ");
            this.lblDefaultZ.BackColor = System.Drawing.Color.Transparent;
            this.lblDefaultZ.Name = "lblDefaultZ";
            // 
            // lblDropMode
            // 
            resources.ApplyResources(this.lblDropMode, "lblDropMode");
            this.lblDropMode.Name = "lblDropMode";
            // 
            // cboDropMode
            // 
            this.cboDropMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDropMode.FormattingEnabled = true;
            resources.ApplyResources(this.cboDropMode, "cboDropMode");
            this.cboDropMode.Name = "cboDropMode";
            this.cboDropMode.SelectedValueChanged += new System.EventHandler(this.cboDropMode_SelectedValueChanged);
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.tabPanel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
            this.Name = "InfoRailing";
            this.Controls.SetChildIndex(this.tabPanel, 0);
            this.pageView.ResumeLayout(false);
            this.pagePanel.ResumeLayout(false);
            this.prvPanel.ResumeLayout(false);
            this.pageDetails.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpData)).EndInit();
            this.grpData.ResumeLayout(false);
            this.grpData.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numDepth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCommon)).EndInit();
            this.grpCommon.ResumeLayout(false);
            this.grpCommon.PerformLayout();
            this.tabPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
            this.tabControl.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numDefaultZ)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion

    }
}
