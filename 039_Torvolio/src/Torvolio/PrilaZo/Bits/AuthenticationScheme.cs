namespace Torvolio.PrilaZo.Bits
{
    /// <summary>
    /// Sign-in scheme of BitsCredentials. Values match the service's BG_AUTH_SCHEME.
    /// </summary>
    public enum AuthenticationScheme
    {
        Basic = 1,
        Digest = 2,
        Ntlm = 3,
        Negotiate = 4,
        Passport = 5,
    }
}
