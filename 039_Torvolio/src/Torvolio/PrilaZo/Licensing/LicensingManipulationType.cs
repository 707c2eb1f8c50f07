/*
 * Two licensing manipulation kinds, registry and system clock, numbered zero and one.
 */
namespace Torvolio.PrilaZo.Licensing {
    public enum LicensingManipulationType {
        RegistryManipulation,
        SystemClockManipulation,
    }
}
