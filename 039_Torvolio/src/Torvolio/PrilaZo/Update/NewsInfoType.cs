/*
 * News info kinds, numbered from zero, so Common is the default.
 */
namespace Torvolio.PrilaZo.Update {
    public enum NewsInfoType {
        Common,
        Product,
        Upgrade,
        PlugIn,
        AddOn,
        Normal,
    }
}
