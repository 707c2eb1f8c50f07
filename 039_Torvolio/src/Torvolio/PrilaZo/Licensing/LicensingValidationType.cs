namespace Torvolio.PrilaZo.Licensing {
    /// <summary>
    /// Why a licence was refused; the message of a <see cref="LicensingValidationException"/> is
    /// the resource "str" and the name of the value.
    /// </summary>
    public enum LicensingValidationType {
        InvalidLicense,
        WrongAppId,
        WrongSerial,
    }
}
