/*
 * Holds a file header's signature, two version numbers and a file length, and converts them to and
 * from a FileChunk. CreateChunk makes a chunk whose ID is the signature and fills it through
 * WriteChunk. DecodeChunk does the reverse. The payload is six bytes: the high version byte, the
 * low version byte, then the length as a four-byte unsigned value.
 */
using System;
using System.IO;

namespace Torvolio.PrilaZo.IO
{
	/// <summary>
	/// Reads / Writes the header of a cui file.
	/// </summary>
	public class TorvolioHeader
	{
		#region Public Properties

		/// <summary>File signature.</summary>
		public FourCC Signature
		{
			get
			{
			    return m_Signature;
			}
			set
			{
			    m_Signature = value;
			}
		}

		/// <summary>The file version - high value.</summary>
		public int VersionHigh
		{
			get
			{
			    return m_VersionHigh;
			}
			set
			{
			    m_VersionHigh = value;
			}
		}

		/// <summary>The file version - low value.</summary>
		public int VersionLow
		{
			get
			{
			    return m_VersionLow;
			}
			set
			{
			    m_VersionLow = value;
			}
		}

		/// <summary>The length of the file.</summary>
		public int FileLength
		{
			get
			{
			    // The stored value is unsigned, so a length above int.MaxValue comes back negative
			    // through this cast.
			    return (int)m_Length;
			}
			set
			{
			    m_Length = (uint)value;
			}
		}
		#endregion

		#region Chunk Members

		public FileChunk CreateChunk()
		{
			FileChunk newChunk = null;

			try
			{
				newChunk = new FileChunk(m_Signature);

				if (WriteChunk(newChunk))
				{
					return newChunk;
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, "CreateChunk()", ex, LoggingType.ExceptionCaught);
			}

			// On failure the partly built chunk is closed and disposed, so callers get either a
			// filled chunk or null.
			if (newChunk != null)
			{
				newChunk.Close();
				newChunk.Dispose();
			}

			return null;
		}

		public bool WriteChunk(FileChunk theChunk)
		{
			if (theChunk == null)
			{
				throw new BaseArgumentNullException("theChunk");
			}

			try
			{
				BinaryWriter bw = theChunk.OpenWrite();

				// Each version is cut to one byte, so a value of 300 is written as 44.
				bw.Write((byte)m_VersionHigh);
				bw.Write((byte)m_VersionLow);
				bw.Write(m_Length);

				theChunk.Close();

				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, "WriteChunk(FileChunk)", ex, LoggingType.ExceptionCaught);

				theChunk.Close();
				return false;
			}
		}

		public bool DecodeChunk(FileChunk theChunk)
		{
			if (theChunk == null)
			{
				throw new BaseArgumentNullException("theChunk");
			}

			// The signature comes from the chunk ID, not the payload, and it stays set even if the
			// reads below fail.
			m_Signature = theChunk.ChunkID;

			BinaryReader br = theChunk.OpenRead();

			try
			{
				m_VersionHigh = br.ReadByte();
				m_VersionLow = br.ReadByte();
				m_Length = br.ReadUInt32();

				theChunk.Close();
				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, "DecodeChunk", ex.Message, LoggingType.ExceptionCaught);
				theChunk.Close();
				return false;
			}
		}

		#endregion

		private FourCC m_Signature = new FourCC();
		private int m_VersionHigh;
		private int m_VersionLow;
		private uint m_Length;
	}
}
