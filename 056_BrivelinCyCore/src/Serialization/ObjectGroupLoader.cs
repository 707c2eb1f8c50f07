using System;
using System.Collections.Generic;
using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.Groups;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// Loader for object group files (*.cyo, the files <see cref="ObjectGroupWriter"/> writes):
	/// the objects of the group with the transformation they were saved with and, on request, the
	/// scene node that shows the group (read from the file's CYG object chunks).
	/// </summary>
	public class ObjectGroupLoader : ITorvolioLoader
	{
		private readonly FileTypeDescriptionList supportedFileTypes;

		public ObjectGroupLoader()
		{
			this.supportedFileTypes = new FileTypeDescriptionList(1);
			this.supportedFileTypes.Add(new FileTypeDescription(
				IOManager.IORegistry[CyFileType.ObjectGroups].LocalizedFileTypeName, ".cyo"));
		}

		public virtual string Name
		{
			get { return "ObjectGroupLoader"; }
		}

		public virtual FileTypeDescriptionList SupportedFileTypes
		{
			get { return this.supportedFileTypes; }
		}

		/// <summary>
		/// The signature of object group files (the one <see cref="ObjectGroupWriter"/> writes).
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

		public PreviewInfo CreatePreviewInfo(string file)
		{
			return TorvolioFile.CreatePreviewInfo(file, CyFileType.ObjectGroups);
		}

		/// <summary>
		/// Reads an object group file; null (after logging) when it cannot be read or is no object
		/// group file.
		/// </summary>
		/// <param name="fileName">The object group file.</param>
		/// <param name="loadSceneNode">Whether the scene node that shows the group is read as well.</param>
		public virtual PersistentObjectGroup Load(string fileName, bool loadSceneNode)
		{
			SerializationContext context = Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Context.Context as SerializationContext;
			try
			{
				using (FileStream stream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read))
				using (TorvolioFile file = new TorvolioFile())
				{
					if (!file.Read(stream) || file.Header.Signature != this.Signature)
					{
						throw new BaseIOException(fileName);
					}

					// the objects being read can ask for the loader and the file version
					if (context != null)
					{
						context.CurrentWriter = null;
						context.CurrentLoader = this;
						context.FileVersionHigh = file.Header.VersionHigh;
						context.FileVersionLow = file.Header.VersionLow;
					}

					Matrix4 transformation = null;
					List<IGroupableBaseObject> elementList = null;
					FileChunk chunk = file.LocateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_OBJECTGROUP);
					if (chunk != null)
					{
						BinaryReader reader = chunk.OpenRead();
						try
						{
							transformation = (Matrix4)ReadGraph(reader);
							elementList = (List<IGroupableBaseObject>)ReadGraph(reader);
						}
						finally
						{
							chunk.Close();
						}
						file.Chunks.Remove(chunk);
					}

					ISceneNode sceneNode = loadSceneNode ? LoadSceneNode(file) : null;
					return new PersistentObjectGroup(elementList, transformation, sceneNode);
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, fileName, e.ToString(), LoggingType.Error);
				return null;
			}
			finally
			{
				if (context != null && context.CurrentLoader == this)
				{
					context.CurrentLoader = null;
				}
			}
		}

		private static object ReadGraph(BinaryReader reader)
		{
			int length = reader.ReadInt32();
			using (MemoryStream stream = new MemoryStream(reader.ReadBytes(length)))
			{
				return Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Deserialize(stream);
			}
		}

		/// <summary>
		/// The scene node the remaining chunks of the file describe, read by the CYG object loader;
		/// an empty group node when the file holds no geometry (a group of 2D objects only).
		/// </summary>
		private static ISceneNode LoadSceneNode(TorvolioFile file)
		{
			if (file.LocateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_GEOHEAD) == null)
			{
				return SceneManager.CreateGroupNode();
			}

			using (MemoryStream stream = new MemoryStream())
			using (TorvolioFile sceneFile = new TorvolioFile())
			{
				sceneFile.Header.Signature = TorvolioChunkIDs.CYG_CHUNK_ID_FILEHEAD;
				sceneFile.Header.VersionHigh = 1;
				sceneFile.Header.VersionLow = 0;
				foreach (FileChunk chunk in file.Chunks)
				{
					sceneFile.Chunks.Add(chunk);
				}
				sceneFile.Write(stream);
				stream.Position = 0;
				return SceneManager.LoadSceneNode(stream, ".cyg");
			}
		}
	}
}
