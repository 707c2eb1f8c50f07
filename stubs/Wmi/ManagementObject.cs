// Stand-in for a WMI object (System.Management.ManagementObject): the class instance a query found,
// with its properties (PropertyData: name and value).
using System.Collections;
using System.Collections.Generic;

namespace System.Management
{
    /// <summary>
    /// Holds the properties a query gave as name and value pairs, in the order the dictionary
    /// enumerates them; unlike System.Management, this stub has no indexer by property name.
    /// </summary>
    public class ManagementObject
    {
        private readonly PropertyDataCollection properties;

        internal ManagementObject(IDictionary<string, object> values)
        {
            properties = new PropertyDataCollection(values);
        }

        /// <summary>The object's properties.</summary>
        public PropertyDataCollection Properties
        {
            get { return properties; }
        }
    }

    public class PropertyDataCollection : IEnumerable
    {
        private readonly List<PropertyData> properties = new List<PropertyData>();

        internal PropertyDataCollection(IDictionary<string, object> values)
        {
            foreach (KeyValuePair<string, object> value in values)
                properties.Add(new PropertyData(value.Key, value.Value));
        }

        public List<PropertyData>.Enumerator GetEnumerator()
        {
            return properties.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public class PropertyData
    {
        internal PropertyData(string name, object value)
        {
            Name = name;
            Value = value;
        }

        /// <summary>The property's name.</summary>
        public string Name { get; }

        /// <summary>The property's value.</summary>
        public object Value { get; }
    }
}
