/*
 * Common info entry giving its kind, name and description, and URLs for a tooltip and for more
 * information.
 */
namespace Torvolio.PrilaZo.Update {
    public interface ICommonInfo {
        CommonInfoType InfoType { get; }
        string Name { get; }
        string Description { get; }
        string ToolTipURL { get; }
        string MoreInfoURL { get; }
    }
}
