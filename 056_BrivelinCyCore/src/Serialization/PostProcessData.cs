using System;
using System.Collections.Generic;

using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo.Globalization;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// What a loader keeps from the chunks of a file until all are read: the materials and the
	/// string table. DoPostProcessing then joins the materials with their textures and names and
	/// registers them at the scene manager, as the document loader does after reading.
	/// </summary>
	public class PostProcessData
	{
		private readonly List<MaterialCreationData> materials = new List<MaterialCreationData>();
		private DictionaryEntryList stringTable;

		/// <summary>
		/// The materials read.
		/// </summary>
		public List<MaterialCreationData> Materials
		{
			get { return this.materials; }
		}

		/// <summary>
		/// The strings read (null while no string chunk was read).
		/// </summary>
		public DictionaryEntryList StringTable
		{
			get { return this.stringTable; }
			set { this.stringTable = value; }
		}

		/// <summary>
		/// Forgets the materials and strings read.
		/// </summary>
		public void Clear()
		{
			this.materials.Clear();
			if (this.stringTable != null)
			{
				this.stringTable.Clear();
			}
		}

		/// <summary>
		/// Gives the materials read their base texture and normal map, puts their names from the
		/// string table into the dictionary and registers the new ones at the scene manager.
		/// </summary>
		/// <param name="doc">the document read into (null for files outside a document)</param>
		public void DoPostProcessing(Document doc)
		{
			foreach (MaterialCreationData data in this.materials)
			{
				if (data == null || data.Material == null)
				{
					continue;
				}

				if (data.TextureGuid != Guid.Empty)
				{
					ITexture texture = SceneManager.FindTexture(data.TextureGuid);
					if (texture != null)
					{
						data.Material.BaseTexture = texture;
					}
				}
				if (data.NormalGuid != Guid.Empty)
				{
					ITexture normalMap = SceneManager.FindTexture(data.NormalGuid);
					if (normalMap != null)
					{
						data.Material.NormalMap = normalMap;
					}
				}

				if (this.stringTable != null)
				{
					foreach (DictionaryEntry entry in this.stringTable)
					{
						if (entry.EntryGuid == data.NameGuid)
						{
							Dictionary.AddEntry(data.Material.NameGUID, entry.EntryValue, entry.EntryCultureLCID);
						}
					}
				}

				if (!data.AlreadyLoaded)
				{
					SceneManager.AddMaterial(data.Material);
				}
			}
		}
	}
}
