using System.Windows.Forms;

namespace Brivelin.CyGUI.Controls
{
    /// <summary>
    /// Interface for controls hosted in a drop-down container.
    /// </summary>
    public interface IDropDownControl
    {
        /// <summary>
        /// Called when the ToolStrip which container you are is closing.
        /// </summary>
        void OnDropDownContainerClosing(ToolStripDropDownClosingEventArgs e);
    }
}
