/*
 * Delegate for dialog events, which receives a sender and DialogEventArgs.
 */
using System.Windows.Forms;

namespace Torvolio.PrilaZo.Windows.Forms {
    public delegate void DialogEventHandler(object sender, DialogEventArgs eventArgs);
}
