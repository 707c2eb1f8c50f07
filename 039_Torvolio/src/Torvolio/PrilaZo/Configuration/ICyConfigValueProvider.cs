/*
 * Contract for values that are set from one string and written back to one.
 */
namespace Torvolio.PrilaZo.Configuration {
    public interface ICyConfigValueProvider {
        void InitializeWithString(string valueString);
        string ValuesToString();
    }
}
