/*
 * Returns a name string for a given configuration category type.
 */
namespace Torvolio.PrilaZo.Configuration {
    public interface ICyConfigCategoryProvider {
        string GetCategoryName(CyConfigCategoryType categoryType);
    }
}
