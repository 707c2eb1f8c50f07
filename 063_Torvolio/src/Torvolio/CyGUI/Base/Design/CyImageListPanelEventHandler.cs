/*
 * Declares the handler signature for events carrying CyImageListPanelEventArgs, passed as ilpea.
 */
namespace Torvolio.CyGUI.Base.Design
{
	public delegate void CyImageListPanelEventHandler(object sender, CyImageListPanelEventArgs ilpea);
}
