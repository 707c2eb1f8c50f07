// Stand-in for WMI's query object (System.Management.ManagementObjectSearcher): it answers
// "SELECT * FROM Win32_VideoController" with this machine's display adapters, read from the PCI
// devices of the display class (/sys/bus/pci/devices/*/class 0x03xxxx); other classes are not served.
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;

namespace System.Management
{
    public class ManagementObjectSearcher
    {
        private readonly string queryString;

        /// <summary>Creates a searcher for a WQL query ("SELECT * FROM class").</summary>
        public ManagementObjectSearcher(string queryString)
        {
            this.queryString = queryString;
        }

        /// <summary>Runs the query: one object a display adapter of this machine.</summary>
        public ManagementObjectCollection Get()
        {
            Match query = Regex.Match(queryString ?? string.Empty, @"^\s*SELECT\s+\*\s+FROM\s+(\w+)\s*$", RegexOptions.IgnoreCase);
            if (!query.Success || !string.Equals(query.Groups[1].Value, "Win32_VideoController", StringComparison.OrdinalIgnoreCase))
                throw new NotSupportedException("No WMI here to answer: " + queryString);
            List<ManagementObject> adapters = new List<ManagementObject>();
            const string pci = "/sys/bus/pci/devices";
            if (Directory.Exists(pci))
            {
                foreach (string device in Directory.GetDirectories(pci))
                {
                    string deviceClass = Read(device, "class");
                    if (deviceClass == null || !deviceClass.StartsWith("0x03"))
                        continue;
                    string vendor = Read(device, "vendor") ?? "0x0000";
                    string id = Read(device, "device") ?? "0x0000";
                    string name = VendorName(vendor) + " display adapter " + vendor.Substring(2) + ":" + id.Substring(2);
                    string driver = Driver(device);
                    if (driver != null)
                        name += " (" + driver + ")";
                    adapters.Add(new ManagementObject(new Dictionary<string, object>
                    {
                        { "DeviceID", "VideoController" + (adapters.Count + 1) },
                        { "Name", name },
                        { "Description", name },
                        { "PNPDeviceID", "PCI\\VEN_" + vendor.Substring(2).ToUpperInvariant() + "&DEV_" + id.Substring(2).ToUpperInvariant() },
                    }));
                }
            }
            return new ManagementObjectCollection(adapters);
        }

        private static string Read(string device, string file)
        {
            string path = Path.Combine(device, file);
            return File.Exists(path) ? File.ReadAllText(path).Trim() : null;
        }

        /// <summary>The kernel driver that runs the device (DRIVER= of its uevent), null when none does.</summary>
        private static string Driver(string device)
        {
            string uevent = Read(device, "uevent");
            Match driver = Regex.Match(uevent ?? string.Empty, @"^DRIVER=(.+)$", RegexOptions.Multiline);
            return driver.Success ? driver.Groups[1].Value.Trim() : null;
        }

        /// <summary>The PCI vendor ids of the makers of display adapters.</summary>
        private static string VendorName(string vendor)
        {
            switch (vendor.ToLowerInvariant())
            {
                case "0x10de": return "NVIDIA";
                case "0x1002": return "AMD";
                case "0x8086": return "Intel";
                case "0x1af4": return "Virtio";
                case "0x1234": return "QEMU";
                case "0x15ad": return "VMware";
                default: return "PCI vendor " + vendor.Substring(2);
            }
        }
    }
}
