/*
 * Runs an action for a control on its UI thread: queued with BeginInvoke from other threads, run
 * at once on the UI thread, and dropped if the control is disposing, disposed or has no handle
 * yet.
 */
using System;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Converter.Online3DObjects
{
    public static class ControlExtensions
    {
        public static void InvokeOnUiThreadIfRequired(this Control control, Action action)
        {
            if (control.Disposing || control.IsDisposed || !control.IsHandleCreated)
                return;

            if (control.InvokeRequired)
            {
                control.BeginInvoke(action);
            }
            else
            {
                action();
            }
        }
    }
}
