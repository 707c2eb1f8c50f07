using System.IO;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;

namespace Torvolio.BrasaVelLibrary
{
	/// <summary>
	/// Writes 3D library files through the native 3D scene engine, which builds its scene from the scene nodes and
	/// writes it. The engine holds no scene, so it takes no nodes: every write is refused, logged and answered with
	/// false, like the loader's unreadable file.
	/// </summary>
	public class Writer : Torvolio.PrilaZo.IO.Writer, ISceneNodeWriter
	{
		public Writer()
			: base(1)
		{
			SupportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strLibraryFileDescription"), ".cyl"));
		}

		public override string Name
		{
			get { return "Torvolio 3D Library Writer"; }
		}

		bool ISceneNodeWriter.AsynchronousSupport
		{
			get { return false; }
		}

		bool ISceneNodeWriter.Write(ISceneNode node, string fileName)
		{
			return Refuse(fileName);
		}

		bool ISceneNodeWriter.Write(ISceneNode obj, Stream inStream, string ext)
		{
			FileStream file = inStream as FileStream;
			return Refuse(file != null ? file.Name : ext);
		}

		bool ISceneNodeWriter.Write(ISceneNodeList nodes, string fileName)
		{
			return Refuse(fileName);
		}

		bool ISceneNodeWriter.Write(ISceneNodeList objs, Stream inStream, string ext)
		{
			FileStream file = inStream as FileStream;
			return Refuse(file != null ? file.Name : ext);
		}

		/// <summary>
		/// No asynchronous writing: there is no sink.
		/// </summary>
		AsyncIoSink ISceneNodeWriter.AsyncWrite(AsyncIoData data)
		{
			return null;
		}

		AsyncIoSink ISceneNodeWriter.AsyncWrite()
		{
			return null;
		}

		private bool Refuse(string fileName)
		{
			Logging.Log(this, "Write", string.Format(ResourceHelper.GetString("strErrFileUnwritable"), fileName), LoggingType.Warning);
			return false;
		}
	}
}
