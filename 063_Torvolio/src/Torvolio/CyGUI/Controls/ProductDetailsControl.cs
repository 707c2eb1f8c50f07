/*
 * A user control that shows product and company names, their links and a PDF button inside one
 * group box. It is filled either by SetChunkInfo, which scans a file's chunk list for a PDF chunk
 * and an info chunk, or by SetProductDetails, which copies from an IProductDetails object. Most
 * public properties only store values in fields; ProductLink and CompanyLink are the only ones
 * that push anything to the display, into their link labels. The group box is resized to match the
 * control on every SizeChanged.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Files;

namespace Torvolio.CyGUI.Controls
{
	/// <summary> 
	/// Shows product, vendor, links and PDF data of a file.
	/// </summary>
	public class ProductDetailsControl : System.Windows.Forms.UserControl
	{
    #region EmbeddedPropertyGridControls

    /// <summary>
    /// Sets or gets the import product name.
    /// </summary>
    public string Product
    {
      get { return _product; }
      set { _product = value; }
    }

    /// <summary>
    /// Sets or gets the import product link.
    /// </summary>
    public string ProductLink
    {
      get { return _productLink; }
      set
      {
        _productLink = value;
        // A null or empty link text defaults to the link itself, so ProductLinkText must be set
        // before ProductLink for its own text to be shown.
        if (_productLinkText == null || _productLinkText == string.Empty)
        {
          _productLinkText = _productLink;
        }
        lnkProductLink.SetValues(_productLink, _productLinkText);
      }
    }

    /// <summary>
    /// Sets or gets the import product link description.
    /// </summary>
    public string ProductLinkText
    {
      get { return _productLinkText; }
      set { _productLinkText = value; }
    }

    /// <summary>
    /// Sets or gets the import product vendor.
    /// </summary>
    public string Company
    {
      get { return _company; }
      set { _company = value; }
    }

    /// <summary>
    /// Sets or gets the import product vendor link.
    /// </summary>
    public string CompanyLink
    {
      get { return _companyLink; }
      set
      {
        _companyLink = value;
        // Uses whatever link text is stored at this moment, so CompanyLinkText must be assigned
        // first to take effect.
        lnkCompanyLink.SetValues(_companyLink, _companyLinkText);
      }
    }

    /// <summary>
    /// Sets or gets the import product vendor link description.
    /// </summary>
    public string CompanyLinkText
    {
      get { return _companyLinkText; }
      set { _companyLinkText = value; }
    }

    /// <summary>
    /// Sets or gets the import product PDF data.
    /// </summary>
    public byte[] PdfData
    {
      get { return _pdfData; }
      set { _pdfData = value; }
    }

    #endregion EmbeddedPropertyGridControls

		#region Constructors (2)

    /// <summary>
    /// Creates a new <see cref="ProductDetailsControl"/> instance.
    /// </summary>
    public ProductDetailsControl()
		{
			InitializeComponent();
    }

		#endregion Constructors (2)
    #region Methods (7)

    /// <summary>
    /// This function sets chuncs information.
    /// </summary>
    /// <param name="objectInfo"></param>
    public void SetChunkInfo(IFileChunkList objectInfo)
    {
      // A null list leaves the current display unchanged.
      if (objectInfo != null)
      {
        //search in chunk string directory
        foreach (FileChunk item in (IFileChunkCollection)objectInfo)
        {
          // Every chunk is checked, so if several share an ID the last one wins, because each
          // match overwrites the button chunk or the labels.
          if (item.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PDF)
          {
            this.btnPDF.PdfChunk = item;
          }
          if (item.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
          {
            CygFileInfo info = CygFile.DecodeInfoChunk(item);
            // When DecodeInfoChunk returns null, the labels and links keep their earlier values.
            if (info != null)
            {
              lblProductValue.Text = info.Product;
              lnkProductLink.SetValues(info.ProductLink, info.ProductLinkText);
              lblCompanyValue.Text = info.Company;
              lnkCompanyLink.SetValues(info.CompanyLink, info.CompanyLinkText);
            }
          }
        }
      }
    }

    /// <summary>
    /// This function copies essential product information.
    /// </summary>
    /// <param name="productDetails"></param>
    public void SetProductDetails(IProductDetails productDetails)
    {
      // productDetails must not be null. The PDF bytes are wrapped in a chunk with the PDF chunk
      // ID, so the button receives the same kind of object as from SetChunkInfo; with no PDF data
      // the button keeps its previous chunk.
      if (productDetails.PdfData != null)
      {
        this.btnPDF.PdfChunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_PDF, productDetails.PdfData);
      }
      lblProductValue.Text = productDetails.Product;
      lnkProductLink.SetValues(productDetails.ProductLink, productDetails.ProductLinkText);
      lblCompanyValue.Text = productDetails.Company;
      lnkCompanyLink.SetValues(productDetails.CompanyLink, productDetails.CompanyLinkText);
    }

    /// <summary> 
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      // Only a managed dispose releases the components container; the base call disposes the child
      // controls.
      if( disposing )
      {
        if (components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose(disposing);
    }

    // This function resises the inner components.
    private void ProductDetailsControl_SizeChanged(object sender, System.EventArgs e)
    {
      // Keeps the group box covering the whole control; this handler is attached in
      // InitializeComponent.
      grpInfo.Size = Size;
    }

    #region VisualStudio.NETDesignerGenerated

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductDetailsControl));
			this.grpInfo = new System.Windows.Forms.GroupBox();
			this.btnPDF = new Torvolio.CyGUI.Controls.PdfChunkButton();
			this.lnkCompanyLink = new Torvolio.CyGUI.Controls.CyLinkLabel();
			this.lnkProductLink = new Torvolio.CyGUI.Controls.CyLinkLabel();
			this.lblCompanyLink = new System.Windows.Forms.Label();
			this.lblProductLink = new System.Windows.Forms.Label();
			this.lblCompanyValue = new System.Windows.Forms.Label();
			this.lblCompany = new System.Windows.Forms.Label();
			this.lblProductValue = new System.Windows.Forms.Label();
			this.lblProduct = new System.Windows.Forms.Label();
			this.grpInfo.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpInfo
			// 
			this.grpInfo.Controls.Add(this.btnPDF);
			this.grpInfo.Controls.Add(this.lnkCompanyLink);
			this.grpInfo.Controls.Add(this.lnkProductLink);
			this.grpInfo.Controls.Add(this.lblCompanyLink);
			this.grpInfo.Controls.Add(this.lblProductLink);
			this.grpInfo.Controls.Add(this.lblCompanyValue);
			this.grpInfo.Controls.Add(this.lblCompany);
			this.grpInfo.Controls.Add(this.lblProductValue);
			this.grpInfo.Controls.Add(this.lblProduct);
			resources.ApplyResources(this.grpInfo, "grpInfo");
			this.grpInfo.Name = "grpInfo";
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
			// $this
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.Color.Transparent;
			this.Controls.Add(this.grpInfo);
			this.Name = "ProductDetailsControl";
			this.SizeChanged += new System.EventHandler(this.ProductDetailsControl_SizeChanged);
			this.grpInfo.ResumeLayout(false);
			this.grpInfo.PerformLayout();
			this.ResumeLayout(false);
		}

    #endregion VisualStudio.NETDesignerGenerated

    #endregion Methods (7)
    
    #region Fields (21)

		private System.Windows.Forms.GroupBox grpInfo;

		/// <summary>
		/// Backing fields for the public properties; only the link and link-text fields are ever
		/// passed on to the link labels, by the two link setters.
		/// </summary>
		private string _product;
		private string _productLink;
		private string _productLinkText;
		private string _company;
		private string _companyLink;
		private string _companyLinkText;
    private byte[] _pdfData;

		private System.ComponentModel.IContainer components;
		private Torvolio.CyGUI.Controls.PdfChunkButton btnPDF;
		private Torvolio.CyGUI.Controls.CyLinkLabel lnkCompanyLink;
		private Torvolio.CyGUI.Controls.CyLinkLabel lnkProductLink;
		private System.Windows.Forms.Label lblCompanyLink;
		private System.Windows.Forms.Label lblProductLink;
		private System.Windows.Forms.Label lblCompanyValue;
		private System.Windows.Forms.Label lblCompany;
		private System.Windows.Forms.Label lblProductValue;
		private System.Windows.Forms.Label lblProduct;

    #endregion Fields (21)
	}
}
