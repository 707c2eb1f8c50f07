/*
 * When to search for updates; the values step by ten, with startup at zero.
 */
namespace Torvolio.PrilaZo.Update {
    public enum UpdateSearchType {
        OnApplicationStartup,
        UseUpdateInterval = 10,
        NoAutomaticUpdates = 20,
    }
}
