/*
 * Turns a framed byte stream into plain bytes: after a 3-byte prefix, a flag byte selects DES
 * decryption, deflate decompression, both (decrypt first) or neither. DecodeCore writes into two
 * static MemoryStreams shared by every call, so DecodeLocked holds syncRoot for the whole decode
 * and the result is copied out with ToArray before the lock is released. Decode uses the locked
 * path and decodes without the lock only when taking it raises HostProtectionException.
 */
using System;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Reflection;
using System.Security.Cryptography;
using System.Threading;

namespace A
{
	internal class ResourceDecoder
	{
		private static readonly object syncRoot;

		private static readonly MemoryStream decryptBuffer;

		private static readonly MemoryStream inflateBuffer;

		static ResourceDecoder()
		{
			decryptBuffer = new MemoryStream(0);
			inflateBuffer = new MemoryStream(0);
			syncRoot = new object();
		}

		/// <summary>
		/// Parses the 16 hex digits after "PublicKeyToken=" in the assembly's full name into 8
		/// bytes in written order. It returns null when there is no token, when the token is
		/// "null", or when parsing fails. Example: 0123456789abcdef gives 01 23 45 67 89 AB CD EF
		/// on a little-endian machine, because GetBytes puts the low byte first and Array.Reverse
		/// flips it.
		/// </summary>
		private static byte[] GetPublicKeyToken(Assembly assembly)
		{
			try
			{
				string fullName = assembly.FullName;
				int index = fullName.IndexOf("PublicKeyToken=");
				if (index < 0)
				{
					index = fullName.IndexOf("publickeytoken=");
				}
				if (index < 0)
				{
					return null;
				}
				index += 15;
				if (fullName[index] == 'n' || fullName[index] == 'N')
				{
					return null;
				}
				string s = fullName.Substring(index, 16);
				long value = long.Parse(s, NumberStyles.HexNumber);
				byte[] bytes = BitConverter.GetBytes(value);
				Array.Reverse(bytes);
				return bytes;
			}
			catch
			{
			}
			return null;
		}

		internal static byte[] DecodeLocked(Stream stream)
		{
			object lockObject;
			Monitor.Enter(lockObject = syncRoot);
			byte[] result;
			try
			{
				result = DecodeCore(97L, stream);
			}
			finally
			{
				Monitor.Exit(lockObject);
			}
			return result;
		}

		internal static byte[] Decode(long seed, Stream stream)
		{
			try
			{
				return DecodeLocked(stream);
			}
			catch (System.Security.HostProtectionException)
			{
				return DecodeCore(97L, stream);
			}
		}

		internal static byte[] DecodeCore(long seed, Stream input)
		{
			Stream source = input;
			MemoryStream output = null;
			for (int i = 1; i < 4; i++)
			{
				input.ReadByte();
			}
			// ReadByte returns -1 at end of stream, which inverts to 0 and selects no step.
			// Example: a stored 0xF5 inverts to low byte 0x0A, so bits 2 and 8 are set: decrypt,
			// then inflate.
			ushort flags = (ushort)input.ReadByte();
			flags = (ushort)(~flags);
			if ((flags & 2) != 0)
			{
				DESCryptoServiceProvider des = new DESCryptoServiceProvider();
				byte[] iv = new byte[8];
				input.Read(iv, 0, 8);
				des.IV = iv;
				byte[] key = new byte[8];
				input.Read(key, 0, 8);
				bool keyEmpty = true;
				foreach (byte b in key)
				{
					if (b != 0)
					{
						keyEmpty = false;
						break;
					}
				}
				// A key of all zero bytes is replaced by the executing assembly's public key
				// token.
				if (keyEmpty)
				{
					key = GetPublicKeyToken(Assembly.GetExecutingAssembly());
				}
				des.Key = key;
				decryptBuffer.Position = 0L;
				ICryptoTransform decryptor = des.CreateDecryptor();
				int blockSize = decryptor.InputBlockSize;
				byte[] outBlock = new byte[decryptor.OutputBlockSize];
				byte[] inBlock = new byte[decryptor.InputBlockSize];
				int position = (int)input.Position;
				// Whole blocks go through TransformBlock while more than one block remains. The
				// rest, up to one block, goes to TransformFinalBlock.
				while (position + blockSize < input.Length)
				{
					input.Read(inBlock, 0, blockSize);
					int count = decryptor.TransformBlock(inBlock, 0, blockSize, outBlock, 0);
					decryptBuffer.Write(outBlock, 0, count);
					position += blockSize;
				}
				input.Read(inBlock, 0, (int)(input.Length - position));
				byte[] finalBlock = decryptor.TransformFinalBlock(inBlock, 0, (int)(input.Length - position));
				decryptBuffer.Write(finalBlock, 0, finalBlock.Length);
				source = decryptBuffer;
				source.Position = 0L;
				output = decryptBuffer;
			}
			if ((flags & 8) != 0)
			{
				inflateBuffer.Position = 0L;
				DeflateStream deflateStream = new DeflateStream(source, CompressionMode.Decompress);
				int bufferSize = 1000;
				byte[] buffer = new byte[bufferSize];
				int read;
				// Reads in 1000-byte chunks and stops at the first short read.
				do
				{
					read = deflateStream.Read(buffer, 0, bufferSize);
					if (read > 0)
					{
						inflateBuffer.Write(buffer, 0, read);
					}
				}
				while (read >= bufferSize);
				output = inflateBuffer;
			}
			if (output != null)
			{
				return output.ToArray();
			}
			// With no step selected, the input after the flag byte is returned as it is.
			byte[] rest = new byte[input.Length - input.Position];
			input.Read(rest, 0, rest.Length);
			return rest;
		}
	}
}
