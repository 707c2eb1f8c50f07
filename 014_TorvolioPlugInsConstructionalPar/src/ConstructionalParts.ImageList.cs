/*
 * Gives the plug-in class one static WinForms ImageList, created once when the type initializes
 * and shared by every instance.
 */
using Torvolio.CyPlugIn;
using System.Windows.Forms;

namespace Torvolio.PlugIns.ConstructionalParts
{
    public partial class ConstructionalParts : IPlugIn
    {
        private static readonly ImageList s_imageList = new ImageList();

        private static void OnAuthorizationCancelled(System.ComponentModel.CancelEventArgs e)
        {
        }
    }
}
