/*
 * Declares small contracts for controls: a catalog visibility filter, a drop-down closing hook,
 * the text and image of an image combo box item, and a product's names, links and PDF bytes.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
	public interface ICatalogFilter
	{
		bool IsVisibile(object fileItem);
	}


	public interface IDropDownControl
	{
		void OnDropDownContainerClosing(ToolStripDropDownClosingEventArgs e);
	}


	public interface IImageComboBoxItem
	{
		string Text { get; }
		Image Image { get; }
	}


	public interface IProductDetails
	{
		string Product { get; set; }
		string ProductLink { get; set; }
		string ProductLinkText { get; set; }
		string Company { get; set; }
		string CompanyLink { get; set; }
		string CompanyLinkText { get; set; }
		byte[] PdfData { get; set; }
	}

}
