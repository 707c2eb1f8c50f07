/*
 * Lets a property grid show and edit a set of properties that are defined at run time rather than
 * compiled into a class. Definitions are added through Properties, and the ICustomTypeDescriptor
 * implementation wraps each one in a PropertyDefinitionDescriptor. Each time the grid reads or
 * writes a value, that descriptor calls back into OnGetValue or OnSetValue, so the values
 * themselves live with the event handlers or with an overriding class, never in the descriptors.
 * Class-level information such as attributes, events and the converter is taken from the normal
 * TypeDescriptor reflection.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace Torvolio.PrilaZo.Windows.Forms {
    /// <summary>
    /// An object whose properties are not members of a class but <see cref="PropertyDefinition"/>s
    /// added at run time, so that a property grid can show and edit them. A value is read by
    /// <see cref="OnGetValue"/> and written by <see cref="OnSetValue"/>, which raise
    /// <see cref="GetValue"/> and <see cref="SetValue"/>; derived classes override them to keep
    /// the values.
    /// </summary>
    public class PropertyContainer : ICustomTypeDescriptor {
        /// <summary>Raised when a property value is read; the handler sets the value.</summary>
        public event PropertyDefinitionEventHandler GetValue;

        /// <summary>Raised when a property value is written.</summary>
        public event PropertyDefinitionEventHandler SetValue;

        /// <summary>Gets the properties of the container.</summary>
        public PropertyDefinitionCollection Properties {
            get { return properties; }
        }

        /// <summary>Reads a value: raises <see cref="GetValue"/>.</summary>
        public virtual void OnGetValue(PropertyDefinitionEventArgs e) {
            // Copying the delegate to a local first means that a handler unsubscribing between the
            // null check and the call cannot turn it into a null call.
            PropertyDefinitionEventHandler handler = GetValue;
            if (handler != null) {
                handler(this, e);
            }
        }

        /// <summary>Writes a value: raises <see cref="SetValue"/>.</summary>
        public virtual void OnSetValue(PropertyDefinitionEventArgs e) {
            PropertyDefinitionEventHandler handler = SetValue;
            if (handler != null) {
                handler(this, e);
            }
        }

        #region ICustomTypeDescriptor Members

        /// <summary>
        /// Passing true as noCustomTypeDesc makes TypeDescriptor use plain reflection and skip this
        /// implementation, which would otherwise call itself in an endless loop.
        /// </summary>
        AttributeCollection ICustomTypeDescriptor.GetAttributes() {
            return TypeDescriptor.GetAttributes(this, true);
        }

        string ICustomTypeDescriptor.GetClassName() {
            return TypeDescriptor.GetClassName(this, true);
        }

        string ICustomTypeDescriptor.GetComponentName() {
            return TypeDescriptor.GetComponentName(this, true);
        }

        TypeConverter ICustomTypeDescriptor.GetConverter() {
            return TypeDescriptor.GetConverter(this, true);
        }

        EventDescriptor ICustomTypeDescriptor.GetDefaultEvent() {
            return TypeDescriptor.GetDefaultEvent(this, true);
        }

        PropertyDescriptor ICustomTypeDescriptor.GetDefaultProperty() {
            // The first definition added becomes the default property; when the collection is
            // empty there is no default property.
            return properties.Count > 0 ? new PropertyDefinitionDescriptor(this, properties[0]) : null;
        }

        object ICustomTypeDescriptor.GetEditor(Type editorBaseType) {
            return TypeDescriptor.GetEditor(this, editorBaseType, true);
        }

        EventDescriptorCollection ICustomTypeDescriptor.GetEvents() {
            return TypeDescriptor.GetEvents(this, true);
        }

        EventDescriptorCollection ICustomTypeDescriptor.GetEvents(Attribute[] attributes) {
            return TypeDescriptor.GetEvents(this, attributes, true);
        }

        PropertyDescriptorCollection ICustomTypeDescriptor.GetProperties() {
            return ((ICustomTypeDescriptor)this).GetProperties(new Attribute[0]);
        }

        PropertyDescriptorCollection ICustomTypeDescriptor.GetProperties(Attribute[] attributes) {
            // A new descriptor is built for every definition on each call, and they keep the order
            // of the collection.
            ArrayList descriptors = new ArrayList();
            foreach (PropertyDefinition property in properties) {
                descriptors.Add(new PropertyDefinitionDescriptor(this, property));
            }
            return new PropertyDescriptorCollection((PropertyDescriptor[])descriptors.ToArray(typeof(PropertyDescriptor)));
        }

        /// <summary>
        /// Every descriptor reads and writes through this container, so the grid is always handed
        /// the container as the owning component.
        /// </summary>
        object ICustomTypeDescriptor.GetPropertyOwner(PropertyDescriptor pd) {
            return this;
        }

        #endregion

        /// <summary>Describes one <see cref="PropertyDefinition"/> to a property grid.</summary>
        private sealed class PropertyDefinitionDescriptor : PropertyDescriptor {
            /// <summary>
            /// The base name is Key, so descriptors are identified by their key, while DisplayName
            /// decides what the grid shows.
            /// </summary>
            public PropertyDefinitionDescriptor(PropertyContainer container, PropertyDefinition property)
                : base(property.Key, BuildAttributes(property)) {
                this.container = container;
                this.property = property;
            }

            public override Type ComponentType {
                get { return container.GetType(); }
            }

            public override bool IsReadOnly {
                // The property is read-only only when the definition's own Attributes contain
                // ReadOnlyAttribute(true).
                get { return Attributes.Matches(ReadOnlyAttribute.Yes); }
            }

            public override Type PropertyType {
                get { return property.Type; }
            }

            public override string DisplayName {
                // When no name is given, the key is shown instead.
                get { return string.IsNullOrEmpty(property.Name) ? property.Key : property.Name; }
            }

            public override bool CanResetValue(object component) {
                object value = GetValue(component);
                // For example, a default of 5 and a current value of 7 give true, while a null
                // default always gives false, so such a property can never be reset.
                return property.DefaultValue != null && !property.DefaultValue.Equals(value);
            }

            public override object GetValue(object component) {
                // The value starts out as the default, so when no handler sets Value the grid
                // shows the default.
                PropertyDefinitionEventArgs e = new PropertyDefinitionEventArgs(property, property.DefaultValue);
                container.OnGetValue(e);
                return e.Value;
            }

            public override void ResetValue(object component) {
                SetValue(component, property.DefaultValue);
            }

            public override void SetValue(object component, object value) {
                // When nothing handles SetValue, the written value is discarded.
                container.OnSetValue(new PropertyDefinitionEventArgs(property, value));
            }

            public override bool ShouldSerializeValue(object component) {
                // The grid shows a value in bold exactly when it could be reset, which means it
                // differs from a non-null default.
                return CanResetValue(component);
            }

            /// <summary>
            /// Category and Description are added only when they are non-empty, and any extra
            /// attributes of the definition follow them.
            /// </summary>
            private static Attribute[] BuildAttributes(PropertyDefinition property) {
                ArrayList attributes = new ArrayList();
                if (!string.IsNullOrEmpty(property.Category)) {
                    attributes.Add(new CategoryAttribute(property.Category));
                }
                if (!string.IsNullOrEmpty(property.Description)) {
                    attributes.Add(new DescriptionAttribute(property.Description));
                }
                if (property.Attributes != null) {
                    attributes.AddRange(property.Attributes);
                }
                return (Attribute[])attributes.ToArray(typeof(Attribute));
            }

            private readonly PropertyContainer container;
            private readonly PropertyDefinition property;
        }

        /// <summary>
        /// The container creates this collection and the reference never changes; callers add
        /// definitions to it through Properties.
        /// </summary>
        private readonly PropertyDefinitionCollection properties = new PropertyDefinitionCollection();
    }
}
