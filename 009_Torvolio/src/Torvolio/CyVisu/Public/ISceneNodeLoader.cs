using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyVisu.Files;



namespace Torvolio.CyVisu.Public
{
    // public interface for scene node loader
    // whith this interface you can load scene nodes
	
	public interface ISceneNodeLoader: ILoader, ILoaderPreviewProvider
	{
        // *******************************************************************
        // AsynchronousSupport
        bool AsynchronousSupport { get; }

        // *******************************************************************
        // Load

        // *******************************************************************
        // Funktion liestt ein Scenenode von einer Datei

        ISceneNode Load(string fileName);

        // *******************************************************************
        // Funktion liestt ein Scenenode aus einem Stream

        ISceneNode Load(Stream inStream);


        // *******************************************************************
        // ************** ASYNCHRONOUS FILE IO *******************************

        // *******************************************************************
        // Funktion befüllt mittels asynchronen Lesens ein AsyncIoSink aus einem Stream
        // !!! den Methodenmechanismus überlässt man am besten der Unterinstanz
        AsyncIoSink AsyncLoad(AsyncIoData data);

        // *******************************************************************
        // Funktion befüllt mittels asynchronen Lesens AsyncIoSink aus den gesetzten AsyncProps
        // !!! den Methodenmechanismus überlässt man am besten der Unterinstanz
        AsyncIoSink AsyncLoad();
    }
}
