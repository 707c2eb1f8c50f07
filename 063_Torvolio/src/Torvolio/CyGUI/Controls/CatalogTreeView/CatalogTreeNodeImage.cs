/*
 * Holds a catalog image node's product details as plain settable strings and an optional PDF byte
 * array, with Product stored in the base PreviewDescription rather than in a field of its own.
 * None of the setters checks or changes its value, so null and empty strings are kept as given.
 */
namespace Torvolio.CyGUI.Controls.CatalogTreeView
{
    /// <summary>
    /// Klasse für die Produktangaben eines Bildes (Textur) aus dem Herstellerkatalog
    /// </summary>
    public class CatalogTreeNodeImage : CatalogTreeNode, IProductDetails
    {
        /// <summary>
        /// Each link and its link text are kept in separate fields that no setter ties together, so
        /// either can be set or left null without the other.
        /// </summary>
        private string productLink;
        private string productLinkText;
        private string company;
        private string companyLink;
        private string companyLinkText;
        /// <summary>
        /// The array is held by reference: the getter hands back the same array the setter
        /// received, so changes a caller makes to it show up in the node.
        /// </summary>
        private byte[] pdfData;

        /// <summary>
        /// An image stands for a product of the catalog, so it uses NodeType Product.
        /// </summary>
        public CatalogTreeNodeImage()
        {
            this.NodeType = CatalogTreeNodeType.Product;
        }

        /// <summary>
        /// Aliases PreviewDescription, as the product node does.
        /// </summary>
        public string Product
        {
            get
            {
                return this.PreviewDescription;
            }
            set
            {
                // Product has no storage of its own, so writing either property changes what both
                // return.
                this.PreviewDescription = value;
            }
        }

        public string ProductLink
        {
            get
            {
                return this.productLink;
            }
            set
            {
                this.productLink = value;
            }
        }

        public string ProductLinkText
        {
            get
            {
                return this.productLinkText;
            }
            set
            {
                this.productLinkText = value;
            }
        }

        public string Company
        {
            get
            {
                return this.company;
            }
            set
            {
                this.company = value;
            }
        }

        public string CompanyLink
        {
            get
            {
                return this.companyLink;
            }
            set
            {
                this.companyLink = value;
            }
        }

        public string CompanyLinkText
        {
            get
            {
                return this.companyLinkText;
            }
            set
            {
                this.companyLinkText = value;
            }
        }

        /// <summary>
        /// Nullable
        /// </summary>
        public byte[] PdfData
        {
            get
            {
                return this.pdfData;
            }
            set
            {
                this.pdfData = value;
            }
        }
    }
}
