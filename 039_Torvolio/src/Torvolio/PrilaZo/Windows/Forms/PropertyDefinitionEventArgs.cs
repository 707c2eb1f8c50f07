using System;

namespace Torvolio.PrilaZo.Windows.Forms {
    /// <summary>
    /// Event data of reading or writing the value of a <see cref="PropertyDefinition"/>: the
    /// handler of a read sets <see cref="Value"/>, the handler of a write takes it.
    /// </summary>
    public class PropertyDefinitionEventArgs : EventArgs {
        public PropertyDefinitionEventArgs(PropertyDefinition property, object value) {
            this.property = property;
            this.value = value;
        }

        /// <summary>Gets the property read or written.</summary>
        public PropertyDefinition Property {
            get { return property; }
        }

        /// <summary>Gets or sets the value.</summary>
        public object Value {
            get { return value; }
            set { this.value = value; }
        }

        private readonly PropertyDefinition property;
        private object value;
    }
}
