using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace DoorDialogs
{
    /// <summary>
    /// An entry of an ACP file
    /// </summary>
    internal class AcpChunk : IDisposable, System.ICloneable
    {
        /// <summary>
        /// NoChecksum means the checksum is not known yet. CheckSum computes the CRC32 whenever it
        /// finds this value, so a real CRC equal to it is recomputed on every access.
        /// </summary>
        internal const uint NoChecksum = 0xffffffff;
        private uint id;

        /// <summary>
        /// Null for containers and for entries of length zero. The constructors and the ChunkData
        /// setter always copy, so this never holds an array that a caller passed in.
        /// </summary>
        private byte[] data;
        private uint checkSum;

        /// <summary>
        /// Absolute stream position of the entry's data, or of a container's count. It stays zero
        /// for chunks built in memory.
        /// </summary>
        private uint fileOffset;

        /// <summary>
        /// Reader is not <b>null</b> if file part is open
        /// </summary>
        private BinaryReader reader;

        /// <summary>
        /// Sub chunks
        /// </summary>
        /// <remarks>
        /// Only if chunkID is a container
        /// </remarks>
        private List<AcpChunk> children;

        /// <summary>
        /// Disposed
        /// </summary>
        private bool disposed;

        /// <summary>
        /// Initializes a new instance of the <b>AcpChunk</b> class.
        /// </summary>
        public AcpChunk()
        {
            this.id = 0;
            this.data = null;
            this.checkSum = NoChecksum;
            this.reader = null;
            this.fileOffset = 0;
            this.children = null;
        }

        /// <summary>
        /// Initializes a new instance of the <b>AcpChunk</b> class.
        /// </summary>
        /// <param name="chunkID">Chunk id</param>
        public AcpChunk(uint chunkID)
        {
            this.data = null;
            this.checkSum = NoChecksum;
            this.reader = null;
            this.fileOffset = 0;
            this.children = null;
            this.id = chunkID;
        }

        /// <summary>
        /// Initializes a new instance of the <b>AcpChunk</b> class.
        /// </summary>
        public AcpChunk(uint chunkID, uint chunkLength)
        {
            this.data = null;
            this.checkSum = NoChecksum;
            this.reader = null;
            this.fileOffset = 0;
            this.children = null;
            this.id = chunkID;
            // A length of zero leaves data null, the same state a read of an empty entry produces.
            if (chunkLength > 0)
            {
                this.data = new byte[chunkLength];
            }
        }

        /// <summary>
        /// Initializes a new instance of the <b>AcpChunk</b> class.
        /// </summary>
        /// <param name="chunkID">Chunk id</param>
        /// <param name="chunkData">Chunk data</param>
        public AcpChunk(uint chunkID, byte[] chunkData)
        {
            if (chunkData == null)
            {
                throw new BaseArgumentNullException("AcpChunk(): chunkData must not be null!");
            }
            this.checkSum = NoChecksum;
            this.reader = null;
            this.fileOffset = 0;
            this.children = null;
            this.id = chunkID;
            // The bytes are copied, so later changes to chunkData do not reach this chunk.
            this.data = new byte[chunkData.Length];
            chunkData.CopyTo(this.data, 0);
        }

        #region IDisposable Members

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        //Dispose() calls this method.
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                if (disposing)
                {
                    if (this.reader != null)
                    {
                        this.reader.Close();
                    }
                    this.reader = null;
                    if (this.children != null)
                    {
                        for (int i = 0; i < this.children.Count; i++)
                        {
                            //avoid finalizing the same object several times.
                            AcpChunk chunk = this.children[i];
                            this.children[i] = null;
                            chunk.Dispose();
                        }
                        this.children.Clear();
                        this.children = null;
                    }
                    this.data = null;
                    this.id = 0;
                    this.checkSum = NoChecksum;
                }
            }
            // Set in both paths, so a repeated Dispose does nothing.
            this.disposed = true;
        }

        #endregion

        #region ICloneable Members

        public virtual object Clone()
        {
            // Only the id and data are carried over: sub chunks, file offset and the stored
            // checksum are not. A chunk whose data is null makes this constructor throw.
            return new AcpChunk(this.id, this.data);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the chunk id
        /// </summary>
        public uint ChunkID
        {
            get { return this.id; }
            set { this.id = value; }
        }

        /// <summary>
        /// Gets or sets the chunk data
        /// </summary>
        public byte[] ChunkData
        {
            get
            {
                // The caller gets the internal array and may change it in place, so the cached
                // checksum is dropped and recomputed on the next CheckSum access.
                this.checkSum = NoChecksum;
                return this.data;
            }
            set
            {
                // Assigning the same array is a no-op and keeps the current checksum.
                if (this.data == value)
                {
                    return;
                }
                // An open reader wraps the current array, which must not change under it.
                if (this.reader != null)
                {
                    throw new BaseInvalidOperationException("AcpChunk.ChunkData: This chunk is currently locked!");
                }
                if (value == null)
                {
                    this.data = null;
                }
                else if (this.data != null && this.data.Length == value.Length)
                {
                    // Same length: the existing array is overwritten, so anyone still holding it
                    // from the getter sees the new bytes.
                    value.CopyTo(this.data, 0);
                }
                else
                {
                    this.data = new byte[value.Length];
                    value.CopyTo(this.data, 0);
                }
                this.checkSum = NoChecksum;
            }
        }

        /// <summary>
        /// Gets an offset into the file stream, where this part is placed.
        /// </summary>
        public uint FileOffset
        {
            get { return this.fileOffset; }
        }

        /// <summary>
        /// Gets the sub chunks.
        /// </summary>
        public List<AcpChunk> SubChunks
        {
            get { return this.children; }
        }

        /// <summary>
        /// Gets the check sum of the data
        /// </summary>
        public uint CheckSum
        {
            get
            {
                if (this.checkSum == NoChecksum)
                {
                    this.ComputeCheckSum();
                }
                return this.checkSum;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Reads the content from the specified <see cref="T:BinaryReader"/>
        /// </summary>
        /// <param name="br">Reader to read from</param>
        /// <returns>
        /// 	<c>true</c>, if the content was read successfully. Otherwise <c>false</c>.
        /// </returns>
        /// <remarks>The current position will be changed</remarks>
        public bool Read(BinaryReader br)
        {
            if (br == null || br.BaseStream == null)
            {
                throw new BaseArgumentNullException("AcpChunk.Read(): br must not be null!");
            }
            if (this.reader != null)
            {
                throw new BaseInvalidOperationException("AcpChunk.Read(): This chunk is currently locked!");
            }
            long startPos = br.BaseStream.Position;
            if (startPos + 12 > br.BaseStream.Length)
            {
                return false;
            }
            try
            {
                // Entries are read into a scratch chunk. This instance changes only once the whole
                // tree has been read, so on failure it keeps its old content and the stream is
                // back at startPos.
                AcpChunk entry = new AcpChunk();
                // Each container offset may be visited once. A file whose containers point back at
                // each other fails instead of looping forever.
                HashSet<uint> containerOffsets = new HashSet<uint>();
                // Containers still waiting for their sub chunks, with their count. A stack
                // replaces recursion, so deep nesting cannot exhaust the call stack.
                Stack<KeyValuePair<AcpChunk, int>> pending = new Stack<KeyValuePair<AcpChunk, int>>();
                if (!entry.ReadEntry(br, containerOffsets, pending))
                {
                    br.BaseStream.Position = startPos;
                    return false;
                }
                // After the top-level header, not after its data. This is where the caller's next
                // read must start.
                long rewindPos = br.BaseStream.Position;
                while (pending.Count > 0)
                {
                    KeyValuePair<AcpChunk, int> container = pending.Pop();
                    // Sub-chunk headers follow the container's 4-byte count.
                    br.BaseStream.Position = (long)container.Key.fileOffset + 4;
                    for (int index = 0; index < container.Value; index++)
                    {
                        AcpChunk subChunk = new AcpChunk();
                        if (!subChunk.ReadEntry(br, containerOffsets, pending))
                        {
                            br.BaseStream.Position = startPos;
                            return false;
                        }
                        // Containers are finished in last-in order, but each one's children are
                        // appended in file order.
                        container.Key.children.Add(subChunk);
                    }
                }

                this.id = entry.id;
                this.data = entry.data;
                this.checkSum = entry.checkSum;
                this.fileOffset = entry.fileOffset;
                this.children = entry.children;
                // Data lives at absolute offsets, so reading jumped around the stream. Return to
                // just past the top-level header.
                br.BaseStream.Position = rewindPos;
                return true;
            }
            catch (Exception excp)
            {
                Logging.Log(this, "Read(BinaryReader)", excp, LoggingType.Bad);
                // A truncated or malformed file ends here. It is logged, and the stream and this
                // chunk are left as before the call.
                br.BaseStream.Position = startPos;
                return false;
            }
        }

        /// <summary>
        /// Reads a single entry header and its data; sub chunks of a container are queued in <paramref name="pending"/>.
        /// </summary>
        private bool ReadEntry(BinaryReader br, HashSet<uint> containerOffsets, Stack<KeyValuePair<AcpChunk, int>> pending)
        {
            Stream stream = br.BaseStream;
            if (stream.Position + 16 > stream.Length)
            {
                return false;
            }
            // Header layout is four little-endian uint32 values: id, absolute offset, length,
            // checksum (16 bytes).
            uint chunkID = br.ReadUInt32();
            uint chunkOffset = br.ReadUInt32();
            uint chunkLength = br.ReadUInt32();
            uint chunkCheckSum = br.ReadUInt32();
            // Position just past this header, restored at the end so the next sibling header is
            // read next.
            long rewindPos = stream.Position;

            List<AcpChunk> subChunks = null;
            byte[] chunkData = null;
            int chunkCount = 0;
            if (IsContainer(chunkID))
            {
                // The count itself must fit in the stream, and this offset must not have been seen
                // before.
                if ((long)chunkOffset + 4 > stream.Length || !containerOffsets.Add(chunkOffset))
                {
                    return false;
                }
                stream.Position = chunkOffset;
                chunkCount = br.ReadInt32();
                // Each sub chunk needs at least a 16-byte header. With 100 bytes left after the
                // count, at most 6 entries are accepted.
                if (chunkCount < 0 || chunkCount > (stream.Length - stream.Position) / 16)
                {
                    return false;
                }
                subChunks = new List<AcpChunk>(chunkCount);
            }
            else if (chunkLength > 0)
            {
                if ((long)chunkOffset + chunkLength > stream.Length)
                {
                    return false;
                }
                stream.Position = chunkOffset;
                // The stored checksum is kept as read and is not verified against these bytes.
                chunkData = br.ReadBytes((int)chunkLength);
            }

            // Fields are set only after every check passed. On failure the stream position is left
            // wherever reading stopped, and Read restores it.
            this.id = chunkID;
            this.data = chunkData;
            this.checkSum = chunkCheckSum;
            this.fileOffset = chunkOffset;
            this.children = subChunks;
            if (subChunks != null)
            {
                pending.Push(new KeyValuePair<AcpChunk, int>(this, chunkCount));
            }
            stream.Position = rewindPos;
            return true;
        }

        /// <summary>
        /// Opens this part for reading
        /// </summary>
        /// <param name="enc">The encoding</param>
        public BinaryReader OpenRead(Encoding enc)
        {
            if (this.reader != null)
            {
                throw new BaseInvalidOperationException("AcpChunk.OpenRead(): This chunk is already open!");
            }
            Stream stream = OpenStream(false);
            // The reader owns the memory stream. Close or Dispose must run before ChunkData can be
            // set or Read called again.
            this.reader = new BinaryReader(stream, enc);
            return this.reader;
        }

        /// <summary>
        /// Opens this part for reading
        /// </summary>
        public BinaryReader OpenRead()
        {
            // On .NET Framework, Encoding.Default is the system ANSI code page, so text decoded
            // here depends on the machine's settings.
            return this.OpenRead(Encoding.Default);
        }

        /// <summary>
        /// Closes the file part
        /// </summary>
        public void Close()
        {
            if (this.reader == null)
            {
                return;
            }
            this.reader.Close();
            this.reader = null;
        }

        /// <summary>
        /// Opens a stream on the chunk data
        /// </summary>
        /// <param name="forWriting">if set to <c>true</c> the stream will be prepared for writing.</param>
        private Stream OpenStream(bool forWriting)
        {
            if (this.reader != null)
            {
                throw new BaseInvalidOperationException("AcpChunk.Open(): This chunk is already open!");
            }
            Stream stream;
            if (this.data != null)
            {
                // Read-only and not publicly visible when forWriting is false. A null data array
                // yields an empty stream.
                stream = new MemoryStream(this.data, 0, this.data.Length, forWriting, forWriting);
            }
            else
            {
                stream = new MemoryStream();
            }
            return stream;
        }

        /// <summary>
        /// Computes the CRC32 checksum.
        /// </summary>
        private void ComputeCheckSum()
        {
            // A null data array is hashed with length zero.
            this.checkSum = Crc32.Encode(this.data, (uint)((this.data != null) ? this.data.Length : 0));
        }

        /// <summary>
        /// Checks whether the acp chunk is a container (only for ACP files!).
        /// </summary>
        /// <param name="chunkID">Chunk id to check</param>
        /// <returns>
        /// 	<c>true</c>, if it is a container. Otherwise <c>false</c>.
        /// </returns>
        private static bool IsContainer(uint chunkID)
        {
            // A container's length field is ignored. Its offset points at an int32 count followed
            // by that many 16-byte headers. Any id not listed here is read as plain data.
            switch (chunkID)
            {
                case 262144:
                case 262160:
                case 262176:
                case 262192:
                case 262208:
                case 262224:
                case 262240:
                case 262256:
                case 262272:
                case 262288:
                    return true;
            }
            return false;
        }
        #endregion

    }
}
