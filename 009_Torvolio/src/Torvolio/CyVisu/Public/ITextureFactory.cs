namespace Torvolio.CyVisu.Public
{
    // public interface for texture factory

    public interface ITextureFactory
    {
        // *******************************************************************
        // Name

        string Name { get; }

        // *******************************************************************
		// CreateTexture

		ITexture CreateTexture();
    }
}
