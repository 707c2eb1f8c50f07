/*
 * Adds or removes status-tick listeners, each paired with the control that owns it.
 */
using System.Windows.Forms;
namespace Torvolio.PrilaZo.Threading {
    public interface IMultiListenerSink {
        void AddListener(Control ownerForm, StatusTickHandler ownerDelegate);
        void RemoveListener(Control ownerForm, StatusTickHandler ownerDelegate);
    }
}
