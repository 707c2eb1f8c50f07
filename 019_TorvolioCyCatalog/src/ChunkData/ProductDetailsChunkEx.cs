/*
 * Holds product, company, link and PDF data as plain settable properties for IProductDetails. It
 * also supplies a control designer that drops the InternalDragDrop property from the designer's
 * property list.
 */
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Serialization;
using Torvolio.PrilaZo.IO;

using Torvolio.CyCatalog.ChunkData;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using Infragistics.Win.Misc;

namespace Torvolio.CyCatalog.ChunkData
  {
  #region class ProductDetailsChunkEx

  class ProductDetailsChunkEx : IProductDetails
    {
    public string Product { get; set; }
    public string ProductLink { get; set; }
    public string ProductLinkText { get; set; }
    public string Company { get; set; }
    public string CompanyLink { get; set; }
    public string CompanyLinkText { get; set; }
    public byte[] PdfData { get; set; }
    }

  #endregion
  }

namespace Torvolio.CyCatalog.Design
  {
  #region class CatalogDesigner

  public class CatalogDesigner : System.Windows.Forms.Design.ControlDesigner
    {
    public CatalogDesigner()
      {
      }

    protected override void PreFilterProperties( System.Collections.IDictionary properties )
      {
      // Removed before the base call, so base filtering works on the reduced list.
      properties.Remove( "InternalDragDrop" );
      base.PreFilterProperties( properties );
      }
    }

  #endregion
  }
