using System;
using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// Writer of object group files (*.cyo), the counterpart of <see cref="ObjectGroupLoader"/>:
	/// the chunks of the group's scene node as a CYG object file holds them (geometry, materials,
	/// textures, names, snap points, preview) and one object group chunk with the transformation
	/// the objects were saved with and the objects themselves.
	/// </summary>
	public class ObjectGroupWriter : Writer, IBrivelinWriter
	{
		public ObjectGroupWriter()
			: base(1)
		{
			int idx = SupportedFileTypes.Add(new FileTypeDescription(
				IOManager.IORegistry[CyFileType.ObjectGroups].LocalizedFileTypeName, ".cyo"));
		}

		public override string Name
		{
			get { return "ObjectGroupWriter"; }
		}

		/// <summary>
		/// The signature of the file header; the one <see cref="ObjectGroupLoader"/> reads.
		/// </summary>
		public FourCC Signature
		{
			get { return TorvolioChunkIDs.CYG_CHUNK_ID_CYO_FILEHEAD; }
		}

		public int VersionHigh
		{
			get { return 0; }
		}

		public int VersionLow
		{
			get { return 1; }
		}

		/// <summary>
		/// Writes the group to the file; a file that could not be written completely is deleted.
		/// </summary>
		public virtual bool Write(PersistentObjectGroup group, string fileName)
		{
			if (group == null)
			{
				throw new BaseArgumentNullException("group");
			}
			if (string.IsNullOrEmpty(fileName))
			{
				return false;
			}

			fileName = ValidateFileExtension(fileName);
			Stream stream = null;
			try
			{
				stream = new FileStream(fileName, FileMode.Create);
				bool ret = Write(group, stream);
				stream.Close();
				stream = null;

				if (!ret && File.Exists(fileName))
				{
					File.Delete(fileName);
				}
				return ret;
			}
			catch (Exception e)
			{
				Logging.Log(this, Torvolio.CyCore.OptionLabels.SaveError, e.ToString(), LoggingType.Error);
				if (stream != null)
				{
					stream.Close();
				}
				if (File.Exists(fileName))
				{
					File.Delete(fileName);
				}
				return false;
			}
		}

		/// <summary>
		/// Writes the group to the stream.
		/// </summary>
		public virtual bool Write(PersistentObjectGroup group, Stream outStream)
		{
			if (group == null)
			{
				throw new BaseArgumentNullException("group");
			}

			try
			{
				using (TorvolioFile file = new TorvolioFile())
				{
					file.Header.Signature = Signature;
					file.Header.VersionHigh = VersionHigh;
					file.Header.VersionLow = VersionLow;

					// the scene node of the group, written by the CYG object writer
					if (group.SceneNode != null)
					{
						using (MemoryStream sceneStream = new MemoryStream())
						using (TorvolioFile sceneFile = new TorvolioFile())
						{
							if (!SceneManager.WriteSceneNode(group.SceneNode, sceneStream, ".cyg"))
							{
								throw new BaseIOException("SceneNode");
							}
							sceneStream.Position = 0;
							if (!sceneFile.Read(sceneStream))
							{
								throw new BaseIOException("SceneNode");
							}
							foreach (FileChunk chunk in sceneFile.Chunks)
							{
								file.Chunks.Add(chunk);
							}
						}
					}

					// objects being written can ask for the writer and the file version
					SerializationContext context = Util.DefaultFormatter.Context.Context as SerializationContext;
					if (context != null)
					{
						context.CurrentLoader = null;
						context.CurrentWriter = this;
						context.FileVersionHigh = file.Header.VersionHigh;
						context.FileVersionLow = file.Header.VersionLow;
					}

					file.Chunks.Add(CreateObjectGroupChunk(group));
					file.Write(outStream);
				}
				return true;
			}
			catch (Exception e)
			{
				Logging.Log(this, Torvolio.CyCore.OptionLabels.SaveError, e.ToString(), LoggingType.Error);
				return false;
			}
			finally
			{
				SerializationContext context = Util.DefaultFormatter.Context.Context as SerializationContext;
				if (context != null && context.CurrentWriter == this)
				{
					context.CurrentWriter = null;
				}
			}
		}

		/// <summary>
		/// The object group chunk: the transformation, then the list of the objects (one graph,
		/// so that the links between them stay), each preceded by its length (as
		/// <see cref="ObjectGroupLoader"/> reads it).
		/// </summary>
		private static FileChunk CreateObjectGroupChunk(PersistentObjectGroup group)
		{
			FileChunk chunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_OBJECTGROUP);
			try
			{
				BinaryWriter writer = chunk.OpenWrite();
				WriteGraph(writer, group.Transformation);
				WriteGraph(writer, group.ElementList);
				return chunk;
			}
			finally
			{
				chunk.Close();
			}
		}

		private static void WriteGraph(BinaryWriter writer, object graph)
		{
			using (MemoryStream stream = new MemoryStream())
			{
				Util.DefaultFormatter.Serialize(stream, graph);
				writer.Write((int)stream.Length);
				writer.Write(stream.GetBuffer(), 0, (int)stream.Length);
			}
		}
	}
}
