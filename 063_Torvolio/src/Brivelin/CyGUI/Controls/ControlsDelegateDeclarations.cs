/*
 * Declares the two delegate types for carousel item click and double-click handlers.
 */
using System.Windows.Forms;

namespace Brivelin.CyGUI.Controls
{
    #region Carousel specific (delegates)

    public delegate void CarouselItemClicked(object sender, CarouselItemClickedEventArgs e);
    public delegate void CarouselItemDoubleClicked(object sender, CarouselItemClickedEventArgs e);

    #endregion
}
