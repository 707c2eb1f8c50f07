using System;
using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// Loader for symbol files (the files <see cref="SymbolWriter"/> writes) and for the symbol
	/// chunks that files of other kinds (meshes) carry.
	/// </summary>
	public class SymbolLoader : IGraphics2DLoader, ITorvolioLoader
	{
		/// <summary>
		/// The mark written in front of the serialized symbol (see <see cref="SymbolWriter.CreateSymbolChunk"/>).
		/// </summary>
		private const uint SymbolChunkMark = 4207868622u;

		private readonly FileTypeDescriptionList supportedFileTypes;

		public SymbolLoader()
		{
			this.supportedFileTypes = new FileTypeDescriptionList(1);
			this.supportedFileTypes.Add(new FileTypeDescription(
				ResourceHelper.GetString("Symbol.Dialog.Filter.CpsFiles"), ".cys"));
		}

		public virtual string Name
		{
			get { return "CysLoader"; }
		}

		/// <summary>
		/// The logical name of the symbol file read last (from its preview chunk); null when it holds none.
		/// </summary>
		public string LogicalName { get; private set; }

		public virtual FileTypeDescriptionList SupportedFileTypes
		{
			get { return this.supportedFileTypes; }
		}

		/// <summary>
		/// The signature of symbol files (the one <see cref="SymbolWriter"/> writes).
		/// </summary>
		public FourCC Signature
		{
			get { return TorvolioChunkIDs.CYG_CHUNK_ID_CYS_FILEHEAD; }
		}

		public int VersionHigh
		{
			get { return 0; }
		}

		public int VersionLow
		{
			get { return 2; }
		}

		public PreviewInfo CreatePreviewInfo(string file)
		{
			return TorvolioFile.CreatePreviewInfo(file, CyFileType.Symbol);
		}

		/// <summary>
		/// The objects of the symbol file, placed by the symbol's transformation; null when the
		/// file cannot be read.
		/// </summary>
		public virtual V2DObjectList Load(string fileName)
		{
			PersistentSymbol symbol = LoadSymbol(fileName);
			if (symbol == null || symbol.V2DObjects == null)
			{
				return null;
			}
			if (symbol.Transformation != null)
			{
				symbol.V2DObjects.Transform(symbol.Transformation);
			}
			return symbol.V2DObjects;
		}

		/// <summary>
		/// Reads a symbol file; null (after logging) when it cannot be read or is no symbol file.
		/// </summary>
		public virtual PersistentSymbol LoadSymbol(string fileName)
		{
			LogicalName = null;
			try
			{
				using (FileStream stream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read))
				using (TorvolioFile file = new TorvolioFile())
				{
					if (!file.Read(stream))
					{
						throw new BaseIOException(fileName);
					}
					if (file.Header.Signature != this.Signature)
					{
						throw new BaseIOException(fileName);
					}

					SerializationContext context = Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Context.Context as SerializationContext;
					if (context != null)
					{
						context.CurrentWriter = null;
						context.CurrentLoader = this;
						context.FileVersionHigh = file.Header.VersionHigh;
						context.FileVersionLow = file.Header.VersionLow;
					}

					// The logical name is kept in the preview chunk (see the catalog's logical symbol name dialog).
					FileChunk previewChunk = file.LocateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW);
					if (previewChunk != null)
					{
						string logicalName;
						TorvolioFile.DecodePreviewChunk(previewChunk, out logicalName);
						LogicalName = logicalName;
					}

					FileChunk chunk = file.LocateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL);
					return chunk != null ? ReadSymbolChunk(chunk) : null;
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, fileName, e.ToString(), LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// The symbol a symbol chunk holds; null (after logging) for a damaged chunk.
		/// </summary>
		public static PersistentSymbol ReadSymbolChunk(FileChunk chunk)
		{
			if (chunk == null)
			{
				throw new BaseArgumentNullException("chunk");
			}

			try
			{
				BinaryReader reader = chunk.OpenRead();
				try
				{
					if (reader.ReadUInt32() != SymbolChunkMark)
					{
						return null;
					}
					int length = reader.ReadInt32();
					byte[] data = reader.ReadBytes(length);
					using (MemoryStream stream = new MemoryStream(data))
					{
						return Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Deserialize(stream) as PersistentSymbol;
					}
				}
				finally
				{
					chunk.Close();
				}
			}
			catch (Exception e)
			{
				Logging.Log(null, "SymbolLoader.ReadSymbolChunk", e.ToString(), LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// The symbol stored among the non visual chunks of a scene node (e.g. the 2D replacement
		/// of a mesh); null when it has none.
		/// </summary>
		public static PersistentSymbol ReadSymbolChunkFromSceneNode(ISceneNode sceneNode)
		{
			if (sceneNode == null || sceneNode.NonVisualChunks == null)
			{
				return null;
			}

			foreach (FileChunk chunk in sceneNode.NonVisualChunks)
			{
				if (chunk != null && chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL)
				{
					return ReadSymbolChunk(chunk);
				}
			}
			return null;
		}
	}
}
