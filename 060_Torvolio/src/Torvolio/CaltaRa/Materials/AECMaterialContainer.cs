using System;
using System.Collections;
using System.IO;
using Torvolio.CyCore.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Globalization;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Materials
{
	/// <summary>
	/// Represents a container for <see cref="AECMaterial"/>s.
	/// </summary>
	public class AECMaterialContainer : CollectionBase
	{
		#region Fields

		/// <summary>
		/// Set lazily by SetDefaultFile on the first Read or Write, so both always use the same
		/// path in the user's local storage.
		/// </summary>
		private string _fileName;

		#endregion

		#region Methods

		/// <summary>
		/// Adds an <see cref="AECMaterialContainerElement"/> to the list of <see cref="AECMaterial"/>s.
		/// </summary>
		/// <param name="element">The <see cref="AECMaterialContainerElement"/> to add.</param>
		public void Add(AECMaterialContainerElement element)
		{
			// Null is rejected here, so FindElement and the lookup indexer never have to handle a
			// null entry.
			if(element == null)
			{
				throw new BaseArgumentNullException("element"); //$NON-NLS-1$
			}

			// Prevent duplicates.

			AECMaterialContainerElement dupElement = FindElement(element.TypeFullName, element.SubType, element.MatID);

			// An entry with the same type name (ignoring case), subtype and material ID is
			// replaced in place, not appended. The key stays unique and the entry keeps its
			// position.
			if(dupElement != null)
			{
				// dupElement came from this list, so the reference search here always finds it.
				int index = IndexOf(dupElement);

				// NEVER overwrite the NullMaterial!

				if(index > 0)
				{
					// Index 0 is never replaced. When a match is found at 0, the new element is
					// dropped without notice and the existing entry stays.
					this.List[index] = element;
				}
			}
			else
			{
				// Add the element.

				this.List.Add(element);
			}
		}

		/// <summary>
		/// Adds a range of <see cref="AECMaterialContainerElement"/>s to the list of <see cref="AECMaterial"/>s.
		/// </summary>
		/// <param name="elements">The range of <see cref="AECMaterialContainerElement"/>s to add.</param>
		public void AddRange(AECMaterialContainerElement[] elements)
		{
			// A null array throws. A null item inside the array throws from Add only when reached,
			// so the items before it have already been added.
			if(elements == null)
			{
				throw new BaseArgumentNullException("elements"); //$NON-NLS-1$
			}

			// Each item goes through Add, so duplicates inside the array collapse to the last one
			// with that key. The exception is a key held at index 0, which keeps its first entry.
			for(int i = 0; i < elements.Length; i++)
			{
				Add(elements[i]);
			}
		}

		/// <summary>
		/// Inserts a <see cref="AECMaterialContainerElement"/> to the list of <see cref="AECMaterial"/>s.
		/// </summary>
		/// <param name="index">The index where the <see cref="AECMaterialContainerElement"/> will be inserted.</param>
		/// <param name="element">The <see cref="AECMaterialContainerElement"/> to insert.</param>
		public void Insert(int index, AECMaterialContainerElement element)
		{
			// Insert does no duplicate check, unlike Add. Inserting at 0 also moves the entry that
			// Add protects from index 0.
			if(element == null)
			{
				throw new BaseArgumentNullException("element"); //$NON-NLS-1$
			}

			// Insert the element.

			this.List.Insert(index, element);
		}

		/// <summary>
		/// Indicates whether a specific <see cref="AECMaterialContainerElement"/> exists in the list of <see cref="AECMaterial"/>s.
		/// </summary>
		/// <param name="element">The <see cref="AECMaterialContainerElement"/> to locate.</param>
		/// <returns>True if the AECMaterialContainerElement is found in the collection; otherwise, false.</returns>
		public bool Contains(AECMaterialContainerElement element)
		{
			if(element == null)
			{
				throw new BaseArgumentNullException("element"); //$NON-NLS-1$
			}

			// This matches by reference, not by key. An element with the same type, subtype and ID
			// but a different instance is not found.
			return !(IndexOf(element) == -1);
		}

		/// <summary>
		/// Locates a specific instance of <see cref="AECMaterialContainerElement"/> within the list of <see cref="AECMaterial"/>s.
		/// </summary>
		/// <param name="element">The <see cref="AECMaterialContainerElement"/> to locate.</param>
		/// <returns>The zero-based index of the first occurrence of the <see cref="AECMaterialContainerElement"/> in the entire list,
		/// if found; otherwise, -1.</returns>
		public int IndexOf(AECMaterialContainerElement element)
		{
			// A null argument throws even though the list cannot hold null through Add or Insert.
			if(element == null)
			{
				throw new BaseArgumentNullException("element"); //$NON-NLS-1$
			}

			for(int index = 0; index < this.Count; index++)
			{
				// The comparison is on references, because the element type does not override
				// equality.
				if(this[index] == element)
				{
					return index;
				}
			}

			return -1;
		}

		/// <summary>
		/// Removes a specific <see cref="AECMaterialContainerElement"/> from the list of <see cref="AECMaterial"/>s.
		/// </summary>
		/// <param name="element">The <see cref="AECMaterialContainerElement"/> to be removed from the collection.</param>
		public void Remove(AECMaterialContainerElement element)
		{
			if(element == null)
			{
				throw new BaseArgumentNullException("element"); //$NON-NLS-1$
			}

			// Remove the element.

			this.List.Remove(element);
		}

		/// <summary>
		/// Searches a specific <see cref="AECMaterialContainerElement"/> within the list of <see cref="AECMaterial"/>s.
		/// </summary>
		/// <param name="typeFullName">The full type name of the object being to locate.</param>
		/// <param name="subType">The sub-type of the object being to locate.</param>
		/// <param name="matID">The existing ID of the object being to locate.</param>
		/// <returns>The <see cref="AECMaterialContainerElement"/> if found; otherwise, null.</returns>
		public AECMaterialContainerElement FindElement(string typeFullName, int subType, int matID)
		{
			foreach(AECMaterialContainerElement item in this.List)
			{
				// The type name is compared ignoring case, while subtype and material ID must
				// match exactly. The indexer uses the same rule, so a change here must be made in
				// both places.
				if((String.Compare(item.TypeFullName, typeFullName, true) == 0) && (item.SubType == subType) && (item.MatID == matID))
				{
					return item;
				}
			}

			return null;
		}

		/// <summary>
		/// Reads the user's materials from the file system.
		/// </summary>
		public void Read()
		{
			// The path is resolved on first use, so a container built without a file name still
			// reads from the default location.
			if(String.IsNullOrEmpty(_fileName))
			{
				SetDefaultFile();
			}

			// When the file is missing, the method returns before Clear, so the entries already in
			// memory are kept.
			if(!File.Exists(_fileName))
			{
				return;
			}

			// The list is emptied before parsing. If parsing fails partway, only the entries read
			// so far remain, because the exception is logged and not rethrown.
			Clear();
			// The shared serialization context is changed below. The finally block restores it on
			// every path, including failures.
			SerializationContextBackup serCtxBackp = SerializationContext.BackupContext();
			Stream fileStream = null;
			try
			{
				// The file is opened read-only with shared read, so other readers of the same file
				// are not blocked.
				fileStream = new FileStream(_fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
				// Material and string chunks are only collected here. They are resolved together
				// in DoPostProcessing after every chunk has been read, so the chunk order in the
				// file does not matter for them.
				PostProcessData ppd = new PostProcessData();

				using(TorvolioFile torvolioFile = new TorvolioFile())
				{
                    if (!torvolioFile.Read(fileStream))
						throw new BaseException("Reading the userMaterials's stream failed.");

					// Set the serialization context if supported.

					SerializationContext ctx = Util.DefaultFormatter.Context.Context as SerializationContext;
					if(ctx != null)
					{
						// Loader and writer are cleared, and the version comes from this file's
						// header, so deserialization does not use the state of a drawing that
						// happens to be open.
						ctx.CurrentLoader = null;
						ctx.CurrentWriter = null;
						ctx.FileVersionHigh = torvolioFile.Header.VersionHigh;
						ctx.FileVersionLow = torvolioFile.Header.VersionLow;
					}

					// Read chunks

					foreach(FileChunk chunk in torvolioFile.Chunks)
					{
						if(chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_USERMATERIAL)
						{
							// Layout per entry: type name string, subtype Int32, material ID
							// Int32, byte length Int32, then that many bytes of serialized
							// AECMaterial. Write produces the same order.
							BinaryReader br = chunk.OpenRead();

							string typeFullName = br.ReadString();
							int subType		= br.ReadInt32();
							int matID		= br.ReadInt32();
							// If the length is larger than what remains, ReadBytes returns fewer
							// bytes and deserialization then fails. The exception is caught below.
							int streamSize	= br.ReadInt32();
							
							// Deserialize the AECMaterial.

							MemoryStream ms = new MemoryStream(br.ReadBytes(streamSize));
							AECMaterial userMaterial = (AECMaterial)Util.DefaultFormatter.Deserialize(ms);
							ms.Close();

							chunk.Close();

							// A material that deserializes to null is skipped. Its key is not
							// added.
							if(userMaterial != null)
							{
								// Entries go through Add, so a repeated key in the file keeps only
								// the later entry, except a key already at index 0.
								Add(new AECMaterialContainerElement(typeFullName, subType, matID, userMaterial));
							}
						}
						else if(chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_MATERIAL)
						{
							MaterialCreationData cmd	= new MaterialCreationData();
							cmd.Material				= CygFile.DecodeMaterialChunk(chunk, out cmd.MaterialGuid, out cmd.TextureGuid, out cmd.NormalGuid, out cmd.NameGuid, true, out cmd.AlreadyLoaded);
							ppd.Materials.Add(cmd);
						}
						else if(chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_TEXTURE)
						{
							ITexture texture = CygFile.DecodeTextureChunk(chunk);

							if(texture != null)
							{
								// Textures are registered globally with SceneManager as soon as
								// they are read, not stored in this container.
								SceneManager.AddTexture(texture);
							}
						}
						else if(chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_STRINGS)
						{
							DictionaryEntryList stringTable = TorvolioFile.DecodeStringChunk(chunk);

							// Several string chunks can be present, one per locale, and they are
							// merged into a single table.
							if(ppd.StringTable == null)
							{
								ppd.StringTable = stringTable;
							}
							else
							{
								ppd.StringTable.AddRange(stringTable);
							}
						}
					}
				}

				// The stream is closed explicitly here, and again in the finally block on failure.
				fileStream.Close();

				// Do post-processing

				ppd.DoPostProcessing(null);

				// Notify the AECMaterials

				foreach(AECMaterialContainerElement element in this.List)
				{
					// This runs only after post-processing, so each material can resolve
					// references to the materials, textures and strings loaded above.
					element.Material.OnReconstructReferences();
				}
			}
			catch(Exception ex)
			{
				// Errors are logged and swallowed. Callers cannot tell a failed read from an empty
				// file.
				Logging.Log(this, ex);
			}
			finally
			{
				// The context is restored after the catch block, so it is also restored when an
				// exception was logged.
				if(serCtxBackp != null)
				{
					serCtxBackp.Restore();
				}

				if(fileStream != null)
				{
					fileStream.Close();
				}
			}
		}

		/// <summary>
		/// Writes the user's materials to the file system.
		/// </summary>
		public void Write()
		{
			if(String.IsNullOrEmpty(_fileName))
			{
				SetDefaultFile();
			}
		
			// Create backup-file.

			bool backedUp = false;
			if(!String.IsNullOrEmpty(_fileName) && File.Exists(_fileName))
			{
				// The backup is the data file name plus the configured backup extension, for
				// example "x.dat" becomes "x.dat" followed by that extension.
				string bakFile = _fileName + CyConfig.DefaultBackupExtension;
				// File.Delete does nothing when the file is absent, and File.Move fails if the
				// target exists, so the old backup must be removed first.
				File.Delete(bakFile);
				// After the move, the data file no longer exists until the new file is written. If
				// the write fails, the catch block copies the backup back to the data file.
				File.Move(_fileName, bakFile);
				backedUp = true;
			}

			SerializationContextBackup serCtxBackp = SerializationContext.BackupContext();
			Stream fileStream = null;
			try
			{
				// FileMode.Create truncates, but the data file was just moved away, so this always
				// starts a new file.
				fileStream = new FileStream(_fileName, FileMode.Create);

				using(TorvolioFile torvolioFile = new TorvolioFile())
				{
					// Read does not check this signature. The version set here is written to the
					// header and copied into the serialization context below.
					torvolioFile.Header.Signature	= TorvolioChunkIDs.CYG_CHUNK_ID_UMDB_FILEHEAD;
					torvolioFile.Header.VersionHigh	= 0;
					torvolioFile.Header.VersionLow	= 1;

					FileChunk chunk;

					// Set the serialization context if supported.

					SerializationContext ctx = Util.DefaultFormatter.Context.Context as SerializationContext;
					if(ctx != null)
					{
						ctx.CurrentLoader = null;
						ctx.CurrentWriter = null;
						// The context uses the same version that is written to the header, so Read
						// sees matching values when it deserializes.
						ctx.FileVersionHigh = torvolioFile.Header.VersionHigh;
						ctx.FileVersionLow = torvolioFile.Header.VersionLow;
					}

					// Collect all materials and textures.

					MaterialList materialList	= new MaterialList();
					TextureList textureList		= new TextureList();
					// One string table is shared by all materials. CollectItems appends to these
					// three collections.
					DictionaryEntryList stringTable = new DictionaryEntryList();

					// Save all elements.

					foreach(AECMaterialContainerElement userMaterial in this.List)
					{
						// Add the user materials.

						chunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_USERMATERIAL);
						BinaryWriter bw = chunk.OpenWrite();

						// Write the specific attributes.

						bw.Write(userMaterial.TypeFullName);
						bw.Write(userMaterial.SubType);
						// The field order here must match the reads in Read: name, subtype, ID,
						// then length and bytes.
						bw.Write(userMaterial.MatID);

						// Serialize the AECMaterial.

						MemoryStream ms = new MemoryStream();
						Util.DefaultFormatter.Serialize(ms, userMaterial.Material);
						// The length is written before the bytes so the reader knows how many
						// bytes to take. GetBuffer can be larger than the data, so only Length
						// bytes are written.
						bw.Write((int)ms.Length);
						bw.Write(ms.GetBuffer(), 0, (int)ms.Length);
						ms.Close();

						chunk.Close();
						torvolioFile.Chunks.Add(chunk);

						// Collect the materials and textures.

						userMaterial.Material.CollectItems(materialList, textureList, stringTable);
					}

					// Save the collected textures and materials.

					for(int i = 0; i < materialList.Count; i++)
					{
						// A null chunk means nothing is written for that material. The file is
						// still written without it.
						chunk = CygFile.CreateMaterialChunk(materialList[i]);
						if(chunk != null)
						{
							torvolioFile.Chunks.Add(chunk);
						}
					}

					for(int i = 0; i < textureList.Count; i++)
					{
						// Textures are embedded in the file rather than referenced from outside,
						// so the file can be read back on its own.
						chunk = CygFile.CreateTextureChunk(textureList[i], FileEmbeddingType.Internal);
						if(chunk != null)
						{
							torvolioFile.Chunks.Add(chunk);
						}
					}

                    // Write the strings, one chunk per locale.

					DictionaryEntryList[] entryLists = Dictionary.SplitListByLocale(stringTable);

					if(entryLists != null)
					{
						for(int i = 0; i < entryLists.Length; i++)
						{
							DictionaryEntryList el = entryLists[i];
							// el[0] gives the locale for the whole list. This relies on
							// SplitListByLocale returning lists that are not empty and each hold
							// only one locale.
							chunk = TorvolioFile.CreateStringChunk(el[0].EntryCultureLCID, el);
							
							if(chunk != null)
							{
								torvolioFile.Chunks.Add(chunk);
							}
						}
					}

					// All chunks are written in one call at the end. On an exception the catch
					// block puts the backup back in place of the new file.
					torvolioFile.Write(fileStream);
				}

				fileStream.Close();
			}
			catch(Exception ex)
			{
				// Errors are logged and not rethrown, the same as in Read.
				Logging.Log(this, ex);

				if(backedUp)
				{
					if(fileStream != null)
					{
						fileStream.Close();
					}
					File.Copy(_fileName + CyConfig.DefaultBackupExtension, _fileName, true);
				}
			}
			finally
			{
				if(serCtxBackp != null)
				{
					serCtxBackp.Restore();
				}

				if(fileStream != null)
				{
					fileStream.Close();
				}
			}
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets the element at a certain index of the list.
		/// </summary>
		public virtual AECMaterialContainerElement this[int index]
		{
			// The "as" cast gives null instead of throwing if a foreign object is in the list, for
			// example one put there through the base IList.
			get	{ return this.List[index] as AECMaterialContainerElement; }
		}

		/// <summary>
		/// Gets an AECMaterial by its objFullTypeName, subType and materialID.
		/// </summary>
		/// <param name="typeFullName">The type full name of the objBase of the AECMaterial being searched for.</param>
		/// <param name="subType">The sub-type of the objBase of the AECMaterial being searched for.</param>
		/// <param name="matID">The material's ID of the AECMaterial being searched for.</param>
		/// <returns>The AECMaterial, if found; otherwise, null.</returns>
		public virtual AECMaterial this[string typeFullName, int subType, int matID]
		{
			get
			{
				foreach(AECMaterialContainerElement item in this.List)
				{
					if((String.Compare(item.TypeFullName, typeFullName, true) == 0) && (item.SubType == subType) && (item.MatID == matID))
					{
						return item.Material;
					}
				}

				return null;
			}
		}

		#endregion
		
		#region Private Methods

		/// <summary>
		/// The file name is taken from resources, so it can differ between localized builds.
		/// </summary>
		private void SetDefaultFile()
		{
			// The argument is passed through to GetLocalStoragePath as it is.
			string localStorageRoot = Torvolio.PrilaZo.GlobalConfig.GetLocalStoragePath(true);
			_fileName = System.IO.Path.Combine(localStorageRoot, ResourceHelper.GetString("strUserMaterialsFileName")); //$NON-NLS-1$
		}

		#endregion
	}
}
