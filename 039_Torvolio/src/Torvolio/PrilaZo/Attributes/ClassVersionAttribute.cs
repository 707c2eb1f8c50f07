using System;

namespace Torvolio.PrilaZo.Attributes
{
    /// <summary>
    /// Gives the data version of a serializable class. <see cref="Serialization.Util"/> collects
    /// these versions of the application's classes, so stored data can tell which version wrote it.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct, AllowMultiple = false, Inherited = false)]
    public sealed class ClassVersionAttribute : Attribute
    {
        public ClassVersionAttribute(int version)
        {
            this.version = version;
        }

        /// <summary>Gets the data version of the class.</summary>
        public int Version
        {
            get { return this.version; }
        }

        private readonly int version;
    }
}
