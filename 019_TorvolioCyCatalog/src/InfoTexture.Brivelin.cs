/*
 * Builds the texture info dialog's controls. A tab control holds a preview page and a details
 * page. The details page has name, width and height editors and labels for the path and file
 * details. Previous and next buttons are wired to OnNext and OnPrevious. Layout stays suspended
 * while controls are created and resources are applied, then it resumes.
 */
using System.Collections.Generic;
using System.ComponentModel;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCatalog
{
    public partial class InfoTexture
    {
        /// <summary>
        /// The constructors call this before touching any control. The width and height editors
        /// accept values from 0.0001 to 10000.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InfoTexture));
            Infragistics.Win.UltraWinTabControl.UltraTab ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
            Infragistics.Win.UltraWinTabControl.UltraTab ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
            this.pageView = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
            this.pagePanel = new System.Windows.Forms.Panel();
            this.picPreview = new Torvolio.CyGUI.Controls.PreviewPictureBox();
            this.pageDetails = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
            this.grpImageSize = new System.Windows.Forms.GroupBox();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.productDetails = new Torvolio.CyGUI.Controls.ProductDetailsControl();
            this.grpData = new System.Windows.Forms.GroupBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.lblDetailsValue = new System.Windows.Forms.Label();
            this.lblPathValue = new Torvolio.CyGUI.Controls.PathLabel();
            this.lblPath = new System.Windows.Forms.Label();
            this.lblDetails = new System.Windows.Forms.Label();
            this.tabPanel = new System.Windows.Forms.Panel();
            this.tabControl = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
            this.ultraTabSharedControlsPage = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
            this.btnNext = new System.Windows.Forms.Button();
            this.btnPrevious = new System.Windows.Forms.Button();
            this.pageView.SuspendLayout();
            this.pagePanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picPreview)).BeginInit();
            this.pageDetails.SuspendLayout();
            this.grpImageSize.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            this.grpData.SuspendLayout();
            this.tabPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
            this.tabControl.SuspendLayout();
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
            this.pagePanel.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.pagePanel, "pagePanel");
            this.pagePanel.Controls.Add(this.picPreview);
            this.pagePanel.Name = "pagePanel";
            //
            // picPreview
            //
            ((Infragistics.Win.UltraWinEditors.UltraPictureBox)(this.picPreview)).BorderShadowColor = System.Drawing.Color.Empty;
            ((Infragistics.Win.UltraWinEditors.UltraPictureBox)(this.picPreview)).BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ((Infragistics.Win.UltraWinEditors.UltraPictureBox)(this.picPreview)).DefaultImage = ((System.Drawing.Image)(resources.GetObject("picPreview.DefaultImage")));
            resources.ApplyResources(this.picPreview, "picPreview");
            ((Infragistics.Win.UltraWinEditors.UltraPictureBox)(this.picPreview)).ImageTransparentColor = System.Drawing.Color.Transparent;
            this.picPreview.Name = "picPreview";
            this.picPreview.PreviewDescription = "";
            this.picPreview.PreviewImage = null;
            this.picPreview.PreviewName = "";
            this.picPreview.ShowPreview = true;
            //
            // pageDetails
            //
            this.pageDetails.Controls.Add(this.grpImageSize);
            this.pageDetails.Controls.Add(this.productDetails);
            this.pageDetails.Controls.Add(this.grpData);
            resources.ApplyResources(this.pageDetails, "pageDetails");
            this.pageDetails.Name = "pageDetails";
            //
            // grpImageSize
            //
            this.grpImageSize.BackColor = System.Drawing.Color.Transparent;
            this.grpImageSize.Controls.Add(this.numHeight);
            this.grpImageSize.Controls.Add(this.numWidth);
            this.grpImageSize.Controls.Add(this.lblHeight);
            this.grpImageSize.Controls.Add(this.lblWidth);
            resources.ApplyResources(this.grpImageSize, "grpImageSize");
            this.grpImageSize.Name = "grpImageSize";
            this.grpImageSize.TabStop = false;
            //
            // numHeight
            //
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            this.numHeight.MaxValue = 10000D;
            this.numHeight.MinValue = 0.0001D;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Size;
            //
            // numWidth
            //
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            this.numWidth.MaxValue = 10000D;
            this.numWidth.MinValue = 0.0001D;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Size;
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
            // productDetails
            //
            this.productDetails.BackColor = System.Drawing.Color.Transparent;
            this.productDetails.Company = null;
            this.productDetails.CompanyLink = null;
            this.productDetails.CompanyLinkText = null;
            resources.ApplyResources(this.productDetails, "productDetails");
            this.productDetails.Name = "productDetails";
            this.productDetails.PdfData = null;
            this.productDetails.Product = null;
            this.productDetails.ProductLink = null;
            this.productDetails.ProductLinkText = null;
            //
            // grpData
            //
            this.grpData.BackColor = System.Drawing.Color.Transparent;
            this.grpData.Controls.Add(this.txtName);
            this.grpData.Controls.Add(this.lblName);
            this.grpData.Controls.Add(this.lblDetailsValue);
            this.grpData.Controls.Add(this.lblPathValue);
            this.grpData.Controls.Add(this.lblPath);
            this.grpData.Controls.Add(this.lblDetails);
            resources.ApplyResources(this.grpData, "grpData");
            this.grpData.Name = "grpData";
            this.grpData.TabStop = false;
            //
            // txtName
            //
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            //
            // lblName
            //
            this.lblName.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";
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
            // lblDetails
            //
            this.lblDetails.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.lblDetails, "lblDetails");
            this.lblDetails.Name = "lblDetails";
            //
            // lblDetailsValue
            //
            resources.ApplyResources(this.lblDetailsValue, "lblDetailsValue");
            this.lblDetailsValue.BackColor = System.Drawing.Color.Transparent;
            this.lblDetailsValue.Name = "lblDetailsValue";
            //
            // tabPanel
            //
            resources.ApplyResources(this.tabPanel, "tabPanel");
            this.tabPanel.Controls.Add(this.tabControl);
            this.tabPanel.Name = "tabPanel";
            //
            // tabControl
            //
            resources.ApplyResources(this.tabControl, "tabControl");
            this.tabControl.Controls.Add(this.ultraTabSharedControlsPage);
            this.tabControl.Controls.Add(this.pageView);
            this.tabControl.Controls.Add(this.pageDetails);
            ((Infragistics.Win.UltraWinTabControl.UltraTabControlBase)(this.tabControl)).SharedControlsPage = this.ultraTabSharedControlsPage;
            this.tabControl.Name = "tabControl";
            ultraTab1.TabPage = this.pageView;
            resources.ApplyResources(ultraTab1, "ultraTab1");
            ((Infragistics.Shared.SubObjectBase)(ultraTab1)).ForceApplyResources = "";
            ultraTab2.TabPage = this.pageDetails;
            resources.ApplyResources(ultraTab2, "ultraTab2");
            ((Infragistics.Shared.SubObjectBase)(ultraTab2)).ForceApplyResources = "";
            ((Infragistics.Win.UltraWinTabControl.UltraTabControlBase)(this.tabControl)).Tabs.AddRange(new Infragistics.Win.UltraWinTabControl.UltraTab[] { ultraTab1, ultraTab2 });
            //
            // ultraTabSharedControlsPage
            //
            resources.ApplyResources(this.ultraTabSharedControlsPage, "ultraTabSharedControlsPage");
            this.ultraTabSharedControlsPage.Name = "ultraTabSharedControlsPage";
            //
            // btnNext
            //
            resources.ApplyResources(this.btnNext, "btnNext");
            this.btnNext.Name = "btnNext";
            this.btnNext.UseVisualStyleBackColor = true;
            this.btnNext.Click += new System.EventHandler(this.OnNext);
            //
            // btnPrevious
            //
            resources.ApplyResources(this.btnPrevious, "btnPrevious");
            this.btnPrevious.Name = "btnPrevious";
            this.btnPrevious.UseVisualStyleBackColor = true;
            this.btnPrevious.Click += new System.EventHandler(this.OnPrevious);
            //
            // InfoTexture
            //
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.btnNext);
            this.Controls.Add(this.btnPrevious);
            this.Controls.Add(this.tabPanel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
            this.Name = "InfoTexture";
            this.Controls.SetChildIndex(this.tabPanel, 0);
            this.Controls.SetChildIndex(this.btnPrevious, 0);
            this.Controls.SetChildIndex(this.btnNext, 0);
            this.pageView.ResumeLayout(false);
            this.pagePanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picPreview)).EndInit();
            this.pageDetails.ResumeLayout(false);
            this.grpImageSize.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            this.grpData.ResumeLayout(false);
            this.grpData.PerformLayout();
            this.tabPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Panel tabPanel;
        private Infragistics.Win.UltraWinTabControl.UltraTabControl tabControl;
        private Infragistics.Win.UltraWinTabControl.UltraTabPageControl pageView;
        private Infragistics.Win.UltraWinTabControl.UltraTabPageControl pageDetails;
        private Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage ultraTabSharedControlsPage;
        private System.Windows.Forms.Label lblDetails;
        private Torvolio.CyGUI.Controls.PathLabel lblPathValue;
        private Torvolio.CyGUI.Controls.PreviewPictureBox picPreview;
        private System.Windows.Forms.GroupBox grpData;
        private System.Windows.Forms.Label lblDetailsValue;
        private System.Windows.Forms.Panel pagePanel;
        private Torvolio.CyGUI.Controls.ProductDetailsControl productDetails;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.GroupBox grpImageSize;
        private Torvolio.CyGUI.Controls.NumericEditor numHeight;
        private Torvolio.CyGUI.Controls.NumericEditor numWidth;
        private System.Windows.Forms.Label lblHeight;
        private System.Windows.Forms.Label lblWidth;
        private System.Windows.Forms.Label lblPath;
        private System.Windows.Forms.Button btnNext;
        private System.Windows.Forms.Button btnPrevious;
        private readonly IContainer components;
        private string m_ImageFile;
        /// <summary>
        /// The dialog owns this image. It is disposed when ReInitControls replaces it and in
        /// Dispose.
        /// </summary>
        private System.Drawing.Image m_ShownPreviewImage;
        /// <summary>
        /// This is the clone the controls edit. Its NameGuid has a translation entry that is
        /// removed on the next navigation or when the dialog finishes.
        /// </summary>
        private ImageData m_EditImageData;
        /// <summary>
        /// This holds the caller's object. OnFinishingDialog compares it with the edited copy to
        /// decide whether to raise ImageDataChanged.
        /// </summary>
        private ImageData m_OriginalImageData;
        /// <summary>
        /// This is null when no list was given, and navigation then does nothing.
        /// </summary>
        private readonly List<CatalogListViewItem> m_ItemCollection;
        /// <summary>
        /// FindIndex gives -1 when the file is not in the list. Next then moves to item 0.
        /// </summary>
        private int m_ItemIndex;
    }
}
