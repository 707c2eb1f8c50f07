/*
 * Turns a ProgId into a live object by reflection, without a COM lookup. CreateInstance first
 * searches the assemblies already loaded into the app domain, then loads and searches each DLL in
 * the folder of this assembly. FindType checks one assembly for a concrete exported class whose
 * ProgIdAttribute value or full name equals the ProgId. The first match is built with its
 * parameterless constructor, and a COMException is thrown when nothing matches.
 */
namespace TeighaX
{
    using System;
    using System.IO;
    using System.Reflection;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Makes the drawing server's objects without COM: finds the class whose [ProgId] (or full
    /// name) is the given ProgId among the loaded assemblies and the assemblies beside this one.
    /// </summary>
    public static class ProgIdActivator
    {
        public static object CreateInstance(string progId)
        {
            Type type = null;
            // Loaded assemblies come first, so a matching class already in memory wins over one in
            // a DLL on disk.
            foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                type = FindType(assembly, progId);
                if (type != null)
                {
                    return Activator.CreateInstance(type);
                }
            }
            string folder = Path.GetDirectoryName(typeof(ProgIdActivator).Assembly.Location);
            foreach (string file in Directory.GetFiles(folder, "*.dll"))
            {
                Assembly assembly;
                try
                {
                    // A file that cannot be loaded as an assembly, such as a native DLL, is
                    // skipped so the search goes on.
                    assembly = Assembly.LoadFrom(file);
                }
                catch (Exception)
                {
                    continue;
                }
                type = FindType(assembly, progId);
                if (type != null)
                {
                    return Activator.CreateInstance(type);
                }
            }
            // Reached only when neither the loaded assemblies nor the folder's DLLs held a match.
            throw new COMException("Class not registered: " + progId, unchecked((int)0x80040154));
        }

        private static Type FindType(Assembly assembly, string progId)
        {
            // Dynamic assemblies are skipped because they cannot list exported types.
            if (assembly.IsDynamic)
            {
                return null;
            }
            Type[] types;
            try
            {
                types = assembly.GetExportedTypes();
            }
            catch (Exception)
            {
                // An assembly whose types fail to load counts as having no match instead of
                // stopping the search.
                return null;
            }
            foreach (Type type in types)
            {
                // Interfaces, structs and abstract classes are passed over because
                // Activator.CreateInstance cannot build them.
                if (!type.IsClass || type.IsAbstract)
                {
                    continue;
                }
                ProgIdAttribute attribute = (ProgIdAttribute)Attribute.GetCustomAttribute(type, typeof(ProgIdAttribute));
                // The comparison is exact and case-sensitive, so "Lib.Drawing" matches
                // [ProgId("Lib.Drawing")] or a class whose full name is Lib.Drawing, but not
                // "lib.drawing".
                if ((attribute != null && attribute.Value == progId) || type.FullName == progId)
                {
                    return type;
                }
            }
            return null;
        }
    }
}
