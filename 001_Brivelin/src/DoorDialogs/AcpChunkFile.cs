/*
 * Reads a chunked binary project file: the header, a counted list of chunks, and the preview name
 * and images. It also supplies static helpers that chunk parsers use to decode values, colours,
 * fonts, polylines and transforms, and to skip or resynchronise over records. Reading goes from
 * file name to stream to BinaryReader, then `ReadHeader`, then one `AcpChunk.Read` per counted
 * chunk. Every read overload returns false rather than throwing on bad content, and the
 * BinaryReader overload puts the stream back at its start position. The read chunks stay owned by
 * the instance until `Dispose`, which disposes each of them.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Text;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Model;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using AcpImport.Elements;
namespace DoorDialogs {
  /// <summary>
  /// Holds the parsed header and the chunks read from one file, and owns those chunks: `Dispose`
  /// disposes each one.
  /// </summary>
  internal class AcpChunkFile : IDisposable {
    /// <summary>
    /// Header fields in the exact order `ReadHeader` reads them: 16 signature bytes, two 16-bit
    /// version parts, four 32-bit values and 64 reserved bytes, 100 bytes in all.
    /// </summary>
    internal struct ACP_HEADER {
      internal byte[] Id;
      internal ushort versionMinor;
      internal ushort versionMajor;
      internal uint fileLen;
      internal uint loadSteps;
      internal uint cntChunks;
      internal uint checksumChunks;
      internal byte[] reserve;
    }
    /// <summary>
    /// Chunk IDs and bit masks that readers compare against. Several values appear twice under an
    /// `Alias` name with the same value, so either name matches the same ID or bit.
    /// </summary>
    internal const uint Flag10 = 0x00000010;
    internal const uint Flag0 = 0x00000000;
    internal const uint Flag10000 = 0x00010000;
    internal const uint Flag10800 = 0x00010800;
    internal const uint Flag11000 = 0x00011000;
    internal const uint Flag20000 = 0x00020000;
    internal const uint Flag30000 = 0x00030000;
    internal const uint Flag40000 = 0x00040000;
    internal const uint Flag50000 = 0x00050000;
    internal const uint Flag60000 = 0x00060000;
    internal const uint Flag80000 = 0x00080000;
    internal const uint Flag90000 = 0x00090000;
    internal const uint FlagA0000 = 0x000A0000;
    internal const uint FlagB0000 = 0x000B0000;
    internal const uint FlagC0000 = 0x000C0000;
    internal const uint Flag100000 = 0x00100000;
    internal const uint Flag110000 = 0x00110000;
    internal const uint Flag120000 = 0x00120000;
    internal const uint Flag130000 = 0x00130000;
    internal const uint Flag140000 = 0x00140000;
    internal const uint Flag150000 = 0x00150000;
    internal const uint Flag160000 = 0x00160000;
    internal const uint Flag170000 = 0x00170000;
    internal const uint Flag180000 = 0x00180000;
    internal const uint Flag190000 = 0x00190000;
    internal const uint Flag1A0000 = 0x001A0000;
    internal const uint Flag1B0000 = 0x001B0000;
    internal const uint Flag1C0000 = 0x001C0000;
    internal const uint Flag1D0000 = 0x001D0000;
    internal const uint Flag1E0000 = 0x001E0000;
    internal const uint Flag1F0000 = 0x001F0000;
    internal const uint Flag200000 = 0x00200000;
    internal const uint Flag210000 = 0x00210000;
    internal const uint Flag220000 = 0x00220000;
    internal const uint Flag230000 = 0x00230000;
    internal const uint Flag240000 = 0x00240000;
    internal const uint Flag250000 = 0x00250000;
    internal const uint Flag260000 = 0x00260000;
    internal const uint Flag270000 = 0x00270000;
    internal const uint Flag280000 = 0x00280000;
    internal const uint Flag290000 = 0x00290000;
    internal const uint Flag2A0000 = 0x002A0000;
    internal const uint Flag2B0000 = 0x002B0000;
    internal const uint Flag2C0000 = 0x002C0000;
    internal const uint Flag2D0000 = 0x002D0000;
    internal const uint Flag2E0000 = 0x002E0000;
    internal const uint Flag2F0000 = 0x002F0000;
    internal const uint Flag300000 = 0x00300000;
    internal const uint Flag310000 = 0x00310000;
    internal const uint Flag320000 = 0x00320000;
    internal const uint Flag330000 = 0x00330000;
    internal const uint Flag340000 = 0x00340000;
    internal const uint Flag35FFFE = 0x0035FFFE;
    internal const uint Flag370000 = 0x00370000;
    internal const uint Flag380000 = 0x00380000;
    internal const uint Flag390001 = 0x00390001;
    internal const uint Flag39FFF6 = 0x0039FFF6;
    internal const uint Flag3B0000 = 0x003B0000;
    internal const uint Flag3C0000 = 0x003C0000;
    internal const uint Flag3D0000 = 0x003D0000;
    internal const uint Flag3E0000 = 0x003E0000;
    internal const uint Flag3EFFF5 = 0x003EFFF5;
    internal const uint Flag400000 = 0x00400000;
    /// <summary>
    /// Built by OR-ing higher bits onto Flag400000; for example, 0x00400000 | 0x00100000 gives
    /// 0x00500000.
    /// </summary>
    internal const uint Flag500000 = (Flag400000 | 0x00100000);
    internal const uint Flag600000 = (Flag400000 | 0x00200000);
    internal const uint Flag700000 = (Flag400000 | 0x00300000);
    internal const uint Flag7F0000 = 0x007F0000;
    internal const uint Flag800000 = 0x00800000;
    internal const uint Flag810000 = 0x00810000;
    internal const uint Flag820000 = 0x00820000;
    internal const uint Flag10000000 = 0x10000000;
    internal const uint Flag2FFFFFFF = 0x2FFFFFFF;
    internal const uint Flag10000Alias = 0x00010000;
    internal const uint Flag20000Alias = 0x00020000;
    internal const uint Flag30000Alias = 0x00030000;
    internal const uint Flag40000Alias = 0x00040000;
    internal const uint Flag50000Alias = 0x00050000;
    internal const uint Flag60000Alias = 0x00060000;
    internal const uint Flag70000 = 0x00070000;
    internal const uint Flag80000Alias = 0x00080000;
    internal const uint Flag90000Alias = 0x00090000;
    /// <summary>
    /// These four are consecutive IDs directly after Flag90000Alias, from 0x00090001 to 0x00090004.
    /// </summary>
    internal const uint Flag90001 = (Flag90000Alias + 1);
    internal const uint Flag90002 = (Flag90000Alias + 2);
    internal const uint Flag90003 = (Flag90000Alias + 3);
    internal const uint Flag90004 = (Flag90000Alias + 4);
    internal const uint FlagA0000Alias = 0x000A0000;
    internal const uint FlagB0000Alias = 0x000B0000;
    internal const uint FlagC0000Alias = 0x000C0000;
    internal const uint FlagD0000 = 0x000D0000;
    internal const uint FlagE0000 = 0x000E0000;
    internal const uint FlagF0000 = 0x000F0000;
    internal const uint Flag1000 = 0x1000;
    internal const uint Flag2000 = 0x2000;
    internal const uint Flag1 = 1u;
    internal const uint Flag1Alias = 1u;
    internal const uint Flag2 = 2u;
    internal const uint Flag4 = 4u;
    internal const uint Flag8 = 8u;
    internal const uint Flag10Alias = 16u;
    internal const uint Flag20 = 32u;
    internal const uint Flag40 = 64u;
    internal const uint Flag80 = 128u;
    internal const uint Flag100 = 256u;
    internal const uint Flag200 = 512u;
    internal const uint Flag400 = 1024u;
    internal const uint Flag800 = 2048u;
    internal const uint Flag1000Alias = 4096u;
    internal const uint Flag2000Alias = 8192u;
    protected ACP_HEADER header;
    private List<AcpChunk> chunks = new List<AcpChunk>();
    private bool disposed = false;
    /// <summary>
    /// Allowed record sizes per chunk ID, used to check a size field and to resynchronise when it
    /// does not match. The static initializer builds the table once for all instances.
    /// </summary>
    internal static SortedDictionary<uint, List<int>> RecordSizes = CreateRecordSizes();
    /// <summary>
    /// Key 1 allows only 20 bytes, Flag160000 allows 20 or 24, Flag120000 allows 96, 124, 128 or
    /// 160, and Flag140000 and Flag2E0000 share one list holding 12. An ID absent from the table
    /// has no valid size.
    /// </summary>
    static private SortedDictionary<uint, List<int>> CreateRecordSizes() {
      SortedDictionary<uint, List<int>>  recordSizes = new SortedDictionary<uint, List<int>>();
      List<int>  defaultSizes = new List<int>(1);
      defaultSizes.Add(20);
      recordSizes.Add(1,defaultSizes);
      List<int>  sizes160000 = new List<int>(2);
      sizes160000.Add(20); sizes160000.Add(24);
      recordSizes.Add(Flag160000,sizes160000);
      List<int>  sizes120000 = new List<int>(4);
      sizes120000.Add(96); sizes120000.Add(124); sizes120000.Add(128); sizes120000.Add(160);
      recordSizes.Add(Flag120000,sizes120000);
      List<int>  sizes12 = new List<int>(1);
      sizes12.Add(12);
      recordSizes.Add(Flag140000,sizes12);
      recordSizes.Add(AcpChunkFile.Flag2E0000,sizes12);
      return recordSizes;
    }
    /// <summary>
    /// Each slot is set to null before its chunk is disposed, so the list never holds a disposed
    /// chunk. Afterwards the list is dropped, and `Chunks` returns null.
    /// </summary>
    protected virtual void Dispose(bool disposing) {
      if (!disposed) {
        if (disposing) {
          for (int index=0; index<chunks.Count; index++) {
            AcpChunk chunk = chunks[index];
            chunks[index] = null;
            chunk.Dispose();
          }
          chunks.Clear();
          chunks = null;
        }
      }
      disposed = true;
    }
    public void Dispose() {
      Dispose(true);
    }
    public List<AcpChunk> Chunks {
      get {
        return chunks;
      }
    }
    /// <summary>
    /// Replaces any previously read chunks. On a bad signature, a failed chunk or any exception,
    /// the stream is moved back to where it started and false is returned, so the caller can retry
    /// from the same position.
    /// </summary>
    public virtual bool Read(BinaryReader br) {
      if (br == null || br.BaseStream == null)
        throw new BaseArgumentNullException("AcpChunkFile.Read(): br must not be null!");
      long startPos = br.BaseStream.Position;
      chunks.Clear();
      try {
        if (!ReadHeader(br,out header)) {
          br.BaseStream.Position = startPos;
          return false;
        }
        // Reads exactly `cntChunks` chunks. Running out of data before that count throws, and the
        // catch below turns the throw into a false result.
        for (int index=0; index<header.cntChunks; index++) {
          if (br.BaseStream.Position >= br.BaseStream.Length)
            throw new EndOfStreamException();
          AcpChunk chunk = new AcpChunk();
          if (!chunk.Read(br)) {
            br.BaseStream.Position = startPos;
            return false;
          }
          chunks.Add(chunk);
        }
        return true;
      }
      catch (Exception ex) {
        Logging.Log(this,"Read(BinaryReader)",ex);
        br.BaseStream.Position = startPos;
        return false;
      }
    }
    /// <summary>
    /// Closing the BinaryReader in `finally` also closes `inStream`, so the caller's stream is no
    /// longer usable after this call, whatever the result.
    /// </summary>
    public bool Read(Stream inStream) {
      if (inStream == null)
        throw new BaseArgumentNullException("AcpChunkFile.Read(): inStream must not be null!");
      // A stream with fewer than 100 bytes left cannot hold the header and is rejected without
      // reading.
      if (inStream.Position + 100 > inStream.Length)
        return false;
      BinaryReader reader = null;
      try {
        reader = new BinaryReader(inStream, Encoding.Default);
        if (!Read(reader))
          return false;
        return true;
      }
      catch (Exception ex) {
        Logging.Log(this,"Read(Stream)",ex);
        return false;
      }
      finally {
        if (reader != null)
          reader.Close();
      }
    }
    /// <summary>
    /// Returns false for a file that does not exist or cannot be opened. The stream is opened
    /// read-only with shared read access, so other readers can open the file at the same time.
    /// </summary>
    public virtual bool Read(string fileName) {
      if (fileName == null || fileName.Length == 0)
        throw new BaseArgumentNullException("AcpChunkFile.Read(): fileName must not be null!");
      Stream stream = null;
      try {
        if (!File.Exists(fileName))
          return false;
        stream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
        bool result = Read(stream);
        stream.Close();
        return result;
      }
      catch (Exception ex) {
        Logging.Log(this,"Read(string)",ex);
        if (stream != null)
          stream.Close();
        return false;
      }
    }
    /// <summary>
    /// Returns the first chunk with the given ID in file order, or null if none matches.
    /// </summary>
    public AcpChunk LocateChunk(uint chunkID) {
      foreach (AcpChunk chunk in chunks) {
        if (chunk.ChunkID == chunkID)
          return chunk;
      }
      return null;
    }
    /// <summary>
    /// Returns every chunk with the given ID in file order, or an empty list if none matches.
    /// </summary>
    public List<AcpChunk> LocateChunks(uint chunkID) {
      List<AcpChunk> result = new List<AcpChunk>();
      foreach (AcpChunk chunk in chunks) {
        if (chunk.ChunkID == chunkID)
          result.Add(chunk);
      }
      return result;
    }
    /// <summary>
    /// All 16 signature bytes are widened one by one to chars and compared with the expected text.
    /// On a mismatch, only those 16 bytes are consumed and every other field is zeroed or nulled,
    /// which satisfies the out parameter.
    /// </summary>
    public static bool ReadHeader(BinaryReader br, out ACP_HEADER header) {
      header.Id = br.ReadBytes(16);
      StringBuilder idText = new StringBuilder();
      for (int index=0; index<16; index++)
        idText.Append((char)header.Id[index]);
      if (String.Compare(idText.ToString(),"ArCon - Projekt") != 0) {
        header.versionMinor = 0;
        header.versionMajor = 0;
        header.fileLen = 0;
        header.loadSteps = 0;
        header.cntChunks = 0;
        header.checksumChunks = 0;
        header.reserve = null;
        return false;
      }
      header.versionMinor    = br.ReadUInt16();
      header.versionMajor    = br.ReadUInt16();
      header.fileLen         = br.ReadUInt32();
      header.loadSteps       = br.ReadUInt32();
      header.cntChunks       = br.ReadUInt32();
      header.checksumChunks  = br.ReadUInt32();
      header.reserve = br.ReadBytes(64);
      return true;
    }
    /// <summary>
    /// Reads a preview record: a 4-byte value and 12 further bytes are skipped, then three lengths
    /// follow (name, first image, second image) before the data they describe. Any failure,
    /// including a length larger than the data left, disposes the images made so far and returns
    /// null.
    /// </summary>
    public static ObjectPreviewInfo ReadPreviewInfo(BinaryReader br, string defaultName) {
      if (br == null || br.BaseStream == null || !br.BaseStream.CanRead)
        return null;
      string name = String.Empty;
      Bitmap image1 = null;
      Bitmap image2 = null;
      try {
        br.ReadInt32();
        br.BaseStream.Position += 12;
        uint nameLength               = br.ReadUInt32();
        uint imageSize1             = br.ReadUInt32();
        uint imageSize2              = br.ReadUInt32();
        EnsureAvailable(br,nameLength);
        // A name length of 0 or 1 is skipped without being decoded, and the default name is used
        // in its place.
        if (nameLength > 1)
          name = new String(br.ReadChars((int)nameLength));
        else
          br.BaseStream.Position += nameLength;
        if (imageSize1 > 0) {
          EnsureAvailable(br,imageSize1);
          // GDI+ keeps reading from the stream a Bitmap was created from, so this stream stays
          // open while `image1` is used. It is closed only once a converted copy replaces the
          // image.
          MemoryStream stream1 = new MemoryStream(br.ReadBytes((int)imageSize1), 0, (int)imageSize1, false, true);
          image1 = new Bitmap(stream1);
          // Only 8-bit indexed images are converted to 24-bit RGB. If conversion fails, the
          // original indexed image is kept.
          if (image1.PixelFormat == PixelFormat.Format8bppIndexed) {
            Bitmap converted1 = ConvertTo24bpp(image1);
            if (converted1 != null) {
              image1.Dispose();
              stream1.Close();
              image1 = converted1;
            }
          }
        }
        if (imageSize2 > 0) {
          EnsureAvailable(br,imageSize2);
          MemoryStream stream2 = new MemoryStream(br.ReadBytes((int)imageSize2), 0, (int)imageSize2, false, true);
          image2 = new Bitmap(stream2);
          if (image2.PixelFormat == PixelFormat.Format8bppIndexed) {
            Bitmap converted2 = ConvertTo24bpp(image2);
            if (converted2 != null) {
              image2.Dispose();
              stream2.Close();
              image2 = converted2;
            }
          }
        }
      }
      catch (Exception ex) {
        Logging.Log(null,"ReadPreviewInfo",ex);
        if (image1 != null)
          image1.Dispose();
        if (image2 != null)
          image2.Dispose();
        return null;
      }
      // An empty name, for example when the name length was 0 or 1, falls back to `defaultName`.
      if (String.IsNullOrEmpty(name))
        name = defaultName;
      return new ObjectPreviewInfo(name,image1,image2);
    }
    /// <summary>
    /// Returns a reader over the open file that the caller must close, or null if the file does not
    /// exist or cannot be opened.
    /// </summary>
    public static BinaryReader OpenRead(string fileName) {
      if (fileName == null || fileName.Length == 0)
        throw new BaseArgumentNullException("AcpChunkFile.OpenRead(string): fileName must be valid!");
      Stream stream = null;
      try{
        if (!File.Exists(fileName))
          return null;
        stream = new FileStream(fileName,FileMode.Open,FileAccess.Read,FileShare.Read);
        return new BinaryReader(stream,Encoding.Default);
      }
      catch (Exception ex) {
        Logging.Log(null,"AcpChunkFile.OpenRead(string)",ex);
        if (stream != null)
          stream.Close();
      }
      return null;
    }
    #region UtilityFunctions for reading chunkContent
    /// <summary>
    /// A boolean is stored as a 4-byte integer, and any nonzero value counts as true.
    /// </summary>
    internal static bool ReadBool(BinaryReader br) {
      int value = br.ReadInt32();
      return (value != 0);
    }
    /// <summary>
    /// Returns exactly `maxLen` characters, keeping any embedded or trailing NUL characters.
    /// </summary>
    internal static string ReadString(BinaryReader br, int maxLen) {
      return new String(br.ReadChars(maxLen));
    }
    /// <summary>
    /// Reads a fixed-width field of `maxLen` characters and cuts it at the first NUL. The whole
    /// field is consumed either way, so the next read starts after it.
    /// </summary>
    internal static string ReadFixedString(BinaryReader br, int maxLen) {
      String text = new String(br.ReadChars(maxLen));
      int terminator = text.IndexOf('\x0000');
      if (terminator >= 0)
        return text.Substring(0,terminator);
      else
        return text;
    }
    /// <summary>
    /// Each coordinate is a 4-byte float passed through `Util.Round`, so a vector uses 8 bytes.
    /// </summary>
    internal static Vector2 ReadVector2(BinaryReader br) {
      Vector2 vector = new Vector2();
      vector.x = Util.Round((float)br.ReadSingle());
      vector.y = Util.Round((float)br.ReadSingle());
      return vector;
    }
    internal static Vector3 ReadVector3(BinaryReader br) {
      Vector3 vector = new Vector3();
      vector.x = Util.Round((float)br.ReadSingle());
      vector.y = Util.Round((float)br.ReadSingle());
      vector.z = Util.Round((float)br.ReadSingle());
      return vector;
    }
    /// <summary>
    /// Each component is a float clamped to 0..1 and scaled to 0..255. For example, 1.3 clamps to 1
    /// and gives 255, and -0.2 gives 0. No alpha is read, so the colour is opaque.
    /// </summary>
    internal static Color ReadColorFloat(BinaryReader br) {
      float red, green, blue;
      red = Util.Min(Util.Max(0.0f, (float)br.ReadSingle()), 1.0f) * 255.0f;
      green = Util.Min(Util.Max(0.0f, (float)br.ReadSingle()), 1.0f) * 255.0f;
      blue = Util.Min(Util.Max(0.0f, (float)br.ReadSingle()), 1.0f) * 255.0f;
      return Color.FromArgb(
        Util.RoundToInt(Util.Round(red)),
        Util.RoundToInt(Util.Round(green)),
        Util.RoundToInt(Util.Round(blue)));
    }
    /// <summary>
    /// Four bytes in the order red, green, blue, transparency. Alpha is the inverse of the last
    /// byte, so transparency 0 gives alpha 255 (opaque), and 255 gives alpha 0.
    /// </summary>
    internal static Color ReadColor(BinaryReader br) {
      byte red, green, blue, transparency;
      red = br.ReadByte();
      green = br.ReadByte();
      blue = br.ReadByte();
      transparency = br.ReadByte();
      return Color.FromArgb(255-transparency,red,green,blue);
    }
    internal static TextData ReadText(BinaryReader br) {
      double rotation;
      return ReadTextAndRotation(br, out rotation);
    }
    /// <summary>
    /// Decodes a font record laid out like a GDI LOGFONT, followed by a 32-character face name, a
    /// 4-byte colour and an orientation code. Fields this code does not use are skipped byte by
    /// byte, so the stream stays aligned.
    /// </summary>
    internal static TextData ReadTextAndRotation(BinaryReader br, out double rotation) {
      TextData textData = new TextData();
      int height         = br.ReadInt32();
      br.BaseStream.Position += 4; // width
      br.BaseStream.Position += 4; // escapement
      br.BaseStream.Position += 4; // orientation
      int weight      = br.ReadInt32();
      byte italic     = br.ReadByte();
      byte underline  = br.ReadByte();
      byte strikeOut = br.ReadByte();
      br.BaseStream.Position += 1; // charSet
      br.BaseStream.Position += 1; // outPrecision
      br.BaseStream.Position += 1; // clipPrecision
      br.BaseStream.Position += 1; // quality
      br.BaseStream.Position += 1; // pitchAndFamily
      // The pixel height is taken as absolute and turned into points at 96 dpi, then divided by
      // 3.2. For example, height -16 gives 16/96×72 = 12 pt and a text height of 3.75.
      float pointSize = (Math.Abs(height)/96.0f)*72.0f;
      textData.Height = pointSize/3.2f;
      textData.Style = FontStyle.Regular;
      // Weights above 400 (normal weight in GDI terms) make the text bold, and any nonzero italic,
      // underline or strike-out byte adds that style.
      if (weight>400) textData.Style |= FontStyle.Bold;
      if (italic>0) textData.Style |= FontStyle.Italic;
      if (underline>0) textData.Style |= FontStyle.Underline;
      if (strikeOut>0) textData.Style |= FontStyle.Strikeout;
      string faceName = ReadFixedString(br,32);
      System.Drawing.Text.InstalledFontCollection fonts = new System.Drawing.Text.InstalledFontCollection();
      // The face name is used only if an installed font family matches it, ignoring case.
      // Otherwise `FamilyName` keeps whatever value TextData starts with.
      foreach (FontFamily family in fonts.Families) {
        string familyName = family.Name.Trim();
        if (String.Compare(familyName,faceName,true) == 0) {
          textData.FamilyName = familyName;
          break;
        }
      }
      textData.Color = ReadColor(br); // color
      int orientation = br.ReadInt32();
      rotation = 0.0;
      // Orientation codes 1, 2 and 3 become 90°, 180° and 270° in radians. Any other code leaves
      // the rotation at 0.
      if (orientation == Flag1Alias) // 90 degree
        rotation = (Math.PI / 2.0);
      else if (orientation == Flag2) // 180 degree
        rotation = (Math.PI);
      else if (orientation == 3) // 270 degree
        rotation = (Math.PI / 2.0 * 3.0);
      return textData;
    }
    /// <summary>
    /// The record starts with a size field and a second 4-byte value, then a colour, a pen style, a
    /// point count and the points. The pen data is copied into `outLinePens` only when one is
    /// passed.
    /// </summary>
    internal static Poly2 ReadPolyline(BinaryReader br, LineProperties outLinePens) {
      if (br == null || br.BaseStream == null || !br.BaseStream.CanRead)
        return null;
      long startPos = br.BaseStream.Position;
      int recordSize;
      recordSize = br.ReadInt32();
      br.ReadInt32();
      // If the size is not one listed for key 1 (only 20), the size field is searched for from one
      // byte past the start. After a match, the value that follows it is read, mirroring the
      // second read above, so the colour comes next.
      if (!IsValidRecordSize(recordSize,1)) {
        if (SearchValidRecordSize(br,startPos,1) != -1)
          br.ReadInt32();
        else
          return null;
      }
      Color lineColor    = ReadColor(br);
      int penStyle = br.ReadInt32();
      int pointCount   = br.ReadInt32();
      if (outLinePens != null) {
        outLinePens.LineColor = lineColor;
        outLinePens.PenStyle  = GetPenStyle(penStyle);
      }
      // Each point takes 8 bytes (two floats), so a count larger than the data left throws before
      // any point is read. A count of zero or less gives an empty polygon.
      if (pointCount > 0)
        EnsureAvailable(br,(long)pointCount * 8);
      Poly2 poly = new Poly2();
      // The polygon is always marked closed, whatever the record holds.
      poly.Closed = true;
      for (int index=0; index<pointCount; index++)
        poly.AddPoint(ReadVector2(br));
      return poly;
    }
    /// <summary>
    /// Reads 28 bytes: a scale vector, a rotation angle and a translation vector. They are composed
    /// in the order scale, rotation about Z by the negated angle, then translation.
    /// </summary>
    internal static Matrix4 ReadTransform(BinaryReader br) {
      Vector3 scale = ReadVector3(br);
      double angle = Util.Round((float)br.ReadSingle());
      Vector3 translation = ReadVector3(br);
      Matrix4 matrix = Matrix4.Scaling(scale.x,scale.y,scale.z);
      matrix.PostConcat(Matrix4.RotationZ(-angle));
      matrix.PostTranslate(translation);
      return matrix;
    }
    /// <summary>
    /// These helpers skip a fixed number of bytes by element size: 8 per point, 4 per float or int.
    /// They rely on SkipBytes, which leaves the position unchanged if fewer bytes remain than
    /// requested.
    /// </summary>
    internal static void SkipDoubles(BinaryReader br, int numberOfPoints) {
      SkipBytes(br,(numberOfPoints * 8)); // = numberOfPoints * sizeof(CVector2f)
    }
    internal static void SkipFloats(BinaryReader br, int numberOfPoints) {
      SkipBytes(br,(numberOfPoints * 4));
    }
    internal static void SkipInts(BinaryReader br, int numberOfPoints) {
      SkipBytes(br,(numberOfPoints * 4));
    }
    internal static void SkipIntCount(BinaryReader br, int numberOfPoints) {
      SkipInts(br,numberOfPoints);
    }
    internal static void SkipDouble(BinaryReader br) {
      SkipBytes(br,8); // = sizeof(CVector2f)
    }
    internal static void SkipTwelveBytes(BinaryReader br) {
      SkipBytes(br,12); // = sizeof(CVector3f)
    }
    /// <summary>
    /// Skip fixed-size blocks of 47, 68 and 28 bytes.
    /// </summary>
    internal static void SkipRecord47(BinaryReader br) {
      SkipBytes(br,47);
    }
    internal static void SkipBlock68(BinaryReader br) {
      SkipBytes(br,68);
    }
    internal static void SkipBlock28(BinaryReader br) {
      SkipBytes(br,28);
    }
    #endregion
    #region UtilityFunctions
    /// <summary>
    /// Copies the image pixel for pixel into a new 24-bit RGB bitmap, with SourceCopy and
    /// nearest-neighbour settings so that colours are not blended. Returns null on any failure, and
    /// the caller then keeps the source image.
    /// </summary>
    protected static Bitmap ConvertTo24bpp(Image srcImage) {
      try {
        Bitmap resultBitmap = new Bitmap(srcImage.Width, srcImage.Height, PixelFormat.Format24bppRgb);
        Graphics g = Graphics.FromImage(resultBitmap);
        g.CompositingMode      = CompositingMode.SourceCopy;
        g.CompositingQuality   = CompositingQuality.AssumeLinear;
        g.InterpolationMode    = InterpolationMode.NearestNeighbor;
        g.PixelOffsetMode      = PixelOffsetMode.Half;
        g.PageUnit             = GraphicsUnit.Pixel;
        g.SmoothingMode        = SmoothingMode.None;
        g.DrawImageUnscaled(srcImage, 0, 0, srcImage.Width, srcImage.Height);
        g.Dispose();
        return resultBitmap;
      }
      catch (Exception ex) {
        Logging.Log(null,"ConvertTo24bpp",ex);
      }
      return null;
    }
    /// <summary>
    /// Maps GDI pen style numbers 0–4. Any other value, including GDI styles above 4, becomes
    /// Solid.
    /// </summary>
    protected static PenStyle GetPenStyle(int gdiValue) {
      switch (gdiValue) {
        case 0: return PenStyle.Solid;
        case 1: return PenStyle.Dash;
        case 2: return PenStyle.Dot;
        case 3: return PenStyle.DashDot;
        case 4: return PenStyle.DashDotDot;
      }
      return PenStyle.Solid;
    }
    /// <summary>
    /// Values 6 and 7 select horizontal or vertical fill, and every other value selects hatch fill.
    /// </summary>
    protected static FillStyle GetFillStyle(int gdiValue) {
      switch (gdiValue) {
        case 6: return FillStyle.HorzFill;
        case 7: return FillStyle.VertFill;
      }
      return FillStyle.HatchFill;
    }
    /// <summary>
    /// Maps GDI hatch numbers 0–5 to the matching HatchStyle. Unknown values fall back to
    /// BackwardDiagonal.
    /// </summary>
    protected static HatchStyle GetHatchStyle(int gdiValue) {
      switch (gdiValue) {
        case 0: return HatchStyle.Horizontal;
        case 1: return HatchStyle.Vertical;
        case 2: return HatchStyle.ForwardDiagonal;
        case 3: return HatchStyle.BackwardDiagonal;
        case 4: return HatchStyle.Cross;
        case 5: return HatchStyle.DiagonalCross;
      }
      return HatchStyle.BackwardDiagonal;
    }
    /// <summary>
    /// Translates stored label bits one by one: 0x1, 0x4, 0x8, 0x20, 0x40, 0x80, 0x200, 0x800 and
    /// 0x1000. Any other bit is ignored. For example, 0x21 gives FreeText | Name.
    /// </summary>
    protected static RoomLabelProperties.RoomLabelFlags GetRoomLabelFlags(int acpValue) {
      RoomLabelProperties.RoomLabelFlags flags = 0;
      if (FlagSet.AnyFlagsSet(acpValue,(int)Flag1))
        flags |= RoomLabelProperties.RoomLabelFlags.FreeText;
      if (FlagSet.AnyFlagsSet(acpValue,(int)Flag4))
        flags |= RoomLabelProperties.RoomLabelFlags.Division;
      if (FlagSet.AnyFlagsSet(acpValue,(int)Flag8))
        flags |= RoomLabelProperties.RoomLabelFlags.Number;
      if (FlagSet.AnyFlagsSet(acpValue,(int)Flag20))
        flags |= RoomLabelProperties.RoomLabelFlags.Name;
      if (FlagSet.AnyFlagsSet(acpValue,(int)Flag40))
        flags |= RoomLabelProperties.RoomLabelFlags.Area;
      if (FlagSet.AnyFlagsSet(acpValue,(int)Flag80))
        flags |= RoomLabelProperties.RoomLabelFlags.FinishedFloor;
      if (FlagSet.AnyFlagsSet(acpValue,(int)Flag200))
        flags |= RoomLabelProperties.RoomLabelFlags.Diameter;
      if (FlagSet.AnyFlagsSet(acpValue,(int)Flag800))
        flags |= RoomLabelProperties.RoomLabelFlags.FinishedCeiling;
      if (FlagSet.AnyFlagsSet(acpValue,(int)Flag1000Alias))
        flags |= RoomLabelProperties.RoomLabelFlags.Volume;
      return flags;
    }
    /// <summary>
    /// Throws EndOfStreamException when a length is negative or larger than the bytes left after
    /// the current position, before any allocation or read of that size.
    /// </summary>
    private static void EnsureAvailable(BinaryReader reader, long byteCount) {
      if (byteCount < 0 || byteCount > reader.BaseStream.Length - reader.BaseStream.Position)
        throw new EndOfStreamException();
    }
    /// <summary>
    /// Advances only if all `nBytes` remain. Otherwise the position stays where it is, and nothing
    /// is thrown to the caller.
    /// </summary>
    protected static void SkipBytes(BinaryReader reader, int nBytes) {
      if (reader == null || reader.BaseStream == null)
        return;
      try {
        if (nBytes <= reader.BaseStream.Length-reader.BaseStream.Position)
          reader.BaseStream.Position += nBytes;
      }
      catch (Exception ex) {
        Logging.Log(null,"SkipBytes",ex);
      }
    }
    /// <summary>
    /// False for any chunk ID missing from `RecordSizes`, whatever the size.
    /// </summary>
    protected static bool IsValidRecordSize(int recSize, uint chunkID) {
      if (!RecordSizes.ContainsKey(chunkID))
        return false;
      return RecordSizes[chunkID].Contains(recSize);
    }
    /// <summary>
    /// Tries start positions `inPos`+1 up to `inPos`+64, one byte apart, reading a 4-byte size at
    /// each until one is listed for `chunkID`. On success the stream sits just after that size
    /// field and the size is returned. Otherwise it returns -1, including when a read runs past the
    /// end.
    /// </summary>
    protected static int SearchValidRecordSize(BinaryReader reader, long inPos, uint chunkID) {
      if (reader == null || reader.BaseStream == null || !reader.BaseStream.CanRead)
        return -1;
      if (!RecordSizes.ContainsKey(chunkID))
        return -1;
      List<int> recLengths = RecordSizes[chunkID];
      bool result;
      int outSize;
      long seekcount = 0;
      try {
        do {
          reader.BaseStream.Position = (inPos+(++seekcount));
          outSize = reader.ReadInt32();
          result = recLengths.Contains(outSize);
        }
        while (!result && seekcount < 64); // 64
      }
      catch (Exception ex) {
        Logging.Log(null,ex);
        return -1;
      }
      if (!result)
        return -1;
      return outSize;
    }
    protected static bool IsValidRecordSize(int recSize, int[] recLengths) {
      foreach (int length in recLengths) {
        if (recSize == length)
          return true;
      }
      return false;
    }
    /// <summary>
    /// Like SearchValidRecordSize, but it starts from the current position, takes the allowed sizes
    /// as an array and uses a caller-supplied limit on the number of attempts. A read past the end
    /// gives -1.
    /// </summary>
    protected static int SeekValidRecordSize(BinaryReader reader, int[] recLengths, int seekLimit) {
      if (reader == null || reader.BaseStream == null || !reader.BaseStream.CanRead)
        return -1;
      long startPos = reader.BaseStream.Position;
      int outSize;
      bool isValidSize;
      long seekcount = 0;
      try {
        do {
          reader.BaseStream.Position = (startPos+(++seekcount));
          outSize = reader.ReadInt32();
          isValidSize = IsValidRecordSize(outSize,recLengths);
        }
        while (!isValidSize && seekcount < seekLimit);
      }
      catch (Exception ex) {
        Logging.Log(null,ex);
        return -1;
      }
      return outSize;
    }
    #endregion
  }
}
