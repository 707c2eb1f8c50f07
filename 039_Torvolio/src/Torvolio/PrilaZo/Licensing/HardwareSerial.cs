/*
 * Builds a per-machine serial by reading processor, BIOS and base-board properties through WMI,
 * joining them into a labelled text description and hashing that text with MD5 into dash-separated
 * hex. Value is the only public entry point. It picks which properties go into the description by
 * version number (1, 2 or 3) and caches the result per version in a static dictionary, so the WMI
 * queries and hashing run once per version per process. Because the serial is a hash of the exact
 * description text, any change to labels, line breaks, property order or the property list gives a
 * different serial for the same machine.
 */
using System;
using System.Collections.Generic;
using System.Management;
using System.Security.Cryptography;
using System.Text;
using Wmi;

namespace Torvolio.PrilaZo.Licensing
{
    /// <summary>
    /// Provides functionality for generating a computer specific serial.
    /// </summary>
    public class HardwareSerial
    {
        /// <summary>
        /// Returns the cached serial for the version, or builds and caches it first. The versions
        /// hash different property sets, so one machine yields a different serial per version. A
        /// version outside 1 to 3 has no dictionary key, so the lookup on the first line throws
        /// KeyNotFoundException.
        /// </summary>
        public static string Value(int version)
        {
            var serial = m_buffer[version];

            // An empty cache entry means not computed yet. A computed serial is never empty, since
            // a hashed description always gives 39 characters.
            if (string.IsNullOrEmpty(serial) == true)
            {
                var hardwareDescription = new StringBuilder();

                switch (version)
                {
                    case 1:
                        {
                            hardwareDescription.AppendFormat("CPU: {0}\n", GetProcessor());
                            hardwareDescription.AppendFormat("BIOS: {0}\n", GetBios(version));
                            // Version 1 includes the board serial number, while versions 2 and 3
                            // pass false and leave it out.
                            hardwareDescription.AppendFormat("Board: {0}\n", GetBaseBoard(true));
                            break;
                        }

                    case 2:
                    case 3:
                        {
                            hardwareDescription.AppendFormat("CPU: {0}\n", GetProcessor());
                            hardwareDescription.AppendFormat("BIOS: {0}\n", GetBios(version));
                            hardwareDescription.AppendFormat("Board: {0}\n", GetBaseBoard(false));
                            break;
                        }

                    default:
                        throw new InvalidOperationException("Version of Hardware serial not supported.");
                }

                var description = hardwareDescription.ToString();

                if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
                {
                    Logging.Log(null, $"Detected hardware:\n{description}", LoggingType.Debug);
                }

                serial = ComputeMd5Hash(description);

                if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
                {
                    Logging.Log(null, $"Determined hardware serial: {serial}", LoggingType.Information);
                }

                // Stored only after the WMI reads and hashing succeed, so an exception leaves the
                // entry empty and the next call tries again.
                m_buffer[version] = serial;
            }

            return serial;
        }

        /// <summary>
        /// Encodes the text as ASCII, where characters outside ASCII become '?' before hashing. The
        /// 16-byte MD5 digest is then formatted by ToHexString.
        /// </summary>
        private static string ComputeMd5Hash(string input)
        {
            var md5Hasher = new MD5CryptoServiceProvider();
            var asciiEncoding = new ASCIIEncoding();

            return ToHexString(md5Hasher.ComputeHash(asciiEncoding.GetBytes(input)));
        }

        /// <summary>
        /// Writes two uppercase hex digits per byte, high nibble first, with a dash after every
        /// second byte except the last. For bytes 0x1F, 0x03, 0xAB this gives 1F03-AB. A 16-byte
        /// digest gives eight groups of four digits and seven dashes, 39 characters.
        /// </summary>
        private static string ToHexString(byte[] bytes)
        {
            var hexString = new StringBuilder();

            for (int i = 0; i < bytes.Length; i++)
            {
                byte b = bytes[i];
                int n = b & 15;
                int num2 = (b >> 4) & 15;

                // Nibbles 10 to 15 map to 'A' to 'F' by adding 0x41, the code of 'A', to the
                // nibble minus 10; for example, 11 gives 1 + 0x41 = 'B'.
                if (num2 > 9)
                {
                    hexString.Append(((char)((num2 - 10) + 0x41)).ToString(System.Globalization.CultureInfo.InvariantCulture));
                }
                else
                {
                    hexString.Append(num2.ToString(System.Globalization.CultureInfo.InvariantCulture));
                }

                if (n > 9)
                {
                    hexString.Append(((char)((n - 10) + 0x41)).ToString(System.Globalization.CultureInfo.InvariantCulture));
                }
                else
                {
                    hexString.Append(n.ToString(System.Globalization.CultureInfo.InvariantCulture));
                }

                // i + 1 counts the bytes written so far. A dash follows every even count unless
                // the end is reached, so there is never a trailing dash.
                if (((i + 1) != bytes.Length) && (((i + 1) % 2) == 0))
                {
                    hexString.Append("-");
                }
            }

            return hexString.ToString();
        }

