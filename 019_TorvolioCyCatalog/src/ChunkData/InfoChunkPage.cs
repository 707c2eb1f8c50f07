/*
 * Edits a file's info chunk as a page of text fields for product, company, comment, additional
 * info and object type, plus a tooltip title, text and image with a live preview. ReadChunk
 * decodes a chunk into the shared info object, Initialize copies it into the controls, and
 * WriteChunk copies the controls back and encodes a new chunk. The tooltip image is held in
 * tempImage, which this page owns and passes to both info and the preview. InitGraphics2D and
 * InitGoup lock the object type selector to one entry and make export store CygObjectType.None.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

using Torvolio.CyCore;

using Torvolio.CyVisu.Files;

using Infragistics.Win.UltraWinToolTip;

namespace Torvolio.CyCatalog.ChunkData
{
	public class InfoChunkPage : ChunkDataPage
	{
		// {{VDD_Control_Declarations
		private System.Windows.Forms.GroupBox   grpProduct;
		private System.Windows.Forms.TextBox    edtProductLink;
		private System.Windows.Forms.TextBox    edtProduct;
		private System.Windows.Forms.Label      lblProductLink;
		private System.Windows.Forms.Label      lblProduct;
		private System.Windows.Forms.GroupBox   grpCommon;
		private System.Windows.Forms.TextBox    edtComment;
		private System.Windows.Forms.TextBox    edtAdditionalInfo;
		private System.Windows.Forms.Label      lblComment;
		private System.Windows.Forms.Label      lblAdditionalInfo;
		private System.Windows.Forms.ComboBox   cboObjectType;
		private System.Windows.Forms.Label      lblObjectType;
		private System.Windows.Forms.GroupBox   grpCompany;
		private System.Windows.Forms.TextBox    edtCompanyLinkText;
		private System.Windows.Forms.Label      lblCompanyLinkText;
		private System.Windows.Forms.TextBox    edtCompanyLink;
		private System.Windows.Forms.TextBox    edtCompany;
		private System.Windows.Forms.Label      lblCompanyLink;
		private System.Windows.Forms.Label      lblCompany;
		private System.Windows.Forms.TextBox    edtProductLinkText;
		private System.Windows.Forms.Label      lblProductLinkText;
		private System.Windows.Forms.GroupBox grpToolTipInfos;
		private System.Windows.Forms.Button btnToolTipImage;
		private System.Windows.Forms.Label lblToolTipImageInfo;
		private System.Windows.Forms.Label lblToolTipImage;
		private System.Windows.Forms.TextBox txtToolTipText;
		private System.Windows.Forms.TextBox txtToolTipTitle;
		private System.Windows.Forms.Label lblToolTipText;
		private System.Windows.Forms.Label lblToolTipTitle;
		private Infragistics.Win.UltraWinToolTip.UltraToolTipManager ultraToolTipManager;
        private System.Windows.Forms.Label lblToolTipTest;
		private System.ComponentModel.IContainer components;

		// }}	

		private CygFileInfo info = null;
		/// <summary>
		/// Set by InitGraphics2D and InitGoup; while true, export stores CygObjectType.None
		/// whatever the selector shows.
		/// </summary>
		private bool initNew = false;
		/// <summary>
		/// The page disposes this image when the user picks a replacement.
		/// </summary>
		private Image tempImage = null;

		/// <summary>
		/// Registers the page under the info chunk ID with a localized description.
		/// </summary>
		public InfoChunkPage() : base(TorvolioChunkIDs.CYG_CHUNK_ID_INFO,
			ResourceHelper.GetString("strChunkInfoDescription"))
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// With no chunk read yet, this only selects the first object type entry.
		/// </summary>
		public override void Initialize()
		{
			CompleteData(false);
		}

		/// <summary>
		/// Only decodes; the controls change when Initialize runs.
		/// </summary>
		public override void ReadChunk(FileChunk fileChunk)
		{
			info = CygFile.DecodeInfoChunk(fileChunk);
		}

		/// <summary>
		/// CompleteData creates info if no chunk was read, so a new file still gets an info chunk.
		/// </summary>
		public override FileChunk WriteChunk()
		{
			CompleteData(true);
			return CygFile.CreateInfoChunk(info);
		}

		/// <summary>
		/// Replaces the five designer entries with one disabled entry, which Initialize selects as
		/// index 0 when no chunk was read.
		/// </summary>
		public void InitGraphics2D()
		{
			initNew = true;

			cboObjectType.Items.Clear();
			cboObjectType.Items.Add(ResourceHelper.GetString("strGraphics2D"));
			cboObjectType.Enabled = false;
		}

		/// <summary>
		/// Same as InitGraphics2D but with the group entry.
		/// </summary>
		public void InitGoup()
		{
			initNew = true;

			cboObjectType.Items.Clear();
			cboObjectType.Items.Add(ResourceHelper.GetString("strGroup"));
			cboObjectType.Enabled = false;
		}

		/// <summary>
		/// With export true the controls are copied into info; with false info is copied into the
		/// controls.
		/// </summary>
		private void CompleteData(bool export)
		{
			if (info == null)
			{
				if (export)
				{
					info = new CygFileInfo();
				}
				else
				{
					cboObjectType.SelectedIndex = 0;
					return;
				}
			}

			// The selector index maps straight onto CygObjectType, so the item order must match
			// the enum: index 2 stores (CygObjectType)2, while no selection or a locked selector
			// stores None.
			if (export)
			{
				// complete PropertyGraphics
				if(cboObjectType.SelectedIndex >=0 && !initNew)
					info.ObjectType = (CygObjectType)cboObjectType.SelectedIndex;
				else
					info.ObjectType = CygObjectType.None;

				info.AdditionalInfo = edtAdditionalInfo.Text;
				info.Comment = edtComment.Text;
				info.Product = edtProduct.Text;
				info.ProductLink = edtProductLink.Text;
				info.ProductLinkText = this.edtProductLinkText.Text;
				info.Company = this.edtCompany.Text;
				info.CompanyLink = this.edtCompanyLink.Text;
				info.CompanyLinkText = this.edtCompanyLinkText.Text;

				info.ToolTipImage = tempImage;
				info.ToolTipTitle = txtToolTipTitle.Text;
				info.ToolTipText = txtToolTipText.Text;
			}
			else
			{
				// The enum value is used as the index, the reverse of the export mapping; setting
				// the texts below fires the tooltip TextChanged handlers.
				cboObjectType.SelectedIndex = (int)info.ObjectType;
                
				edtAdditionalInfo.Text = info.AdditionalInfo;
				edtComment.Text = info.Comment;
				edtProduct.Text = info.Product;
				edtProductLink.Text = info.ProductLink;
				edtProductLinkText.Text = info.ProductLinkText;
				edtCompany.Text = info.Company;
				edtCompanyLink.Text = info.CompanyLink;
				edtCompanyLinkText.Text = info.CompanyLinkText;
                txtToolTipTitle.Text = info.ToolTipTitle;
				txtToolTipText.Text = info.ToolTipText;
                
				// The image label is refreshed before the preview so both reflect tempImage, which
				// takes the image from the chunk that was read.
				tempImage = info.ToolTipImage;
				UpdateToolTipImageInfo();
				UpdateToolTip();
			}
		}

		/// <summary>
		/// Does nothing while info is null; otherwise keeps info.ToolTipImage equal to tempImage
		/// and shows its size and pixel format, e.g. "32 x 16 (Format32bppArgb)".
		/// </summary>
		private void UpdateToolTipImageInfo()
		{
			if(info != null)
			{
				// update tool tip image
				info.ToolTipImage = tempImage;

				if(info.ToolTipImage == null)
				{
					lblToolTipImageInfo.Text = ResourceHelper.GetString("strNoImageAssigned");
				}
				else
				{
					lblToolTipImageInfo.Text = string.Format("{0} x {1} ({2})", 
						info.ToolTipImage.Width, 
						info.ToolTipImage.Height,
						info.ToolTipImage.PixelFormat);
				}
			}
		}

		/// <summary>
		/// The image goes on the manager's shared Appearance and is only assigned when tempImage is
		/// non-null.
		/// </summary>
		private void UpdateToolTip()
		{
			UltraToolTipInfo toolTipInfo = ultraToolTipManager.GetUltraToolTip(lblToolTipTest);

			toolTipInfo.ToolTipTitle = txtToolTipTitle.Text;
			toolTipInfo.ToolTipText = txtToolTipText.Text;
			toolTipInfo.ToolTipTextFormatted = txtToolTipText.Text;
			
            if(tempImage != null)
			   ultraToolTipManager.Appearance.Image = tempImage;
		}

		/// <summary>
		/// The dialog offers the files that the registered image loaders accept; cancelling keeps
		/// the current image.
		/// </summary>
		private void btnToolTipImage_Click(object sender, EventArgs e)
		{
			CyOpenFileDialog od = new CyOpenFileDialog(CyFileType.Image, 
				IOManager.IORegistry[CyFileType.Image].Loaders);
			
			if(od.ShowDialog(this) == DialogResult.OK)
			{
				// The chosen image is copied so the file is not kept locked; the image label and
				// the preview are both refreshed, then the replaced image is released.
				Image oldImage = tempImage;
				using(Image loadedImage = Image.FromFile(od.ChosenFile))
					tempImage = new Bitmap(loadedImage);
				
				UpdateToolTipImageInfo();
				UpdateToolTip();

				if(oldImage != null)
					oldImage.Dispose();
			}
		}

		/// <summary>
		/// Each edit of title or text refreshes the preview.
		/// </summary>
		private void txtToolTipTitle_TextChanged(object sender, EventArgs e)
		{
			UpdateToolTip();
		}

		private void txtToolTipText_TextChanged(object sender, EventArgs e)
		{
			UpdateToolTip();
		}

		/// <summary>
		/// Designer layout; the five object type strings fix the order used by the enum mapping on
		/// export.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InfoChunkPage));
			this.grpProduct = new System.Windows.Forms.GroupBox();
			this.edtProductLinkText = new System.Windows.Forms.TextBox();
			this.lblProductLinkText = new System.Windows.Forms.Label();
			this.edtProductLink = new System.Windows.Forms.TextBox();
			this.edtProduct = new System.Windows.Forms.TextBox();
			this.lblProductLink = new System.Windows.Forms.Label();
			this.lblProduct = new System.Windows.Forms.Label();
			this.grpCommon = new System.Windows.Forms.GroupBox();
			this.edtComment = new System.Windows.Forms.TextBox();
			this.edtAdditionalInfo = new System.Windows.Forms.TextBox();
			this.lblComment = new System.Windows.Forms.Label();
			this.lblAdditionalInfo = new System.Windows.Forms.Label();
			this.cboObjectType = new System.Windows.Forms.ComboBox();
			this.lblObjectType = new System.Windows.Forms.Label();
			this.grpCompany = new System.Windows.Forms.GroupBox();
			this.edtCompanyLinkText = new System.Windows.Forms.TextBox();
			this.lblCompanyLinkText = new System.Windows.Forms.Label();
			this.edtCompanyLink = new System.Windows.Forms.TextBox();
			this.edtCompany = new System.Windows.Forms.TextBox();
			this.lblCompanyLink = new System.Windows.Forms.Label();
			this.lblCompany = new System.Windows.Forms.Label();
			this.grpToolTipInfos = new System.Windows.Forms.GroupBox();
			this.lblToolTipTest = new System.Windows.Forms.Label();
			this.btnToolTipImage = new System.Windows.Forms.Button();
			this.lblToolTipImageInfo = new System.Windows.Forms.Label();
			this.lblToolTipImage = new System.Windows.Forms.Label();
			this.txtToolTipText = new System.Windows.Forms.TextBox();
			this.txtToolTipTitle = new System.Windows.Forms.TextBox();
			this.lblToolTipText = new System.Windows.Forms.Label();
			this.lblToolTipTitle = new System.Windows.Forms.Label();
			this.ultraToolTipManager = new Infragistics.Win.UltraWinToolTip.UltraToolTipManager(this.components);
			this.grpProduct.SuspendLayout();
			this.grpCommon.SuspendLayout();
			this.grpCompany.SuspendLayout();
			this.grpToolTipInfos.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpProduct
			// 
			this.grpProduct.BackColor = System.Drawing.Color.Transparent;
			this.grpProduct.Controls.Add(this.edtProductLinkText);
			this.grpProduct.Controls.Add(this.lblProductLinkText);
			this.grpProduct.Controls.Add(this.edtProductLink);
			this.grpProduct.Controls.Add(this.edtProduct);
			this.grpProduct.Controls.Add(this.lblProductLink);
			this.grpProduct.Controls.Add(this.lblProduct);
			resources.ApplyResources(this.grpProduct, "grpProduct");
			this.grpProduct.Name = "grpProduct";
			this.grpProduct.TabStop = false;
			// 
			// edtProductLinkText
			// 
			resources.ApplyResources(this.edtProductLinkText, "edtProductLinkText");
			this.edtProductLinkText.Name = "edtProductLinkText";
			// 
			// lblProductLinkText
			// 
			resources.ApplyResources(this.lblProductLinkText, "lblProductLinkText");
			this.lblProductLinkText.Name = "lblProductLinkText";
			// 
			// edtProductLink
			// 
			resources.ApplyResources(this.edtProductLink, "edtProductLink");
			this.edtProductLink.Name = "edtProductLink";
			// 
			// edtProduct
			// 
			resources.ApplyResources(this.edtProduct, "edtProduct");
			this.edtProduct.Name = "edtProduct";
			// 
			// lblProductLink
			// 
			resources.ApplyResources(this.lblProductLink, "lblProductLink");
			this.lblProductLink.Name = "lblProductLink";
			// 
			// lblProduct
			// 
			resources.ApplyResources(this.lblProduct, "lblProduct");
			this.lblProduct.Name = "lblProduct";
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.edtComment);
			this.grpCommon.Controls.Add(this.edtAdditionalInfo);
			this.grpCommon.Controls.Add(this.lblComment);
			this.grpCommon.Controls.Add(this.lblAdditionalInfo);
			this.grpCommon.Controls.Add(this.cboObjectType);
			this.grpCommon.Controls.Add(this.lblObjectType);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name = "grpCommon";
			this.grpCommon.TabStop = false;
			// 
			// edtComment
			// 
			resources.ApplyResources(this.edtComment, "edtComment");
			this.edtComment.Name = "edtComment";
			// 
			// edtAdditionalInfo
			// 
			resources.ApplyResources(this.edtAdditionalInfo, "edtAdditionalInfo");
			this.edtAdditionalInfo.Name = "edtAdditionalInfo";
			// 
			// lblComment
			// 
			resources.ApplyResources(this.lblComment, "lblComment");
			this.lblComment.Name = "lblComment";
			// 
			// lblAdditionalInfo
			// 
			resources.ApplyResources(this.lblAdditionalInfo, "lblAdditionalInfo");
			this.lblAdditionalInfo.Name = "lblAdditionalInfo";
			// 
			// cboObjectType
			// 
			this.cboObjectType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboObjectType, "cboObjectType");
			this.cboObjectType.Items.AddRange(new object[] {
				resources.GetString("cboObjectType.Items"),
				resources.GetString("cboObjectType.Items1"),
				resources.GetString("cboObjectType.Items2"),
				resources.GetString("cboObjectType.Items3"),
				resources.GetString("cboObjectType.Items4")});
			this.cboObjectType.Name = "cboObjectType";
			// 
			// lblObjectType
			// 
			resources.ApplyResources(this.lblObjectType, "lblObjectType");
			this.lblObjectType.Name = "lblObjectType";
			// 
			// grpCompany
			// 
			this.grpCompany.BackColor = System.Drawing.Color.Transparent;
			this.grpCompany.Controls.Add(this.edtCompanyLinkText);
			this.grpCompany.Controls.Add(this.lblCompanyLinkText);
			this.grpCompany.Controls.Add(this.edtCompanyLink);
			this.grpCompany.Controls.Add(this.edtCompany);
			this.grpCompany.Controls.Add(this.lblCompanyLink);
			this.grpCompany.Controls.Add(this.lblCompany);
			resources.ApplyResources(this.grpCompany, "grpCompany");
			this.grpCompany.Name = "grpCompany";
			this.grpCompany.TabStop = false;
			// 
			// edtCompanyLinkText
			// 
			resources.ApplyResources(this.edtCompanyLinkText, "edtCompanyLinkText");
			this.edtCompanyLinkText.Name = "edtCompanyLinkText";
			// 
			// lblCompanyLinkText
			// 
			resources.ApplyResources(this.lblCompanyLinkText, "lblCompanyLinkText");
			this.lblCompanyLinkText.Name = "lblCompanyLinkText";
			// 
			// edtCompanyLink
			// 
			resources.ApplyResources(this.edtCompanyLink, "edtCompanyLink");
			this.edtCompanyLink.Name = "edtCompanyLink";
			// 
			// edtCompany
			// 
			resources.ApplyResources(this.edtCompany, "edtCompany");
			this.edtCompany.Name = "edtCompany";
			// 
			// lblCompanyLink
			// 
			resources.ApplyResources(this.lblCompanyLink, "lblCompanyLink");
			this.lblCompanyLink.Name = "lblCompanyLink";
			// 
			// lblCompany
			// 
			resources.ApplyResources(this.lblCompany, "lblCompany");
			this.lblCompany.Name = "lblCompany";
			// 
			// grpToolTipInfos
			// 
			this.grpToolTipInfos.Controls.Add(this.lblToolTipTest);
			this.grpToolTipInfos.Controls.Add(this.btnToolTipImage);
			this.grpToolTipInfos.Controls.Add(this.lblToolTipImageInfo);
			this.grpToolTipInfos.Controls.Add(this.lblToolTipImage);
			this.grpToolTipInfos.Controls.Add(this.txtToolTipText);
			this.grpToolTipInfos.Controls.Add(this.txtToolTipTitle);
			this.grpToolTipInfos.Controls.Add(this.lblToolTipText);
			this.grpToolTipInfos.Controls.Add(this.lblToolTipTitle);
			resources.ApplyResources(this.grpToolTipInfos, "grpToolTipInfos");
			this.grpToolTipInfos.Name = "grpToolTipInfos";
			this.grpToolTipInfos.TabStop = false;
			// 
			// lblToolTipTest
			// 
			this.lblToolTipTest.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			resources.ApplyResources(this.lblToolTipTest, "lblToolTipTest");
			this.lblToolTipTest.Name = "lblToolTipTest";
			// 
			// btnToolTipImage
			// 
			resources.ApplyResources(this.btnToolTipImage, "btnToolTipImage");
			this.btnToolTipImage.Name = "btnToolTipImage";
			this.btnToolTipImage.UseVisualStyleBackColor = true;
			this.btnToolTipImage.Click += new System.EventHandler(this.btnToolTipImage_Click);
			// 
			// lblToolTipImageInfo
			// 
			resources.ApplyResources(this.lblToolTipImageInfo, "lblToolTipImageInfo");
			this.lblToolTipImageInfo.Name = "lblToolTipImageInfo";
			// 
			// lblToolTipImage
			// 
			resources.ApplyResources(this.lblToolTipImage, "lblToolTipImage");
			this.lblToolTipImage.Name = "lblToolTipImage";
			// 
			// txtToolTipText
			// 
			resources.ApplyResources(this.txtToolTipText, "txtToolTipText");
			this.txtToolTipText.Name = "txtToolTipText";
			this.txtToolTipText.TextChanged += new System.EventHandler(this.txtToolTipText_TextChanged);
			// 
			// txtToolTipTitle
			// 
			resources.ApplyResources(this.txtToolTipTitle, "txtToolTipTitle");
			this.txtToolTipTitle.Name = "txtToolTipTitle";
			this.txtToolTipTitle.TextChanged += new System.EventHandler(this.txtToolTipTitle_TextChanged);
			// 
			// lblToolTipText
			// 
			resources.ApplyResources(this.lblToolTipText, "lblToolTipText");
			this.lblToolTipText.Name = "lblToolTipText";
			// 
			// lblToolTipTitle
			// 
			resources.ApplyResources(this.lblToolTipTitle, "lblToolTipTitle");
			this.lblToolTipTitle.Name = "lblToolTipTitle";
			// 
			// ultraToolTipManager
			// 
			this.ultraToolTipManager.ContainingControl = this;
			this.ultraToolTipManager.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Office2007;
			// 
			// InfoChunkPage
			// 
			this.Controls.Add(this.grpToolTipInfos);
			this.Controls.Add(this.grpCompany);
			this.Controls.Add(this.grpCommon);
			this.Controls.Add(this.grpProduct);
			this.Name = "InfoChunkPage";
			resources.ApplyResources(this, "$this");
			this.grpProduct.ResumeLayout(false);
			this.grpProduct.PerformLayout();
			this.grpCommon.ResumeLayout(false);
			this.grpCommon.PerformLayout();
			this.grpCompany.ResumeLayout(false);
			this.grpCompany.PerformLayout();
			this.grpToolTipInfos.ResumeLayout(false);
			this.grpToolTipInfos.PerformLayout();
			this.ResumeLayout(false);
		}
	}
}
