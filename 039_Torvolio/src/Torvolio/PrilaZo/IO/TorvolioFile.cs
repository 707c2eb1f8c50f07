using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;
using ICSharpCode.SharpZipLib.BZip2;
using Torvolio.PrilaZo.Globalization;

namespace Torvolio.PrilaZo.IO
{
	/// <summary>
	/// The base class for .cyg files.
	/// </summary>
	public class TorvolioFile : ChunkedFile
	{
		/// <summary>
		/// Extension of the program's document (project) files, the first of the document file
		/// types.
		/// </summary>
		public static readonly string FileHeaderProduct = ".cyag";

		#region Erros

		public bool TryRepairRead(Stream inStream)
		{
			BinaryReader theStream = new BinaryReader(inStream);
			long initialPos = theStream.BaseStream.Position;

			try
			{
				// List of positions where chunks starts.
				List<uint> chunkPositions = new List<uint>();

				// Loop the stream byte to byte and find the postions of valid cui chunks.
				uint tempCode = 0;
				FourCC fCC = new FourCC();
				while (theStream.BaseStream.Position < theStream.BaseStream.Length)
				{
					tempCode = (tempCode >> 8) | (uint)theStream.ReadByte() << 24;
					fCC.CodeValue = tempCode;

					if (TorvolioChunkIDs.IsValidChunkID(fCC))
					{
						chunkPositions.Add((uint)(theStream.BaseStream.Position - 4));
					}
				}

				// No valid chunks found, return false.
				if (chunkPositions.Count == 0)
				{
					return false;
				}

				// Add the end of stream position
				chunkPositions.Add((uint)theStream.BaseStream.Length);			

				// Read the chunks.
				theStream.BaseStream.Position = initialPos;

				this.Chunks.Clear();

				for (int i = 0; i < chunkPositions.Count - 1; i++)
				{
					theStream.BaseStream.Position = chunkPositions[i];

					tempCode = theStream.ReadUInt32();
					theStream.ReadUInt32(); // Skip the unused chunklength.

					uint containedChunkLength = chunkPositions[i + 1] - chunkPositions[i] - 8 - 4;

					byte[] chunkData = theStream.ReadBytes((int)containedChunkLength);
					this.Chunks.Add(new FileChunk(new FourCC(tempCode), chunkData));
				}

				// Do check.
				if (!IOManager.IsRegisteredSignature(this.Chunks[0].ChunkID)) // First chunk must be a registered signature.
				{
					return false;
				}

				if (this.Chunks[this.Chunks.Count - 1].ChunkID != TorvolioChunkIDs.CYG_CHUNK_ID_FILETAIL) // Last chunk must be a file tail.
				{
					return false;
				}

				// Remove the header and tail chunk.
				this.Chunks.RemoveAt(0);
				this.Chunks.RemoveAt(this.Chunks.Count - 1);

				// Replace the containers with their contents.
				FileChunk containerChunk = LocateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_CONTAINER);
				while (containerChunk != null)
				{
					int index = this.Chunks.IndexOf(containerChunk);
					this.Chunks.RemoveAt(index);

					try
					{
						foreach (FileChunk iChunk in DecodeContainerChunk(containerChunk))
						{
							this.Chunks.Insert(index++, iChunk);
						}
					}
					catch (Exception ex)
					{
						Logging.Log(this, ex);
					}

					containerChunk = LocateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_CONTAINER);
				}

				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}

			theStream.BaseStream.Position = initialPos;

