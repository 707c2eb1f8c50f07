using System;
using System.IO;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Threading;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;

namespace Torvolio.BrasaVelLibrary
{
	/// <summary>
	/// Loads 3D library files through the native 3D scene engine: the engine reads the file into its scene, whose
	/// materials and mapping channels the loader looks up. A file the engine cannot read is reported as unreadable
	/// the way the other scene node loaders do: Load returns null.
	/// </summary>
	public partial class Loader
	{
		public Loader()
		{
			this.supportedFileTypes = new FileTypeDescriptionList(1);
			this.supportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strLibraryFileDescription"), ".cyl"));
			this.context = new msclr.interop.marshal_context();
		}

		string ILoader.Name
		{
			get { return "Torvolio 3D Library Loader"; }
		}

		FileTypeDescriptionList ILoader.SupportedFileTypes
		{
			get { return this.supportedFileTypes; }
		}

		bool ISceneNodeLoader.AsynchronousSupport
		{
			get { return true; }
		}

		/// <summary>
		/// The engine makes the preview from its scene; a file it cannot read has none.
		/// </summary>
		public PreviewInfo CreatePreviewInfo(string file)
		{
			return null;
		}

		ISceneNode ISceneNodeLoader.Load(string fileName)
		{
			return LoadFile(fileName);
		}

		/// <summary>
		/// The engine reads files by name, so only a file stream can be loaded.
		/// </summary>
		ISceneNode ISceneNodeLoader.Load(Stream inStream)
		{
			FileStream file = inStream as FileStream;
			if (file == null)
			{
				return null;
			}
			return LoadFile(file.Name);
		}

		AsyncIoSink ISceneNodeLoader.AsyncLoad()
		{
			return new AsyncIoSink(this as ISceneNodeLoader);
		}

		AsyncIoSink ISceneNodeLoader.AsyncLoad(AsyncIoData data)
		{
			this.Data = data;
			return new AsyncIoSink(this as ISceneNodeLoader);
		}

		/// <summary>
		/// <see cref="AsyncIoBase.Run"/>
		/// </summary>
		public override int Run()
		{
			this.batchConvert = this.Data.BatchConvert;
			FileStream file = this.Data.FileStream as FileStream;
			LoadFile(file != null ? file.Name : this.Data.FileName);
			return 0;
		}

		/// <summary>
		/// Hands the file to the engine and stores the result in <see cref="AsyncIoBase.Data"/>; null when the
		/// file is missing or the engine cannot read it.
		/// </summary>
		private unsafe ISceneNode LoadFile(string fileName)
		{
			try
			{
				if (string.IsNullOrEmpty(fileName) || !File.Exists(fileName))
				{
					return null;
				}

				this.scene = Module1.ReadScene(this.context.marshal_as(fileName));
				if (this.scene == null)
				{
					Logging.Log(this, "Load", string.Format(ResourceHelper.GetString("strErrFileUnreadable"), fileName), LoggingType.Warning);
					this.Data.Scene = null;
					return null;
				}

				// Building scene nodes from the engine's scene is not among the files.
				throw new NotSupportedException(ResourceHelper.GetString("strErrSceneNotConverted"));
			}
			finally
			{
				FireStatusTick(ThreadBaseState.Idle);
			}
		}
	}
}
