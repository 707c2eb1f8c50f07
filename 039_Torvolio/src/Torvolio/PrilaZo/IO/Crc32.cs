/*
 * Computes the CRC-32 checksum of the first len bytes of a byte array or a stream. A 256-entry
 * lookup table is built on first use and shared by both overloads. Each input byte then updates a
 * running value that starts at all ones and is inverted at the end.
 */
namespace Torvolio.PrilaZo.IO
{
    using System.IO;

    /// <summary>
    /// This class provides CRC32 checksums using the standard CRC32 polynom.
    /// </summary>
    public sealed class Crc32
    {
        /// <summary>
        /// The table is filled in a local array and published with a single assignment, so other
        /// threads see either null or a complete table. If two threads build it at the same time,
        /// both produce identical tables.
        /// </summary>
        private static volatile uint[] crc_table;

        /// <summary>Encodes a byte array to the four bytes CRC32.</summary>
        public static uint Encode(byte[] buf, uint len)
        {
            if (crc_table == null)
            {
                uint[] table = new uint[256];

                for (uint n = 0; n < 256; n++)
                {
                    uint c = n;

                    for (uint k = 0; k < 8; k++)
                    {
                        // For each of the 8 bits, the value is shifted right, and the polynomial
                        // is XORed in when the low bit is set.
                        if ((c & 1) != 0)
                        {
                            c = 0xedb88320 ^ (c >> 1);
                        }
                        else
                        {
                            c = c >> 1;
                        }
                    }

                    table[n] = c;
                }

                crc_table = table;
            }

            uint crc = 0xffffffff;

            // len must not exceed buf.Length, or the indexing throws. When len is 0, the result is
            // 0xffffffff ^ 0xffffffff = 0.
            for (uint i = 0; i < len; i++)
            {
                crc = crc_table[(int)((crc ^ buf[i]) & 0xff)] ^ (crc >> 8);
            }

            return crc ^ 0xffffffff;
        }

        /// <summary>Encodes a stream to the four bytes CRC32.</summary>
        public static uint Encode(Stream buf, uint len)
        {
            if (crc_table == null)
            {
                uint[] table = new uint[256];

                for (uint n = 0; n < 256; n++)
                {
                    uint c = n;

                    for (uint k = 0; k < 8; k++)
                    {
                        if ((c & 1) != 0)
                        {
                            c = 0xedb88320 ^ (c >> 1);
                        }
                        else
                        {
                            c = c >> 1;
                        }
                    }

                    table[n] = c;
                }

                crc_table = table;
            }

            uint crc = 0xffffffff;

            // The bytes are read from the stream's current position, which advances by len.
            for (uint i = 0; i < len; i++)
            {
                crc = crc_table[(int)(((ulong)crc ^ (ulong)buf.ReadByte()) & 0xff)] ^ (crc >> 8);
            }

            return crc ^ 0xffffffff;
        }
    }
}
