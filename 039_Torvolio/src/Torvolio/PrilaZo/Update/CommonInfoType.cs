/*
 * Kinds of common info entry: update, plug-in, add-on or news.
 */
namespace Torvolio.PrilaZo.Update {
    public enum CommonInfoType {
        Update,
        PlugIn,
        AddOn,
        News,
    }
}
