using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;



namespace Torvolio.CyVisu.Public
{
	// public interface for texture loader
    // whith this interface you can load textures

	public interface ITextureLoader: ILoader, ILoaderPreviewProvider
	{
        // *******************************************************************
        // Funktion liestt eine Textur von einer Datei

        ITexture Load(string fileName);

        // *******************************************************************
        // Funktion liestt eine Textur aus einem Stream

        ITexture Load(Stream inStream);
    }
}
