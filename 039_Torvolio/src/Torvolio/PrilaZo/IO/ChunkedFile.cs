/*
 * Loads a sequence of FileChunk records from a file, stream or BinaryReader into a list this
 * object owns, and writes them back in the same order. The string and Stream overloads wrap the
 * BinaryReader and BinaryWriter overloads, which do the real work. On failure, each layer logs the
 * error, returns false and restores the stream position. A read parses into a temporary list and
 * replaces the held chunks only when it succeeds in full, so a failed read leaves the previous
 * contents intact.
 */
namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.IO;
    using System.Text;

    /// <summary>
    /// This class implements the ChunkedFile class.
    /// </summary>
    public class ChunkedFile : IDisposable
    {
        /// <summary>Gets one of the written chunk list.</summary>
        public IFileChunkList Chunks
        {
            // Returns the live list, not a copy. Read clears and refills this same list object, so
            // a held reference sees new chunks; after Dispose this returns null.
            get { return readChunks; }
        }

        #region Disposing

        /// <summary>
        /// This method indirectly disposes all objects created by this
        /// instance.
        /// </summary>
        /// <param name="disposing">True if managed memory shall be disposed too.</param>
        protected virtual void Dispose(bool disposing)
        {
            // The flag makes repeated Dispose calls no-ops.
            if (disposed == false)
            {
                if (disposing == true)
                {
                    int chunkCount = this.readChunks.Count;

                    for (int i = 0; i < chunkCount; i++)
                    {
                        FileChunk chunk = this.readChunks[i];
                        // Each slot is cleared before its chunk is disposed, so the list does not
                        // hand out a chunk after its disposal.
                        this.readChunks[i] = null;
                        chunk.Dispose();
                    }

                    this.readChunks.Clear();
                    this.readChunks = null;
                }

                disposed = true;
            }
        }

        /// <summary>This method indirectly disposes all objects created by this
        /// instance.</summary>
        public void Dispose()
        {
            Dispose(true);
        }

        #endregion Disposing

        #region Read/Write

        /// <summary>Reads stream data into a FileChunks list.</summary>
        /// <param name="inStream">The input stream.</param>
        public bool Read(Stream inStream)
        {
            if (inStream == null)
            {
                // A null stream is a caller error and throws; read failures instead return false.
                throw new BaseArgumentNullException("ChunkedFile.Read(): inStream must not be null!");
            }

            long basePosition = inStream.Position;

            // At least 13 bytes must remain past the current position. Example: at position 100, a
            // length of 112 returns false (100 + 12 >= 112), while a length of 113 proceeds.
            if ((basePosition + 12) >= inStream.Length)
            {
                return false;
            }

            try
            {
                Encoding ascii = Encoding.Default;
                // The reader is left undisposed because disposing it would also close inStream,
                // which belongs to the caller.
                BinaryReader br = new BinaryReader(inStream, ascii);

                if (Read(br) == false)
                {
                    inStream.Position = basePosition;
                    return false;
                }

                return true;
            }
            catch (Exception x)
            {
                // Exceptions from the reader setup or seeks are logged and turned into false, with
                // the position restored.
                Logging.Log(this, "Read(Stream)", x, LoggingType.ExceptionCaught);
                inStream.Position = basePosition;
                return false;
            }
        }
        
        /// <summary>Reads stream data into a FileChunks list.</summary>
        /// <param name="br">The input binary stream reader.</param>
        public virtual bool Read(BinaryReader br)
        {
            if ((br == null) || (br.BaseStream == null))
            {
                throw new BaseArgumentNullException("ChunkedFile.Read(): br must not be null!");
            }

            long basePosition = br.BaseStream.Position;

            // The same size check is repeated because this overload is public and can be called
            // directly.
            if ((basePosition + 12) >= br.BaseStream.Length)
            {
                return false;
            }

            // Chunks are parsed into a separate list so the current contents survive a failed
            // read.
            FileChunkList newChunks = new FileChunkList();

            try
            {
                // The loop ends at end of stream or right after the file-tail chunk; any bytes
                // after the tail stay unread.
                while (br.BaseStream.Position < br.BaseStream.Length)
                {
                    FileChunk newChunk = new FileChunk();

                    if (newChunk.Read(br) == false)
                    {
                        // On a bad chunk, everything parsed in this attempt is released and the
                        // stream is rewound to where the read began.
                        newChunk.Dispose();
                        DisposeChunks(newChunks);
                        br.BaseStream.Position = basePosition;
                        return false;
                    }

                    newChunks.Add(newChunk);

                    // The tail chunk is added before the break, so it stays in the list and is
                    // written back by Write.
                    if (newChunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_FILETAIL)
                    {
                        break;
                    }
                }

                // Old chunks are disposed only now that the new set has been parsed completely.
                DisposeChunks(this.readChunks);
                this.readChunks.Clear();

                for (int i = 0; i < newChunks.Count; i++)
                {
                    this.readChunks.Add(newChunks[i]);
                }

                return true;
            }
            catch (Exception x)
            {
                Logging.Log(this, "Read(BinaryReader)", x, LoggingType.ExceptionCaught);
                DisposeChunks(newChunks);
                br.BaseStream.Position = basePosition;
                return false;
            }
        }

        /// <summary>
        /// Disposes but does not remove the chunks; callers clear or drop the list afterwards.
        /// </summary>
        private static void DisposeChunks(FileChunkList chunks)
        {
            for (int i = 0; i < chunks.Count; i++)
            {
                chunks[i].Dispose();
            }
        }
        /// <summary>Reads a file into FileChunks list.</summary>
        /// <param name="fileName">The name of the input file.</param>
        public virtual bool Read(string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                // An empty name is rejected the same way as null.
                throw new BaseArgumentNullException("ChunkedFile.Read(): fileName must not be null!");
            }

            Stream inStream = null;

            try
            {
                if (File.Exists(fileName) == false)
                {
                    // A missing file returns false without logging.
                    return false;
                }

                // FileShare.Read lets others read the file at the same time but blocks writers
                // while it loads.
                inStream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);

                bool result = this.Read(inStream);

                inStream.Close();

                return result;
            }
            catch (Exception x)
            {
                Logging.Log(this, "Read(string)", x, LoggingType.ExceptionCaught);

                // inStream is still null here when the FileStream constructor itself threw.
                if (inStream != null)
                {
                    inStream.Close();
                }

                return false;
            }
        }

        /// <summary>Writes a list of scene chunks to file.</summary>
        /// <param name="inStream">The output stream.</param>
        public bool Write(Stream inStream)
        {
            if (inStream == null)
            {
                throw new BaseArgumentNullException("ChunkedFile.Write(): inStream must not be null!");
            }

            long basePosition = inStream.Position;

            try
            {
                Encoding ascii = Encoding.Default;
                // The writer is not disposed, so the caller's stream stays open.
                BinaryWriter bw = new BinaryWriter(inStream, ascii);

                if (Write(bw) == false)
                {
                    inStream.Position = basePosition;
                    return false;
                }

                return true;
            }
            catch (Exception x)
            {
                Logging.Log(this, "Write(Stream)", x, LoggingType.ExceptionCaught);
                inStream.Position = basePosition;
                return false;
            }
        }

        /// <summary>Writes a list of scene chunks to file.</summary>
        /// <param name="bw">The binary writer to use.</param>
        public virtual bool Write(BinaryWriter bw)
        {
            if ((bw == null) || (bw.BaseStream == null))
            {
                throw new BaseArgumentNullException("ChunkedFile.Write(): bw must not be null!");
            }

            long basePosition = bw.BaseStream.Position;

            try
            {
                foreach (FileChunk chunk in this.readChunks)
                {
                    if (chunk.Write(bw) == false)
                    {
                        // Only the position is restored; bytes already written after basePosition
                        // remain in the stream.
                        bw.BaseStream.Position = basePosition;
                        return false;
                    }
                }

                return true;
            }
            catch (Exception x)
            {
                Logging.Log(this, "Write(BinaryWriter)", x, LoggingType.ExceptionCaught);
                bw.BaseStream.Position = basePosition;
                return false;
            }
        }

        /// <summary>Writes a list of scene chunks to file.</summary>
        /// <param name="fileName">The name of the output file. If the name is empty or null, an
        /// exception is thrown.</param>
        public virtual bool Write(string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                throw new BaseArgumentNullException("ChunkedFile.Write(): fileName must not be null!");
            }

            Stream outStream = null;

            try
            {
                // FileMode.Create truncates an existing file, so a failed write would leave a
                // partial file; the delete below removes it.
                outStream = new FileStream(fileName, FileMode.Create);

                bool result = this.Write(outStream);

                // The file is closed before File.Delete so the open handle does not block the
                // deletion.
                outStream.Close();

                if (result == false)
                {
                    File.Delete(fileName);
                }

                return result;
            }
            catch (Exception x)
            {
                Logging.Log(this, "Write(string)", x, LoggingType.ExceptionCaught);

                if (outStream != null)
                {
                    outStream.Close();

                    // The file is deleted only if it was opened; if the FileStream constructor
                    // threw, an existing file is left untouched.
                    File.Delete(fileName);
                }

                return false;
            }
        }

        #endregion

        #region Locate

        /// <summary>Searches for the first chunk with specific ID.</summary>
        /// <param name="chunkID">The ID of the chunk to look for.</param>
        /// <returns>The first chunk with specific ID or null.</returns>
        public FileChunk LocateChunk(FourCC chunkID)
        {
            foreach (FileChunk itr in this.readChunks)
            {
                // This is a linear scan in list order that returns the first chunk whose ID
                // compares equal.
                if (itr.ChunkID == chunkID)
                {
                    return itr;
                }
            }

            return null;
        }

        /// <summary>Searches for chunks with specific ID.</summary>
        /// <param name="chunkID">The ID of the chunks to look for.</param>
        /// <returns>The chunks with specific ID, or an empty list.</returns>
        public IFileChunkList LocateChunks(FourCC chunkID)
        {
            // The new list holds the same chunk instances, so disposing them also affects this
            // file's chunks.
            FileChunkList list = new FileChunkList();

            foreach (FileChunk itr in this.readChunks)
            {
                if (itr.ChunkID == chunkID)
                {
                    list.Add(itr);
                }
            }

            return list;
        }

        #endregion

        #region Fields

        private bool disposed = false;
        /// <summary>
        /// Read refills this list in place, and Dispose sets it to null.
        /// </summary>
        private FileChunkList readChunks = new FileChunkList();

        #endregion Fields
    }
}
