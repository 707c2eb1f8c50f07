/*
 * Contract for configuration objects with a Changed event raised through OnChanged, a settable
 * HasChanges flag, and AcceptChanges and ResetChanged.
 */
namespace Torvolio.PrilaZo.Configuration {
    public interface ICyConfigBaseServices {
        event CyConfigBaseEventHandler Changed;
        void AcceptChanges();
        void OnChanged(object sender, CyConfigBaseEventArgs e);
        void ResetChanged();
        bool HasChanges { get; set; }
    }
}
