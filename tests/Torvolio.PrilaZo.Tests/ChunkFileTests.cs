/*
 * Round-trip tests for the chunked file format. WriteFile builds an in-memory file with a header
 * and two chunks, and the other tests read those bytes back, damage them or reuse them as a
 * foreign file. The tests also check the preview data stored in a path file and the CRC-32 routine
 * against its standard check value.
 */
using System.IO;
using System.Text;
using Torvolio.PrilaZo.IO;
using Xunit;

namespace Torvolio.PrilaZo.Tests
{
    public class ChunkFileTests
    {
        /// <summary>
        /// Builds the byte image shared by the tests: a header chunk with version 2.7, an Info
        /// chunk holding "first", and a chunk with id "Test" holding five bytes.
        /// </summary>
        private static byte[] WriteFile(bool compressed)
        {
            TorvolioFile file = new TorvolioFile();
            file.Compressed = compressed;
            file.Header.Signature = TorvolioChunkIDs.CYG_CHUNK_ID_FILEHEAD;
            file.Header.VersionHigh = 2;
            file.Header.VersionLow = 7;
            file.Chunks.Add(new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_INFO, Encoding.ASCII.GetBytes("first")));
            file.Chunks.Add(new FileChunk(new FourCC("Test"), new byte[] { 1, 2, 3, 4, 5 }));

            MemoryStream stream = new MemoryStream();
            // Write reports success as a bool, which is asserted before the stream's bytes are
            // returned.
            Assert.True(file.Write(new BinaryWriter(stream)));
            return stream.ToArray();
        }

        /// <summary>
        /// Runs once with compression and once without, so both ways of storing the chunks are read
        /// back.
        /// </summary>
        [Theory]
        [InlineData(true)]
        [InlineData(false)]
        public void WrittenFileReadsBackWithItsHeaderAndChunks(bool compressed)
        {
            TorvolioFile read = new TorvolioFile();
            Assert.True(read.Read(new MemoryStream(WriteFile(compressed))));

            Assert.Equal(TorvolioChunkIDs.CYG_CHUNK_ID_FILEHEAD, read.Header.Signature);
            Assert.Equal(7, read.Header.VersionLow);
            Assert.Equal(2, read.Chunks.Count);
            // The first chunk keeps its position and its id reads back as the text "Info".
            Assert.Equal("Info", read.Chunks[0].ChunkID.ToString());
            Assert.Equal("first", Encoding.ASCII.GetString(read.Chunks[0].ChunkData));
            // LocateChunk finds the chunk by its id rather than by its index.
            Assert.Equal(new byte[] { 1, 2, 3, 4, 5 }, read.LocateChunk(new FourCC("Test")).ChunkData);
        }

        [Fact]
        public void ChunkWithDamagedDataIsRefused()
        {
            // The uncompressed form is used so that the fixed byte offsets below point into raw
            // chunk data.
            byte[] data = WriteFile(false);
            // The header chunk takes 18 bytes, the next chunk's id and length 8: this is its data.
            data[18 + 8] ^= 0xff;

            // Flipping every bit of that byte makes Read on a plain ChunkedFile return false
            // instead of accepting the data.
            Assert.False(new ChunkedFile().Read(new MemoryStream(data)));
        }

        [Fact]
        public void FolderNameAndImageReadBackFromThePathFileOnly()
        {
            // A random name in the temp folder with the ".path" extension avoids clashes between
            // runs.
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".path");
            try
            {
                // The using block disposes the PathFile before the same file is opened again for
                // reading.
                using (PathFile pathFile = new PathFile("Chairs", new System.Drawing.Bitmap(3, 2)))
                    Assert.True(pathFile.Write(file));
                using (PreviewInfo info = PathFile.CreatePreviewInfo(file))
                {
                    Assert.Equal("Chairs", info.Name);
                    Assert.Equal(3, info.Image.Width);
                }

                // Overwriting the file with an ordinary chunk file with no folder entry makes
                // CreatePreviewInfo return null.
                File.WriteAllBytes(file, WriteFile(false));
                Assert.Null(PathFile.CreatePreviewInfo(file));
            }
            finally
            {
                // Runs in finally so the temp file is removed even when an assertion fails.
                File.Delete(file);
            }
        }

        [Fact]
        public void Crc32OfTheCheckStringIsTheStandardValue()
        {
            byte[] check = Encoding.ASCII.GetBytes("123456789");
            // 0xCBF43926 is the well-known CRC-32 result for the ASCII digits "123456789".
            Assert.Equal(0xCBF43926u, Crc32.Encode(check, (uint)check.Length));
        }
    }
}
