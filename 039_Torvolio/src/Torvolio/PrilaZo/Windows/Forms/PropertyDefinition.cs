using System;

namespace Torvolio.PrilaZo.Windows.Forms {
    /// <summary>
    /// One property of a <see cref="PropertyContainer"/> as a property grid shows it: its key,
    /// the name and description shown, its type and category, the value it starts with and
    /// further attributes (e.g. <see cref="System.ComponentModel.ReadOnlyAttribute"/>).
    /// </summary>
    public class PropertyDefinition {
        public PropertyDefinition(string key, string name, Type type, string category, string description)
            : this(key, name, type, category, description, null) {
        }

        public PropertyDefinition(string key, string name, Type type, string category, string description, object defaultValue) {
            this.key = key;
            this.name = name;
            this.type = type;
            this.category = category;
            this.description = description;
            this.defaultValue = defaultValue;
        }

        /// <summary>Gets the key the container knows the property by.</summary>
        public string Key {
            get { return key; }
        }

        /// <summary>Gets the name shown.</summary>
        public string Name {
            get { return name; }
        }

        /// <summary>Gets the type of the value.</summary>
        public Type Type {
            get { return type; }
        }

        /// <summary>Gets the category the property is shown in.</summary>
        public string Category {
            get { return category; }
        }

        /// <summary>Gets the description shown.</summary>
        public string Description {
            get { return description; }
        }

        /// <summary>Gets or sets the value the property starts with (and is reset to).</summary>
        public object DefaultValue {
            get { return defaultValue; }
            set { defaultValue = value; }
        }

        /// <summary>Gets or sets further attributes of the property, or null.</summary>
        public Attribute[] Attributes {
            get { return attributes; }
            set { attributes = value; }
        }

        private readonly string key;
        private readonly string name;
        private readonly Type type;
        private readonly string category;
        private readonly string description;
        private object defaultValue;
        private Attribute[] attributes;
    }
}
