/*
 * Wraps a WMI class so its instances are fetched once, in the constructor, after which single
 * property values can be read as strings. Dispose releases both the class and the fetched
 * collection.
 */
using System;
using System.Management;

namespace Wmi
{
    /// <summary>
    /// Provides functionality for performing Windows Management Instrumentation (WMI) queries.
    /// </summary>
    internal class WmiQuery : IDisposable
    {
        private readonly ManagementClass _mc = null;
        private readonly ManagementObjectCollection _moc = null;

        public WmiQuery(string wmiPath)
        {
            _mc = new ManagementClass(wmiPath);
            _moc = _mc.GetInstances();
        }

        /// <summary>
        /// Returns the property from the first instance whose read does not throw. It returns null
        /// when there are no instances, every read throws, or the value is null. Once one read
        /// succeeds, later instances are never consulted, even if that value was null.
        /// </summary>
        public string GetProperty(string propertyName)
        {
            if (_moc == null)
            {
                return null;
            }

            string value = null;

            foreach (var mo in _moc)
            {
                if (string.IsNullOrEmpty(value) == false)
                {
                    break;
                }

                try
                {
                    var propValue = mo.GetPropertyValue(propertyName);
                    if (propValue != null)
                    {
                        value = propValue.ToString();
                    }

                    break;
                }
                catch
                {
                }
            }

            return value;
        }

        /// <summary>
        /// Releases the management class and the fetched instance collection.
        /// </summary>
        public void Dispose()
        {
            if (_moc != null)
            {
                _moc.Dispose();
            }

            if (_mc != null)
            {
                _mc.Dispose();
            }
        }
    }
}
