using Torvolio.CyGUI.Controls;

namespace Torvolio.CyGUI.Controls.CatalogTreeView
{
	/// <summary>
	/// Specifies the category-node type that may occur in a CatalogTreeView.
	/// </summary>
	public enum CatalogTreeNodeCategoryType
	{
		/// <summary>
		/// Category is defined from an external catalog XML file.
		/// </summary>
		ExternalDefined,
		/// <summary>
		/// Category is included in the main tree-view XML document.
		/// Child nodes are defined in the same XML file.
		/// </summary>
		CatalogIncluded,
		// named by the catalog and its producer catalog handler, each its own
		Vicabo,
		Standard,
		CATEGORY_LIST
	} // CatalogTreeNodeCategoryType


	/// <summary>
	/// Sepecifies the node type for company, category and product-nodes.
	/// </summary>
	public enum CatalogTreeNodeType
	{
		/// <summary>
		/// Node is a company-node.
		/// </summary>
		Producer,
		/// <summary>
		/// Node is a category-node and holds additional data if a 
		/// category.
		/// </summary>
		Category,
		/// <summary>
		/// Node is a product-node.
		/// </summary>
		Product,
		/// <summary>
		/// Node is an information-node.
		/// </summary>
		Information,
		/// <summary>
		/// Node is a presentation-node.
		/// </summary>
		Presentation,
		// named by the catalog and its producer catalog handler, each its own
		Info,
		Inet,
		CATEGORY_LIST,
		ASSEMBLY_LIST
	} // CatalogTreeNodeType


	/// <summary>
	/// Specifies the image index of a node in the tree-view image list.
	/// </summary>
	public enum ImageListIndex
	{
		/// <summary>
		/// These values are positions in the tree view's image list, so the order must match the
		/// order the images are added in.
		/// </summary>
		Category,
		Company,
		Internet,
		Information,
		Product
	} // ImageListIndex


	/// <summary>
	/// Handlers receive the catalog tree's own event args, not the standard TreeViewEventArgs.
	/// </summary>
	public delegate void TreeNodeEventHandler(object sender, CatalogTreeViewEventArgs e);
} // namespace
