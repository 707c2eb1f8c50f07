/*
 * Enumerates four default icon kinds: Folder, DirUp, AnyDocument and OwnDocument.
 */
using System.Windows.Forms;

using Brivelin.PrilaZo;

namespace Brivelin.CyGUI.Controls
{
    // Internal enumeration DefaultIconType
    internal enum DefaultIconType
    {
        Folder,
        DirUp,
        AnyDocument,
        OwnDocument,
    }
}
