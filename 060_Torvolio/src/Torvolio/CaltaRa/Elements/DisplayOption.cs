/*
 * Three display modes, All = 0, Marker = 1 and Profiles = 2.
 */
namespace Torvolio.CaltaRa.Elements
{
    public enum DisplayOption
    {
        All,
        Marker,
        Profiles
    }
}
