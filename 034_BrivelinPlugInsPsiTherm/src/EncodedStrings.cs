/*
 * Loads a byte table from a manifest resource once, in the static constructor, and returns strings
 * from it by offset. Each entry is a 1-, 2- or 4-byte length prefix followed by that many bytes of
 * UTF-16 text.
 */
using System;
using System.IO;
using System.Reflection;
using System.Text;

namespace Brivelin.PlugIns.PsiTherm
{
  internal class EncodedStrings
  {
    internal static readonly byte[] data;

    static EncodedStrings()
    {
      if (data == null)
      {
        // The resource name is stored as Base64 and decoded as UTF-8 before the lookup.
        string resourceName = "UHNpVGhlcm0k";
        byte[] nameBytes = Convert.FromBase64String(resourceName);
        resourceName = Encoding.UTF8.GetString(nameBytes, 0, nameBytes.Length);
        Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName);
        data = A.HT.L(97L, stream);
      }
    }

    /// <summary>
    /// The top two bits of the first byte choose the prefix size. For example, bytes 0x81 0x02 have
    /// bit 7 set and bit 6 clear, so the length is (0x01 &lt;&lt; 8) | 0x02 = 258 bytes, read after
    /// a 2-byte prefix. A zero length returns an empty string, and every other result is interned.
    /// </summary>
    internal static string Get(int offset)
    {
      int length;
      if ((data[offset] & 0x80) == 0)
      {
        length = data[offset];
        offset += 1;
      }
      else if ((data[offset] & 0x40) == 0)
      {
        length = ((data[offset] & 0x7F) << 8) | data[offset + 1];
        offset += 2;
      }
      else
      {
        length = ((data[offset] & 0x3F) << 24)
          | (data[offset + 1] << 16)
          | (data[offset + 2] << 8)
          | data[offset + 3];
        offset += 4;
      }

      if (length < 1)
        return string.Empty;

      return string.Intern(Encoding.Unicode.GetString(data, offset, length));
    }
  }
}
