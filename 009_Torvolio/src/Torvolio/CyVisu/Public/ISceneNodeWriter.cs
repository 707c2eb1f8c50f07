using System.IO;


using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Collections;

using Torvolio.CyVisu.Files;



namespace Torvolio.CyVisu.Public
{
	// public interface for scene node writer
    // whith this interface you can write scene nodes
    

	public interface ISceneNodeWriter: IWriter
	{
        // *******************************************************************
        // AsynchronousSupport
        bool AsynchronousSupport { get; }

        // *******************************************************************
        // Write

        // *******************************************************************
        // Funktion speichert ein Scenenode in einer Datei namens fileName

		bool Write(ISceneNode node, string fileName);
        
		// *******************************************************************
        // Funktion speichert ein Scenenode in ein Stream

		bool Write(ISceneNode obj, Stream inStream, string ext);

        // *******************************************************************
        // Funktion speichert mehrere Scenenodes in einer Datei namens fileName

        bool Write(ISceneNodeList nodes, string fileName);

        // *******************************************************************
        // Funktion speichert mehrere Scenenodes in ein Stream

        bool Write(ISceneNodeList objs, Stream inStream, string ext);

        

        // *******************************************************************
        // ************** ASYNCHRONOUS FILE IO *******************************

        // *******************************************************************
        // Funktion speichert ein SceneNode in einen Stream mittels asynchronen schreibens
        // !!! den Methodenmechanismus überlässt man am besten der Unterinstanz
        AsyncIoSink AsyncWrite(AsyncIoData data);

        // *******************************************************************
        // Funktion speichert SceneNode aus den gesetzten AsyncProps mittels asynchronen schreibens
        // !!! den Methodenmechanismus überlässt man am besten der Unterinstanz
        AsyncIoSink AsyncWrite();
    }

}
