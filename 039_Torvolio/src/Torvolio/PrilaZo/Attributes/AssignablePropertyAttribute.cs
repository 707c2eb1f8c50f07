using System;
using System.Reflection;

namespace Torvolio.PrilaZo.Attributes
{
    /// <summary>
    /// Marks a property whose value can be assigned from one object to others. The name shown
    /// to the user is the string <see cref="ResourceName"/> read through the resource reader class
    /// <see cref="ResourceType"/> (a class with a static GetString(string), like ResourceHelper).
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false, Inherited = true)]
    public sealed class AssignablePropertyAttribute : Attribute
    {
        public AssignablePropertyAttribute(Type resourceType, string resourceName)
            : this(resourceType, resourceName, AssignablePropertyType.Default)
        {
        }

        public AssignablePropertyAttribute(Type resourceType, string resourceName, AssignablePropertyType propertyType)
        {
            this.resourceType = resourceType;
            this.resourceName = resourceName;
            this.propertyType = propertyType;
        }

        /// <summary>Gets the class whose static GetString(string) reads the display name.</summary>
        public Type ResourceType
        {
            get { return this.resourceType; }
        }

        /// <summary>Gets the resource name of the display name.</summary>
        public string ResourceName
        {
            get { return this.resourceName; }
        }

        /// <summary>Gets the group the property belongs to.</summary>
        public AssignablePropertyType PropertyType
        {
            get { return this.propertyType; }
        }

        /// <summary>
        /// Gets or sets the type of the control (a UserControl with a default constructor) that
        /// shows the options of assigning this property; null when there are none.
        /// </summary>
        public Type OptionsControlType
        {
            get { return this.optionsControlType; }
            set { this.optionsControlType = value; }
        }

        /// <summary>
        /// Gets the display name: the resource string, or the resource name when the resource
        /// class has no such string.
        /// </summary>
        public string DisplayName
        {
            get
            {
                if (this.resourceType != null && !string.IsNullOrEmpty(this.resourceName))
                {
                    MethodInfo getString = this.resourceType.GetMethod("GetString", BindingFlags.Public | BindingFlags.Static, null, new Type[] { typeof(string) }, null);
                    if (getString != null)
                    {
                        string text = getString.Invoke(null, new object[] { this.resourceName }) as string;
                        if (!string.IsNullOrEmpty(text))
                        {
                            return text;
                        }
                    }
                }

                return this.resourceName;
            }
        }

        private readonly Type resourceType;
        private readonly string resourceName;
        private readonly AssignablePropertyType propertyType;
        private Type optionsControlType;
    }
}
