using System.Collections.ObjectModel;

namespace Torvolio.PrilaZo.Windows.Forms {
    /// <summary>
    /// The properties of a <see cref="PropertyContainer"/>, in the order they were added.
    /// </summary>
    public class PropertyDefinitionCollection : Collection<PropertyDefinition> {
        /// <summary>Gets the property with the key passed, or null.</summary>
        public PropertyDefinition this[string key] {
            get {
                foreach (PropertyDefinition property in this) {
                    if (property.Key == key) {
                        return property;
                    }
                }
                return null;
            }
        }
    }
}
