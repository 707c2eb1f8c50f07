namespace Materials
{
	using System;

	using Torvolio.CyVisu.Public;

	/// <summary>
	/// Default texture factory.
	/// </summary>
	[Serializable]
	class TextureFactory : ITextureFactory
	{
		#region ITextureFactory Members

		/// <summary>
		/// Name of the resource, this factory creates.
		/// </summary>
		public virtual string Name
		{ get { return "BaseTexture"; } }

		/// <summary>
		/// Each texture keeps this factory; Clone uses its Name to create copies.
		/// </summary>
		public virtual ITexture CreateTexture()
		{ return new Texture(this); }

		#endregion
	}
}
