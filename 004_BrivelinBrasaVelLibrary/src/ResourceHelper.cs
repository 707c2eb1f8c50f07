/*
 * Static access to strings in one named resource table of this assembly; the private constructor
 * blocks instances.
 */
namespace Torvolio.BrasaVelLibrary
{
    public sealed class ResourceHelper
    {
        private static System.Resources.ResourceManager stringResourceManager = new System.Resources.ResourceManager("Brivelin.BrasaVelLibrary.Resources.Strings", typeof(ResourceHelper).Assembly);

        private ResourceHelper() { }

        public static string GetString(string name) { return stringResourceManager.GetString(name); }
    }
}
