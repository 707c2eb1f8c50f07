using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu;



namespace Torvolio.CyVisu.Public
{
	// public interface for texture writer
    // whith this interface you can write textures
    

	public interface ITextureWriter: IWriter
	{
        // *******************************************************************
        // Funktion speichert eine Textur in einer Datei namens fileName

		bool Write(ITexture tex, string fileName);
        
		// *******************************************************************
        // Funktion speichert eine Textur in ein Stream

		bool Write(ITexture tex, Stream inStream, string ext);
    }
}
