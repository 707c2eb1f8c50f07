using System;

using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// A material read from a material chunk (CygFile.DecodeMaterialChunk) with the identities of
	/// what it still has to be joined with once all chunks are read: its base texture, its normal
	/// map and its name in the file's string table.
	/// </summary>
	public class MaterialCreationData
	{
		/// <summary>the material read</summary>
		public IMaterial Material;
		/// <summary>the material's identity</summary>
		public Guid MaterialGuid;
		/// <summary>the identity of the material's base texture</summary>
		public Guid TextureGuid;
		/// <summary>the identity of the material's normal map</summary>
		public Guid NormalGuid;
		/// <summary>the identity of the material's name in the string table</summary>
		public Guid NameGuid;
		/// <summary>whether the material was loaded before (the scene manager holds it already)</summary>
		public bool AlreadyLoaded;
	}
}