			return false;
		}

		#endregion

		#region Stream I/O Access

		/// <summary>
		/// See <see cref="Torvolio.CyUtil.IO.TorvolioHeader"/>.
		/// </summary>
		public TorvolioHeader Header
		{
			get
			{
				return m_Header;
			}
		}

		/// <summary>
		/// Specifies whether the file will be compressed in the file system or not.
		/// The preview and header chunks will be written as raw chunks in any case.
		/// </summary>
		public bool Compressed
		{
			get
			{
				return m_Compressed;
			}
			set
			{
				m_Compressed = value;
			}
		}

		private readonly TorvolioHeader m_Header = new TorvolioHeader();
		private bool m_Compressed = true;

		/// <summary>
		/// Reads the <see cref="FileChunk"/>s from a <see cref="BinaryReader"/> and creates the <see cref="T:System.Collections.Generic.List`1"/> from the chunks found.
		/// The <see cref="FileChunk"/>s will be stored in <see cref="P:Torvolio.CyUtil.IO.ChunkedFile.Chunks"/>.
		/// This method handles the compression that's inherent in the file format.
		/// </summary>
		/// <param name="br">The <see cref="T:System.IO.BinaryReader"/> to read the file from.</param>
		/// <returns><b>true</b> if reading was successful, <b>false</b> in case of an error.</returns>
		public override bool Read(BinaryReader br)
		{
			long p = br.BaseStream.Position;

			if (!base.Read(br))
			{
				return false;
			}

			long vSize = br.BaseStream.Position - p;

			try
			{
				while (true)
				{
					if ((Chunks.Count < 2) ||
						(Chunks[0].ChunkData.Length != 6) ||
						(Chunks[Chunks.Count - 1].ChunkData.Length != 4) ||
						!m_Header.DecodeChunk(Chunks[0]))
					{
						break;
					}
					
					if (m_Header.FileLength != vSize)
					{
						Logging.Log(this, "File header check failed - wrong file length!", LoggingType.Error);
						break;
					}

					// Compute the checksum over the data behind the header.
					br.BaseStream.Position = p + 4 + 4 + 1 + 1 + 4 + 4;
					uint crc = Crc32.Encode(br.BaseStream, (uint)(vSize - 34)); // 34 = 4 + 4 + 1 + 1 + 4 + (16 + 4)

					// Read expected value from the tail.
					br.BaseStream.Position = br.BaseStream.Position + 16; // skip 16 bytes
					BinaryReader reader = Chunks[Chunks.Count - 1].OpenRead();
					uint crcExpection = reader.ReadUInt32();
					Chunks[Chunks.Count - 1].Close();

					if (crcExpection != crc)
					{
						Logging.Log(this, "File footer check failed - wrong checksum!", LoggingType.Error);
					}

					// Remove the header and tail chunk.
					Chunks.RemoveAt(0);
					Chunks.RemoveAt(Chunks.Count - 1);

					// Replace the containers with their contents.
					FileChunk containerChunk = LocateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_CONTAINER);
					while (containerChunk != null)
					{
						int index = Chunks.IndexOf(containerChunk);
						FileChunkList contents = DecodeContainerChunk(containerChunk);
						Chunks.RemoveAt(index);
						foreach (FileChunk iChunk in contents)
						{
							Chunks.Insert(index++, iChunk);
						}
						
						containerChunk = LocateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_CONTAINER);
					}
				}

				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}

			br.BaseStream.Position = p;
			return false;
		}

		/// <summary>
		/// Writes the <see cref="FileChunk"/>s from <see cref="P:Torvolio.CyUtil.IO.ChunkedFile.Chunks"/>
		/// to a <see cref="BinaryWriter"/>.
		/// This method handles the compression that's inherent in the file format.
		/// </summary>
		/// <param name="bw">The <see cref="T:System.IO.BinaryWriter"/> that will receive the file in a stream form.</param>
		/// <returns><b>true</b> if writing was successful, <b>false</b> in case of an error.</returns>
		public override bool Write(BinaryWriter bw)
		{
			FileChunk headerChunk = null;
			FileChunk tailChunk = null;

			Torvolio.PrilaZo.Serialization.Util.ResetErrorState(); // Global error state

			long initialPos = bw.BaseStream.Position;

			try
			{
				if (m_Compressed)
				{
					FileChunkList tChunks = new FileChunkList();
					FileChunkList pChunks = new FileChunkList();

					// Create the header chunk
					headerChunk = m_Header.CreateChunk();

					if (headerChunk != null)
					{
						tChunks.Add(headerChunk);

						// Separate the preview chunks from the data chunks
						foreach (FileChunk iChunk in Chunks)
						{
							if (iChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW)
							{
								tChunks.Add(iChunk);
							}
							else
							{
								pChunks.Add(iChunk);
							}
						}

						// Create the data container chunk
						if (pChunks.Count > 0)
						{
							FileChunk theContainer = EncodeContainerChunk(pChunks);
							if (theContainer != null)
							{
								tChunks.Add(theContainer);
							}
							else
							{
								// Release all residual ressources
								try
								{
									tChunks.Clear();
									pChunks.Clear();
									headerChunk.Close();
									headerChunk.Dispose();
								}
								catch (Exception ex)
								{
									Logging.Log(this, ex);
								}

								// Continue without any compression
								m_Compressed = false;
								bw.BaseStream.Position = initialPos;

								return Write(bw);
							}
						}

                        // Create the file tail with the empty (all zero) crc32 checksum.
                        tailChunk = CreateFileTail(0x00000000);

						if (tailChunk != null)
						{
							tChunks.Add(tailChunk);

							// Emit the file stream
							foreach (FileChunk cChunk in tChunks)
							{
								if (!cChunk.Write(bw)) // Write error
								{
									break;
								}
							}
							
							if ( !Torvolio.PrilaZo.Serialization.Util.HasErros() )
							{
								// Overwrite the header with the corrected file length
								long fileLength = bw.BaseStream.Position - initialPos;
								m_Header.FileLength = (int)fileLength;

								m_Header.WriteChunk(headerChunk);
								bw.BaseStream.Seek(initialPos, SeekOrigin.Begin);
								headerChunk.Write(bw);

								// Overwrite the file tail.
								long crcLength = fileLength - (bw.BaseStream.Position - initialPos) - 16; // Exclude the file tail!
								uint crc = Crc32.Encode(bw.BaseStream, (uint)crcLength);

								// done - write cui file tail footer
								tailChunk.OpenWrite().Write(crc); // Overwrite the saved value
								tailChunk.Close();
								tailChunk.Write(bw);

								return true;
							}
						}
					}
				}
				else // if(!m_Compressed)
				{
					// Create the cui file header
					headerChunk = m_Header.CreateChunk();
					if (headerChunk != null)
					{
						Chunks.Insert(0, headerChunk);

						// Create the file tail with the empty (all zero) crc32 checksum.
						tailChunk = CreateFileTail(0x00000000);
						if (tailChunk != null)
						{
							Chunks.Add(tailChunk);

							// Emit the file stream
							if (base.Write(bw))
							{
								// Overwrite the header with the corrected file length
								long fileLength = bw.BaseStream.Position - initialPos;
								m_Header.FileLength = (int)fileLength;
								m_Header.WriteChunk(headerChunk);
								bw.BaseStream.Seek(initialPos, SeekOrigin.Begin);
								headerChunk.Write(bw);

								// Overwrite the file tail.
								long crcLength = fileLength - (bw.BaseStream.Position - initialPos) - 16; // Exclude the file tail!
								uint crc = Crc32.Encode(bw.BaseStream, (uint)crcLength);

								// done - write cui file tail footer
								tailChunk.OpenWrite().Write(crc); // Overwrite the saved value
								tailChunk.Close();
								tailChunk.Write(bw);

								Chunks.RemoveAt(0);
								Chunks.RemoveAt(Chunks.Count - 1);

								return true;
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				Torvolio.PrilaZo.Serialization.Util.RememberException(ex);
			}

			bw.BaseStream.Position = initialPos;

			if (headerChunk != null)
			{
				Chunks.Remove(headerChunk);
			}

			if (tailChunk != null)
			{
				Chunks.Remove(tailChunk);
			}

			return false;
		}

		#endregion

		#region Stream Helpers

		/// <summary>
		/// Extracts the header chunk (see: <see cref="Torvolio.CyUtil.IO.TorvolioHeader"/>) from a stream.
		/// </summary>
		/// <param name="fileName">The file to extract the data from.</param>
		/// <returns>The extracted <see cref="Torvolio.CyUtil.IO.TorvolioHeader"/>, otherwise null.</returns>
		public static TorvolioHeader ExtractHeader(string fileName)
		{
			using (ChunkedFile theFile = new ChunkedFile())
			{
				// Load the entire chunk structure.
				if (!theFile.Read(fileName) || (theFile.Chunks.Count < 2) )
				{
					return null;
				}

				// Return early if the first chunk can't be identified.
				FileChunk aHeaderChunk = theFile.Chunks[0];
				if ((aHeaderChunk == null) || !IOManager.IsRegisteredSignature(aHeaderChunk.ChunkID))
				{
					return null;
				}

				// decode it
				TorvolioHeader aHeader = new TorvolioHeader();
				if (aHeader.DecodeChunk(aHeaderChunk))
				{
					return aHeader;
				}
			}

			return null;
		}

		/// <summary>
		/// Creates a special chunk that will be inserted by default at the end of an torvolio instance.
		/// All other handling has to be done manually.
		/// </summary>
		/// <param name="crc">The current crc checksum.</param>
		/// <returns>The file tail chunk.</returns>
		public static FileChunk CreateFileTail(uint crc)
		{
			FileChunk theChunk = null;

			try
			{
				theChunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_FILETAIL);
				theChunk.OpenWrite().Write(crc);
				theChunk.Close();
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
				if (theChunk != null)
				{
					theChunk.Close();
					theChunk.Dispose();
				}
				theChunk = null;
			}

			return theChunk;
		}

		/// <summary>
		/// Creates a compression container from a <see cref="Torvolio.CyUtil.IO.FileChunkList"/>.
		/// </summary>
		/// <param name="chunks">See <see cref="Torvolio.CyUtil.IO.FileChunkList"/>.</param>
		/// <returns>The compression container.</returns>
		public static FileChunk EncodeContainerChunk(FileChunkList chunks)
		{
			FileChunk theChunk = null;

			MemoryStream tempMemStream = new MemoryStream();
			BinaryWriter bw = new BinaryWriter(tempMemStream, Encoding.Default);

			foreach (FileChunk iChunk in chunks)
			{
				if (!iChunk.Write(bw))
				{
					// Release all resdual stuff.
					bw.Close();
					tempMemStream.Close();
					tempMemStream.Dispose();

					return theChunk;
				}
			}

			try
			{
				byte[] aData = tempMemStream.ToArray();
				tempMemStream.Close();

				MemoryStream memStream = new MemoryStream();
				Stream zipStream = new BZip2OutputStream(memStream);
				zipStream.Write(aData, 0, aData.Length);
				zipStream.Close();

				byte[] containerData = memStream.ToArray();
				memStream.Close();

				theChunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_CONTAINER, containerData);
				containerData = null;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
			}

			return theChunk;
		}

		/// <summary>
		/// Unpacks a container chunk into its contained chunks.
		/// </summary>
		/// <param name="chunk">The compression container to open.</param>
		/// <returns>A <see cref="Torvolio.CyUtil.IO.FileChunkList"/> that contains all <see cref="FileChunk"/>s from the container.</returns>
		public static FileChunkList DecodeContainerChunk(FileChunk chunk)
		{
			MemoryStream inMemStream = new MemoryStream(chunk.ChunkData);
			BZip2InputStream zipStream = new BZip2InputStream(inMemStream);

			int len;
			MemoryStream outMemStream = new MemoryStream();
			byte[] buffer = new byte[4 * 1024]; // 4 KB
			do
			{
				len = zipStream.Read(buffer, 0, buffer.Length);
				outMemStream.Write(buffer, 0, len);
			} while (len > 0);

			zipStream.Close();
			inMemStream.Close();

			BinaryReader br = new BinaryReader(outMemStream, Encoding.Default);

			FileChunkList contents = new FileChunkList();
			outMemStream.Seek(0, SeekOrigin.Begin);
			while (br.BaseStream.Position < br.BaseStream.Length)
			{
				FileChunk fChunk = new FileChunk();
				if (!fChunk.Read(br))
				{
					throw new BaseFileLoadException();
				}

				contents.Add(fChunk);
			}

			return contents;
		}

		#endregion

		#region Preview

		/// <summary>
		/// Creates a <see cref="T:System.Drawing.Bitmap"/> preview chunk from a <see cref="T:System.Drawing.Bitmap"/>.
		/// </summary>
		/// <param name="bmp">The bitmap to be shown as preview.</param>
		/// <param name="logicalName">The user's name of the file, if any.</param>
		/// <returns>A <see cref="Torvolio.CyUtil.IO.FileChunk"/> containing the data or null if an error was detected.</returns>
		public static FileChunk CreatePreviewChunk(Bitmap bmp, string logicalName)
		{
			Dictionary<int, string> names = new Dictionary<int, string>();
			names.Add(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID, logicalName);
			return CreatePreviewChunk(bmp, names);
		}

		/// <summary>
		/// Creates a preview chunk that keeps the logical names of the other cultures found in the preview chunks of the file passed
		/// and sets the logical name for the current culture to the one passed or the file's name.
		/// </summary>
		/// <param name="bmp">The bitmap to be shown as preview.</param>
		/// <param name="logicalName">The user's name of the file for the current culture, if any.</param>
		/// <param name="fileName">The file to take the other logical names from.</param>
		/// <returns>A <see cref="Torvolio.CyUtil.IO.FileChunk"/> containing the data or null if an error was detected.</returns>
		public static FileChunk CreatePreviewChunk(Bitmap bmp, string logicalName, string fileName)
		{
			TorvolioFile aFile = new TorvolioFile();

			Dictionary<int, string> names = new Dictionary<int, string>();
			if (File.Exists(fileName) && aFile.Read(fileName))
			{
				foreach (FileChunk chunk in aFile.Chunks)
				{
					if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW)
					{
						DecodePreviewChunk(chunk, names);
					}
				}
				names.Remove(Application.CurrentCulture.LCID);
			}
			aFile.Dispose();

			// If the logical name is empty then we use the filename of the file currently used in the chunk.
			if (string.IsNullOrEmpty(logicalName))
			{
				logicalName = Path.GetFileNameWithoutExtension(fileName);
			}

			names.Add(Application.CurrentCulture.LCID, logicalName);
			return CreatePreviewChunk(bmp, names);
		}

		/// <summary>
		/// Creates a <see cref="T:System.Drawing.Bitmap"/> preview chunk from a <see cref="T:System.Drawing.Bitmap"/>.
		/// </summary>
		/// <param name="bmp">The bitmap to be shown as preview.</param>
		/// <param name="logicalNames">The user's name of the file for different cultures.</param>
		/// <returns>A <see cref="Torvolio.CyUtil.IO.FileChunk"/> containing the data or null if an error was detected.</returns>
		public static FileChunk CreatePreviewChunk(Bitmap bmp, Dictionary<int, string> logicalNames)
		{
			FileChunk theChunk = null;

			try
			{
				theChunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW);
				BinaryWriter bw = theChunk.OpenWrite();

				// write the preview image attributes
				bw.Write((ushort)bmp.Width);
				bw.Write((ushort)bmp.Height);
				bw.Write((byte)32); // colour depth

				// add the name of the user's file when it was last saved
				string fileName;
				if ( (logicalNames != null) && logicalNames.TryGetValue(Application.CurrentCulture.LCID, out fileName) )
				{
					if (string.IsNullOrEmpty(fileName))
					{
						bw.Write((byte)0x00); // no logical name
					}
					else
					{
						bw.Write((byte)0x01); // logical name available
						bw.Write(fileName);
					}
				}
				else
				{
					bw.Write((byte)0x00); // no logical name
				}

				bw.Write((byte)0x70); // p
				bw.Write((byte)0x6e); // n
				bw.Write((byte)0x67); // g
				bw.Write((byte)0x20); // <space>

				// write the bitmap data stream in PNG format
				MemoryStream tStream = new MemoryStream();
				bmp.Save(tStream, ImageFormat.Png);
				bw.Write(tStream.GetBuffer(), 0, (int)tStream.Length);

				// add a logical names chunk
				long initialPos = bw.BaseStream.Position;

				if (logicalNames != null)
				{
					bw.Write(logicalNames.Count);
					foreach (KeyValuePair<int,string> pair in logicalNames)
					{
						bw.Write(pair.Key);
						bw.Write(pair.Value);
					}
				}

				// add the check code
				bw.Write((uint)2952723150u);
				bw.Write((uint)initialPos);

				theChunk.Close();
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
				if (theChunk != null)
				{
					theChunk.Close();
					theChunk.Dispose();
				}

				theChunk = null;
			}

			return theChunk;
		}

		/// <summary>
		/// Decodes a <see cref="Torvolio.CyUtil.IO.FileChunk"/> representing a <see cref="T:System.Drawing.Bitmap"/> preview image.
		/// </summary>
		/// <param name="theChunk">The chunk containg the preview to decode.</param>
		/// <param name="logicalName">Variable to receive the user's filename of the preview file (not the preview image!), only valid on return if this function succeeded.</param>
		/// <returns>A <see cref="T:System.Drawing.Bitmap"/> containing the decoded preview, otherwise null.</returns>
		public static Bitmap DecodePreviewChunk(FileChunk theChunk, out string logicalName)
		{
			return DecodePreviewChunk(theChunk, null, out logicalName);
		}

		/// <summary>
		/// Decodes a <see cref="Torvolio.CyUtil.IO.FileChunk"/> representing a <see cref="T:System.Drawing.Bitmap"/> preview image.
		/// </summary>
		/// <param name="theChunk">The chunk containg the preview to decode.</param>
		/// <param name="logicalNames">Dictionary to receive the user's filenames of the preview file (not the preview image!), only valid on return if this function succeeded.</param>
		/// <returns>A <see cref="T:System.Drawing.Bitmap"/> containing the decoded preview, otherwise null.</returns>
		public static Bitmap DecodePreviewChunk(FileChunk theChunk, Dictionary<int, string> logicalNames)
		{
			string logicalName;
			return DecodePreviewChunk(theChunk, logicalNames, out logicalName);
		}

		/// <summary>
		/// Decodes a <see cref="Torvolio.CyUtil.IO.FileChunk"/> representing a <see cref="T:System.Drawing.Bitmap"/> preview image.
		/// </summary>
		/// <param name="theChunk">The chunk containg the preview to decode.</param>
		/// <param name="logicalNames">Dictionary to receive the user's filenames of the preview file (not the preview image!), only valid on return if this function succeeded.</param>
		/// <param name="logicalName">Variable to receive the user's filename for the current culture of the preview file (not the preview image!), only valid on return if this function succeeded.</param>
		/// <returns>A Bitmap containing the decoded preview, otherwise null.</returns>
		public static Bitmap DecodePreviewChunk(FileChunk theChunk, Dictionary<int, string> logicalNames, out string logicalName)
		{
			logicalName = null;

			BinaryReader br = theChunk.OpenRead();

			try
			{
				int initialPos = (int)br.BaseStream.Position;

				// read the preview image attributes
				br.ReadUInt16(); // width
				br.ReadUInt16(); // height
				br.ReadByte(); // color depth

				// read the name of the user's file when it was last saved
				if (br.ReadByte() == 0x01)
				{
					logicalName = br.ReadString();
				}

				br.ReadByte(); // p
				br.ReadByte(); // n
				br.ReadByte(); // g
				br.ReadByte(); // <space>

				int rlen = (int)br.BaseStream.Position - initialPos;
				int plen = theChunk.ChunkData.Length - rlen;
				MemoryStream stream = new MemoryStream(br.ReadBytes(plen));

				Bitmap preview = null;

				try
				{
					using (Bitmap decoded = new Bitmap(stream))
					{
						preview = new Bitmap(decoded);
					}
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex);
				}

				// Jump to the end of the chunk to read the last values.
				br.BaseStream.Seek(initialPos + theChunk.ChunkData.Length - 8, SeekOrigin.Begin);

				// Read the last values.
				uint idcheck = br.ReadUInt32();
				uint blpos = br.ReadUInt32();

				if (idcheck == 2952723150u)
				{
					br.BaseStream.Seek(initialPos + blpos, SeekOrigin.Begin);
					if (logicalNames == null)
					{
						logicalNames = new Dictionary<int, string>();
					}

					int count = br.ReadInt32();
					for (int i = 0; i < count; i++)
					{
						int lcid = br.ReadInt32();
						string name = br.ReadString();
						logicalNames.Add(lcid, name);
					}

					// Get the preview file name for the current culture.
					string s2;
					if (logicalNames.TryGetValue(Application.CurrentCulture.LCID, out s2))
					{
						logicalName = s2;
					}
					else if (logicalNames.TryGetValue(new CultureInfo("en-GB").LCID, out s2))
					{
						logicalName = s2;
					}

				}

				stream.Close();
				theChunk.Close();

				return preview;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
				theChunk.Close();
				return null;
			}
		}

		/// <summary>
		/// Extracts the preview data, that is compressed with a compression container,
		/// directly from a file, this is because of performance reasons, this method decodes
		/// the <see cref="Torvolio.CyUtil.IO.FileChunk"/> before returning because this way only preview chunks
		/// will be extracted and not any other <see cref="Torvolio.CyUtil.IO.FileChunk"/>s.
		/// </summary>
		/// <param name="fileName">The file name for the file whose preview chunk should be extracted.</param>
		/// <param name="logicalName">Variable to receive the logical name, only valid on <b>true</b>.</param>
		/// <returns>A <see cref="T:System.Drawing.Bitmap"/> containing the decoded preview, otherwise null.</returns>
		public static Bitmap ExtractPreview(string fileName, out string logicalName)
		{
			logicalName = null;
			Bitmap bmp = null;

			try
			{
				FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read);
				try
				{				
					BinaryReader br = new BinaryReader(fs, Encoding.Default);

					FourCC tempFCC = new FourCC();
					do
					{
						tempFCC.Read(br);
						uint len = br.ReadUInt32();

						if (tempFCC == TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW)
						{
							bmp = DecodePreviewChunk(new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW, br.ReadBytes((int)len)), out logicalName);
							if (bmp != null)
							{
								break;
							}

							fs.Seek(4, SeekOrigin.Current);
						}
						else
						{
							fs.Seek(len + 4, SeekOrigin.Current);
						}
					}
					while (fs.Position < fs.Length);
				}
				finally
				{
					fs.Close();
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
				return null;
			}

			return bmp;
		}

		/// <summary>
		/// Extracts the preview data, that is compressed with a compression container,
		/// directly from a file, this is because of performance reasons, this method decodes
		/// the <see cref="Torvolio.CyUtil.IO.FileChunk"/> before returning because this way only preview chunks
		/// will be extracted and not any other <see cref="Torvolio.CyUtil.IO.FileChunk"/>s.
		/// </summary>
		/// <param name="fileName">The file name for the file whose preview chunk should be extracted.</param>
		/// <returns>A <see cref="T:System.Drawing.Bitmap"/> containing the decoded preview, otherwise null.</returns>
		public static Bitmap ExtractPreview(string fileName)
		{
			string fileNameDummy;
			return ExtractPreview(fileName, out fileNameDummy);
		}

		#endregion

		#region String Chunks

		/// <summary>
		/// Creates a <see cref="Torvolio.CyUtil.IO.FileChunk"/> with string table in it from a stream.
		/// </summary>
		/// <param name="entryCultureLCID">The culture LCID of the entries to write.</param>
		/// <param name="entries">The entry list to create the chunk out of</param>
		/// <returns>A <see cref="Torvolio.CyUtil.IO.FileChunk"/> containing the data or null if an error was detected.</returns>
		public static FileChunk CreateStringChunk(int entryCultureLCID, DictionaryEntryList entries)
		{
			FileChunk returnChunk = null;

			try
			{
				returnChunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_STRINGS);
				BinaryWriter bw = returnChunk.OpenWrite();

				bw.Write((uint)entryCultureLCID);

				// Find the number of culture matches.
				int entryValueCount = 0;
				foreach (DictionaryEntry iter in entries)
				{
					if (iter.EntryCultureLCID == entryCultureLCID)
					{
						entryValueCount++;
					}
				}

				// Write them out.
				bw.Write((uint)entryValueCount);

				foreach (DictionaryEntry iter in entries)
				{
					if (iter.EntryCultureLCID == entryCultureLCID)
					{
						bw.Write(iter.EntryGuid.ToByteArray());
						bw.Write(iter.EntryValue);
					}
				}

				returnChunk.Close();

			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);

				if (returnChunk != null)
				{
					returnChunk.Close();
					returnChunk.Dispose();
				}

				returnChunk = null;
			}

			return returnChunk;
		}

		/// <summary>
		/// Decodes a <see cref="Torvolio.CyUtil.IO.FileChunk"/> representing string table of translated phrases.
		/// </summary>
		/// <param name="theChunk">A string table chunk (<see cref="Torvolio.CyUtil.IO.FileChunk"/>) to decode.</param>
		/// <returns>A <see cref="Torvolio.CyUtil.Globalization.DictionaryEntryList"/> with the entries decoded so far.</returns>
		public static DictionaryEntryList DecodeStringChunk(FileChunk theChunk)
		{
			BinaryReader br = theChunk.OpenRead();
			
			DictionaryEntryList returnValue = new DictionaryEntryList();

			try
			{
				int langId = (int)br.ReadUInt32();
				int entryValueCount = (int)br.ReadUInt32();

				if (entryValueCount > 0)
				{
					for (int i = 0; i < entryValueCount; i++)
					{
						DictionaryEntry de = new DictionaryEntry();
						de.EntryCultureLCID = langId;
						de.EntryGuid = new Guid(br.ReadBytes(16));
						de.EntryValue = br.ReadString();

						returnValue.Add(de);
					}
				}

				theChunk.Close();

				return returnValue;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);

				theChunk.Close();
				return returnValue;
			}
		}

		#endregion

		#region System Object Chunks

		/// <summary>
		/// Creates a system object chunk that holds a serialized object.
		/// </summary>
		/// <param name="systemObject">The user related data to encode into the file.</param>
		/// <returns>The system object chunk, otherwise null.</returns>
		public static FileChunk EncodeSystemObjectChunk(object systemObject)
		{
			if (systemObject == null)
			{
				throw new BaseArgumentNullException("systemObject");
			}

			FileChunk tChunk = null;

			try
			{
				tChunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_SYSTEM_OBJECT);

				BinaryWriter bw = tChunk.OpenWrite();

				MemoryStream z = new MemoryStream();
				Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Serialize(z, systemObject);

				bw.Write((int)z.Length);
				bw.Write(z.GetBuffer(), 0, (int)z.Length);
				z.Close();

				tChunk.Close();

				return tChunk;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);

				if (tChunk != null)
				{
					tChunk.Close();
					tChunk.Dispose();
				}

				tChunk = null;
			}

			return tChunk;
		}

		/// <summary>
		/// Decodes the contents of a system object chunk.
		/// </summary>
		/// <param name="fileChunk">The CyFile chunk to read a system object from.</param>
		/// <returns>The decoded user related object, otherwise null.</returns>
		public static object DecodeSystemObjectChunk(FileChunk fileChunk)
		{
			if (fileChunk == null)
			{
				throw new BaseArgumentNullException("fileChunk");
			}

			try
			{
				BinaryReader br = fileChunk.OpenRead();

				int len = br.ReadInt32();
				MemoryStream z = new MemoryStream(br.ReadBytes(len));

				object returnValue = Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Deserialize(z);
				z.Close();

				return returnValue;
			}
			catch (InvalidCastException ex)
			{
				if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
				{
					Logging.Log(null, ex);
				}

				return null;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
				return null;
			}
			finally
			{
				fileChunk.Close();
			}
		}

		#endregion
		
		#region Static Helper Methods

		/// <summary>
		/// Loads a chunk from a file directly without having to use the File.read methods.
		/// </summary>
		/// <param name="fileName">The file containing the data to load.</param>
		/// <param name="chunkID">The chunk ID (<see cref="Torvolio.CyUtil.IO.FourCC"/>) to search for.</param>
		/// <returns>The chunk data loaded from the file, otherwise null.</returns>
		public static byte[] LoadChunkFromFile(string fileName, FourCC chunkID)
		{
			using (ChunkedFile theFile = new ChunkedFile())
			{
				// Load the entire chunk structure.
				if (!theFile.Read(fileName))
				{
					return null;
				}

				// Locate the chunk with the given ID.
				FileChunk theChunk = theFile.LocateChunk(chunkID);
				return theChunk != null ? theChunk.ChunkData : null;
			}
		}
		
		/// <summary>
		/// Adds a chunk to a file and stores it within it. Actually, this is implemented by loading the entire cui,
		/// adding the chunk, and writing it back to hard disk, so the performance is not very good.
		/// </summary>
		/// <param name="fileName">The file whose structure to modify.</param>
		/// <param name="chunkID">The new chunk's id.</param>
		/// <param name="chunkData">The new chunk's data.</param>
		/// <returns>TRUE / FALSE</returns>
		public static bool AddChunkToFile(string fileName, FourCC chunkID, byte[] chunkData)
		{
			using (TorvolioFile theFile = new TorvolioFile())
			{
				// Load the entire chunk structure.
				if (!theFile.Read(fileName))
				{
					return false;
				}

				// Add a new chunk.
				FileChunk newChunk = new FileChunk(chunkID, chunkData);
				theFile.Chunks.Add(newChunk);

				// Write cui back o disk.
				return theFile.Write(fileName);
			}
		}

		/// <summary>
		/// Removes a chunk stored in a CUI file by ID.
		/// </summary>
		/// <param name="fileName">The CUI file to process.</param>
		/// <param name="chunkID">The chunk ID to process.</param>
		/// <returns>TRUE / FALSE</returns>
		public static bool RemoveChunkFromFile(string fileName, FourCC chunkID)
		{
			using (TorvolioFile theFile = new TorvolioFile())
			{
				// Load the entire chunk structure.
				if (!theFile.Read(fileName))
				{
					return false;
				}

				IFileChunkList chunks = theFile.LocateChunks(chunkID);
				if (chunks.Count == 0)
				{
					// Return early if the chunk isn't available.
					return true;
				}

				// Remove them.
				foreach (FileChunk iChunk in chunks)
				{
					theFile.Chunks.Remove(iChunk);
				}

				// Write cui back o disk.
				return theFile.Write(fileName);
			}
		}

		/// <summary>
		/// Replaces the contents of a chunk named 'chunkID' in the file 'fileName' with the new data.
		/// If the chunk identified by 'chunkID' can't be found, the file is left unchanged.
		/// </summary>
		/// <param name="fileName">The file whose structure to modify.</param>
		/// <param name="chunkID">The chunk's id.</param>
		/// <param name="chunkData">The new chunk's data.</param>
		/// <returns>TRUE / FALSE</returns>
		public static bool ReplaceChunkInFile(string fileName, FourCC chunkID, byte[] chunkData)
		{
			using (TorvolioFile theFile = new TorvolioFile())
			{
				// Load the entire chunk structure.
				if (!theFile.Read(fileName))
				{
					return false;
				}

				// Remove old chunks
				IFileChunkList chunks = theFile.LocateChunks(chunkID);
				if (chunks.Count == 0)
				{
					// Return early if the chunk isn't available.
					return true;
				}

				foreach (FileChunk chunk in chunks)
				{
					theFile.Chunks.Remove(chunk);
				}

				// Add the new chunk.
				FileChunk newChunk = new FileChunk(chunkID, chunkData);
				theFile.Chunks.Add(newChunk);

				// Write cui back to disk.
				return theFile.Write(fileName);
			}
		}

		#endregion

		#region Preview Information

		public static PreviewInfo CreatePreviewInfo(string file, CyFileType fileType)
		{
			return CreatePreviewInfo(file, IOManager.IORegistry[fileType]);
		}

		/// <summary>
		/// Creates the preview info that corresponds to a file.
		/// </summary>
		/// <param name="file">The file to build the information from.</param>
		/// <param name="fileTypeRegister">The file register.</param>
		/// <returns>See <see cref="Torvolio.CyUtil.IO.PreviewInfo"/>.</returns>
		public static PreviewInfo CreatePreviewInfo(string file, IORegister fileTypeRegister)
		{
			if (!File.Exists(file) || (fileTypeRegister == null))
			{
				return null;
			}

			byte versionNo = 0;
			byte subversionNo = 0;

			Bitmap preview = null;
			string logicalName = null;

			try
			{
				FileStream fs = new FileStream(file, FileMode.Open, FileAccess.Read);
				try
				{				
					BinaryReader br = new BinaryReader(fs, Encoding.Default);

					FourCC tempFCC = new FourCC();
					tempFCC.Read(br);
					if (IOManager.IsRegisteredSignature(tempFCC))
					{
						// Just read the header
						uint len = br.ReadUInt32();
						versionNo = br.ReadByte();
						subversionNo = br.ReadByte();
						br.ReadUInt32();
						br.ReadUInt32();

						// Search for the preview
						do
						{
							tempFCC.Read(br);
							len = br.ReadUInt32();

							if (tempFCC == TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW)
							{
								preview = DecodePreviewChunk(new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW, br.ReadBytes((int)len)), out logicalName);
								if (preview != null)
								{
									break;
								}

								fs.Seek(4, SeekOrigin.Current);
							}
							else
							{
								fs.Seek(len + 4, SeekOrigin.Current);
							}
						}
						while (fs.Position < fs.Length);
					}
				}
				finally
				{
					fs.Close();
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
				return null;
			}

			string fileDetails = string.Empty;
			try
			{
				fileDetails = string.Format(fileTypeRegister.FileDetailsFormat, versionNo, subversionNo);
			}
			catch (FormatException)
			{
				fileDetails = fileTypeRegister.UnknownFormat;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
			}

			return new PreviewInfo(string.IsNullOrEmpty(logicalName) ? Path.GetFileName(file) : logicalName, fileDetails, preview);
		}

        #endregion
    }
}
