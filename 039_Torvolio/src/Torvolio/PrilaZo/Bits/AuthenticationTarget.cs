namespace Torvolio.PrilaZo.Bits
{
    /// <summary>
    /// Whom BitsCredentials sign in to. Values match the service's BG_AUTH_TARGET.
    /// </summary>
    public enum AuthenticationTarget
    {
        Server = 1,
        Proxy = 2,
    }
}
