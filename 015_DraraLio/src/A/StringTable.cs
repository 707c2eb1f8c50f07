/*
 * Decodes one manifest resource through ResourceDecoder in the static constructor and serves
 * strings from it by byte offset.
 */
using System;
using System.IO;
using System.Reflection;
using System.Text;

namespace A
{
	internal class StringTable
	{
		internal static readonly byte[] data;

		static StringTable()
		{
			if (data != null)
			{
				return;
			}
			string s = "TWVGZW1MaWIuVjIuMSQ=";
			byte[] bytes = Convert.FromBase64String(s);
			s = Encoding.UTF8.GetString(bytes, 0, bytes.Length);
			Stream manifestResourceStream = Assembly.GetExecutingAssembly().GetManifestResourceStream(s);
			data = ResourceDecoder.Decode(97L, manifestResourceStream);
		}

		/// <summary>
		/// Reads a big-endian length prefix at offset. If the top bit is clear it is 1 byte
		/// (0–127); if the top bits are 10 it is 2 bytes with 14 bits; if they are 11 it is 4 bytes
		/// with 30 bits. That many bytes are then decoded as UTF-16 and interned. Example: 0x81
		/// 0x04 gives 260 bytes, which is 130 characters. A length of 0 gives an empty string.
		/// </summary>
		internal static string Get(int offset)
		{
			int length = 0;
			if ((data[offset] & 0x80) == 0)
			{
				length = data[offset];
				offset++;
			}
			else if ((data[offset] & 0x40) == 0)
			{
				length = (data[offset] & -129) << 8;
				length |= data[offset + 1];
				offset += 2;
			}
			else
			{
				length = (data[offset] & -193) << 24;
				length |= data[offset + 1] << 16;
				length |= data[offset + 2] << 8;
				length |= data[offset + 3];
				offset += 4;
			}
			if (length < 1)
			{
				return string.Empty;
			}
			string s = Encoding.Unicode.GetString(data, offset, length);
			return string.Intern(s);
		}
	}
}
