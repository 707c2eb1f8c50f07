using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The dialog data that describes a kind of base object (its type and sub type): the defaults
	/// new objects of that kind are made with and the properties an object holds. Plug-ins register
	/// one instance per kind with the host; subscribers of <see cref="AddingDialogPages"/> add their
	/// own pages to every properties dialog.
	/// </summary>
	[Serializable]
	public abstract class BaseProperties : CyDialogData
	{
		/// <summary>
		/// Raised when a properties object adds its dialog pages.
		/// </summary>
		public static event AddDialogPagesEventHandler AddingDialogPages;

		/// <summary>
		/// Raised after a properties object added its dialog pages (and those of <see cref="AddingDialogPages"/>).
		/// </summary>
		public static event AddDialogPagesEventHandler AddedDialogPages;

		protected Type type;
		protected int subType;
		protected string objectName;

		protected BaseProperties(Type baseObjectType, int subType)
		{
			this.type = baseObjectType;
			this.subType = subType;
			this.objectName = string.Empty;
		}

		protected BaseProperties(BaseProperties source)
			: base(source)
		{
			this.type = source.type;
			this.subType = source.subType;
			this.objectName = source.objectName;
		}

		protected BaseProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			string typeName = info.GetString("BaseObjectType");
			this.type = typeName != null ? Type.GetType(typeName, false) : null;
			this.subType = info.GetInt32("SubType");
			this.objectName = info.GetString("ObjectName");
		}

		/// <summary>
		/// The kind of base object the properties are for.
		/// </summary>
		public Type BaseObjectType
		{
			get { return this.type; }
		}

		public int SubType
		{
			get { return this.subType; }
		}

		/// <summary>
		/// The sub type of the kind of base object (the same as <see cref="SubType"/>).
		/// </summary>
		public int BaseObjectSubType
		{
			get { return this.subType; }
		}

		/// <summary>
		/// The name that tells the kind of base object apart from all others (the full name of its
		/// class); the user's materials of a kind are kept under it.
		/// </summary>
		public string UniqueTypeDescription
		{
			get { return this.type != null ? this.type.FullName : this.GetType().FullName; }
		}

		/// <summary>
		/// The name the user gave the object (shown in lists and the project tree).
		/// </summary>
		public virtual string ObjectName
		{
			get { return this.objectName; }
			set { this.objectName = value ?? string.Empty; }
		}

		/// <summary>
		/// Sends the pages event to the subscribers of <see cref="AddingDialogPages"/>.
		/// </summary>
		protected void FireAddingDialogPages(AddDialogPagesEventArgs eventArgs)
		{
			if (AddingDialogPages != null)
			{
				AddingDialogPages(this, eventArgs);
			}
		}

		/// <summary>
		/// Sends the pages event to the subscribers of <see cref="AddedDialogPages"/>.
		/// </summary>
		protected void FireAddedDialogPages(AddDialogPagesEventArgs eventArgs)
		{
			if (AddedDialogPages != null)
			{
				AddedDialogPages(this, eventArgs);
			}
		}

		/// <summary>
		/// The dialog pages of properties that add none of their own: the subscribers of
		/// <see cref="AddingDialogPages"/> and <see cref="AddedDialogPages"/> add them (as
		/// <see cref="Graphics2D.SymbolProperties"/> does).
		/// </summary>
		protected bool FireDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
			this.FireAddingDialogPages(eventArgs);
			this.FireAddedDialogPages(eventArgs);
			return true;
		}

		/// <summary>
		/// Called after loading, when the properties can find the objects they refer to again.
		/// </summary>
		public virtual void OnReconstructReferences()
		{
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			BaseProperties target = destination as BaseProperties;
			if (target != null)
			{
				target.type = this.type;
				target.subType = this.subType;
				target.objectName = this.objectName;
			}
		}

		/// <summary>
		/// A base properties chunk holding these properties, as the library files (layouts, solid
		/// constructions) keep them: the length of the serialized data, then the data; null when it
		/// fails.
		/// </summary>
		public Torvolio.PrilaZo.IO.FileChunk CreateFileChunk()
		{
			Torvolio.PrilaZo.IO.FileChunk fileChunk = null;
			try
			{
				fileChunk = new Torvolio.PrilaZo.IO.FileChunk(Torvolio.PrilaZo.IO.TorvolioChunkIDs.CYG_CHUNK_ID_BASEPROPS);
				System.IO.BinaryWriter chunkWriter = fileChunk.OpenWrite();
				using (System.IO.MemoryStream dataStream = new System.IO.MemoryStream())
				{
					Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Serialize(dataStream, this);
					chunkWriter.Write((int)dataStream.Length);
					chunkWriter.Write(dataStream.GetBuffer(), 0, (int)dataStream.Length);
				}
				fileChunk.Close();
				return fileChunk;
			}
			catch (Exception e)
			{
				Torvolio.PrilaZo.Logging.Log(this, "CreateFileChunk", e.ToString(), Torvolio.PrilaZo.LoggingType.Error);
				if (fileChunk != null)
				{
					fileChunk.Close();
					fileChunk.Dispose();
				}
				return null;
			}
		}

		/// <summary>
		/// The properties a base properties chunk holds (see <see cref="CreateFileChunk"/>); null
		/// when it cannot be read.
		/// </summary>
		public static BaseProperties ReadBasePropertiesChunk(Torvolio.PrilaZo.IO.FileChunk chunk)
		{
			try
			{
				System.IO.BinaryReader chunkReader = chunk.OpenRead();
				int dataLength = chunkReader.ReadInt32();
				using (System.IO.MemoryStream dataStream = new System.IO.MemoryStream(chunkReader.ReadBytes(dataLength)))
				{
					return (BaseProperties)Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Deserialize(dataStream);
				}
			}
			catch (Exception e)
			{
				Torvolio.PrilaZo.Logging.Log(typeof(BaseProperties), "ReadBasePropertiesChunk", e.ToString(), Torvolio.PrilaZo.LoggingType.Error);
				return null;
			}
			finally
			{
				chunk.Close();
			}
		}

		/// <summary>
		/// Called by the owning object once the document it belongs to is loaded (the properties' parent
		/// is known by then).
		/// </summary>
		public virtual void OnDeserializationFinished()
		{
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("BaseObjectType", this.type != null ? this.type.AssemblyQualifiedName : null);
			info.AddValue("SubType", this.subType);
			info.AddValue("ObjectName", this.objectName);
		}
	}
}