        /// <summary>
        /// Returns the first non-empty value among UniqueId, ProcessorId, Name, Manufacturer and
        /// MaxClockSpeed, each read from the first processor instance WmiQuery can read. If all are
        /// empty it returns the last value, possibly null, which AppendFormat writes as nothing.
        /// </summary>
        private static string GetProcessor()
        {
            const string WmiPath = "Win32_Processor";
            var result = new WmiQuery(WmiPath);

            string value = result.GetProperty("UniqueId");
            if (string.IsNullOrEmpty(value) == false) return value;

            value = result.GetProperty("ProcessorId");
            if (string.IsNullOrEmpty(value) == false) return value;

            value = result.GetProperty("Name");
            if (string.IsNullOrEmpty(value) == false) return value;

            //If no Name, Get Manufacturer
            value = result.GetProperty("Manufacturer");
            if (string.IsNullOrEmpty(value) == false) return value;

            value = result.GetProperty("MaxClockSpeed");
            if (string.IsNullOrEmpty(value) == false) return value;

            return value;
        }

        /// <summary>
        /// Concatenates BIOS properties without separators. Version 1 adds SerialNumber,
        /// ReleaseDate and Version, and versions 1 and 2 add SMBIOSBIOSVersion, so version 3 keeps
        /// only Manufacturer and IdentificationCode.
        /// </summary>
        private static string GetBios(int version)
        {
            const string WmiPath = "Win32_BIOS";
            var result = new WmiQuery(WmiPath);

            var information = new StringBuilder();
            information.Append(result.GetProperty("Manufacturer"));
            information.Append(result.GetProperty("IdentificationCode"));

            if (version == 1)
            {
                information.Append(result.GetProperty("SerialNumber"));
                information.Append(result.GetProperty("ReleaseDate"));
                information.Append(result.GetProperty("Version"));
            }

            if (version < 3)
            {
                information.Append(result.GetProperty("SMBIOSBIOSVersion"));
            }

            return information.ToString();
        }

        /// <summary>
        /// Concatenates Model, Manufacturer and Name without separators, plus SerialNumber when
        /// includeSerial is true. Null values add nothing.
        /// </summary>
        private static string GetBaseBoard(bool includeSerial)
        {
            const string WmiPath = "Win32_BaseBoard";
            var result = new WmiQuery(WmiPath);

            var information = new StringBuilder();
            information.Append(result.GetProperty("Model")).Append(result.GetProperty("Manufacturer")).Append(result.GetProperty("Name"));

            if (includeSerial)
            {
                information.Append(result.GetProperty("SerialNumber"));
            }

            return information.ToString();
        }

        private static string GetDisk()
        {
            const string WmiPath = "Win32_DiskDrive";
            var result = new WmiQuery(WmiPath);

            var information = new StringBuilder();
            information.Append(result.GetProperty("Model")).Append(result.GetProperty("Manufacturer")).Append(result.GetProperty("Signature")).Append(result.GetProperty("TotalHeads"));

            return information.ToString();
        }

        private static string GetVideoController()
        {
            const string WmiPath = "Win32_VideoController";
            var result = new WmiQuery(WmiPath);

            var information = new StringBuilder();
            information.Append(result.GetProperty("DriverVersion"));
            information.Append(result.GetProperty("Name"));

            return information.ToString();
        }

        private static string GetMacAddress()
        {
            const string WmiPath = "Win32_NetworkAdapterConfiguration";

            // look for NIC
            using (var mc = new ManagementClass(WmiPath))
            {
                foreach (ManagementObject mo in mc.GetInstances())
                {
                    if ((mo["IPEnabled"] != null) && (mo["IPEnabled"].ToString() == "True") && (mo["MACAddress"] != null))
                    {
                        return mo["MACAddress"].ToString();
                    }
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Cache of computed serials keyed by version. The only keys are 1, 2 and 3, preset to
        /// empty strings, which Value treats as not computed yet.
        /// </summary>
        static readonly Dictionary<int, string> m_buffer = new Dictionary<int, string>
        {
            { 1, string.Empty },
            { 2, string.Empty },
            { 3, string.Empty },
        };
    }
}
