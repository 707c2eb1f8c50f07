/*
 * Sets or clears one status-tick listener together with its owning control.
 */
using System.Windows.Forms;
namespace Torvolio.PrilaZo.Threading {
    public interface ISingleListenerSink {
        void SetListener(Control ownerForm, StatusTickHandler ownerDelegate);
        void ClearListener();
    }
}
