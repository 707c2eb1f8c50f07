namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.IO;
    using System.Text;

    /// <summary>
    /// One chunk of a chunked file. In a file a chunk stands as its <see cref="FourCC"/> id
    /// (4 bytes), the length of its data (4 bytes), the data, and the CRC32 of the data
    /// (4 bytes). <see cref="OpenRead"/> and <see cref="OpenWrite"/> give a reader or writer over
    /// the data; <see cref="Close"/> ends it (a write replaces the data with what was written).
    /// </summary>
    [Serializable]
    public class FileChunk : IDisposable, ICloneable
    {
        /// <summary>Creates an empty chunk (id 0, no data), as filled by <see cref="Read"/>.</summary>
        public FileChunk()
            : this(new FourCC(), new byte[0])
        {
        }

        /// <summary>Creates a chunk with no data.</summary>
        public FileChunk(FourCC chunkID)
            : this(chunkID, new byte[0])
        {
        }

        /// <summary>Creates a chunk holding the data passed.</summary>
        public FileChunk(FourCC chunkID, byte[] chunkData)
        {
            this.chunkID = new FourCC(chunkID.CodeValue);
            this.chunkData = chunkData ?? new byte[0];
        }

        /// <summary>Gets or sets the id of the chunk.</summary>
        public FourCC ChunkID
        {
            get { return this.chunkID; }
            set { this.chunkID = value; }
        }

        /// <summary>Gets or sets the data of the chunk.</summary>
        public byte[] ChunkData
        {
            get { return this.chunkData; }
            set { this.chunkData = value ?? new byte[0]; }
        }

        /// <summary>Opens a reader at the start of the chunk data.</summary>
        public BinaryReader OpenRead()
        {
            if (this.stream != null)
            {
                throw new BaseInvalidOperationException("FileChunk.OpenRead(): This chunk is already open!");
            }

            this.stream = new MemoryStream(this.chunkData, false);
            this.reader = new BinaryReader(this.stream, Encoding.Default);
            return this.reader;
        }

        /// <summary>Opens a writer on an empty data block; <see cref="Close"/> stores what was written.</summary>
        public BinaryWriter OpenWrite()
        {
            if (this.stream != null)
            {
                throw new BaseInvalidOperationException("FileChunk.OpenWrite(): This chunk is already open!");
            }

            this.stream = new MemoryStream();
            this.writer = new BinaryWriter(this.stream, Encoding.Default);
            return this.writer;
        }

        /// <summary>Closes an open reader or writer; the data written since <see cref="OpenWrite"/> becomes the chunk data.</summary>
        public void Close()
        {
            if (this.writer != null)
            {
                this.writer.Flush();
                this.chunkData = this.stream.ToArray();
            }

            if (this.stream != null)
            {
                this.stream.Close();
            }

            this.stream = null;
            this.reader = null;
            this.writer = null;
        }

        /// <summary>Reads the chunk from its place in a file.</summary>
        /// <returns>False if the stream ends early or the checksum does not match.</returns>
        public bool Read(BinaryReader br)
        {
            if ((br.BaseStream.Length - br.BaseStream.Position) < 12)
            {
                return false;
            }

            FourCC id = new FourCC();
            id.Read(br);
            uint length = br.ReadUInt32();

            if ((br.BaseStream.Length - br.BaseStream.Position) < ((long)length + 4))
            {
                return false;
            }

            byte[] data = br.ReadBytes((int)length);
            uint crc = br.ReadUInt32();

            if (crc != Crc32.Encode(data, (uint)data.Length))
            {
                return false;
            }

            this.chunkID = id;
            this.chunkData = data;
            return true;
        }

        /// <summary>Writes the chunk as it stands in a file.</summary>
        public bool Write(BinaryWriter bw)
        {
            this.chunkID.Write(bw);
            bw.Write((uint)this.chunkData.Length);
            bw.Write(this.chunkData);
            bw.Write(Crc32.Encode(this.chunkData, (uint)this.chunkData.Length));
            return true;
        }

        /// <summary>Returns a copy with its own id and data.</summary>
        public object Clone()
        {
            return new FileChunk(this.chunkID, (byte[])this.chunkData.Clone());
        }

        public void Dispose()
        {
            this.Close();
        }

        private FourCC chunkID;
        private byte[] chunkData;
        [NonSerialized]
        private MemoryStream stream;
        [NonSerialized]
        private BinaryReader reader;
        [NonSerialized]
        private BinaryWriter writer;
    }
}
