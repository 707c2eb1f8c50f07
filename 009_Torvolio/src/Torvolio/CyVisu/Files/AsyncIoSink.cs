using System;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Threading;

using Torvolio.CyMath;

using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Files
{
  /// <summary>
  /// Bridge between the A(synchronous)IO classes and owner.
  /// Gives access to the shared data and the underlying thread object.
  /// </summary>
  public class AsyncIoSink : ThreadSink
  {
    /// <summary>
    /// Initialises a new AsyncIoSink for a scene node loader.
    /// </summary>
    /// <param name="sceneNodeLoader">Loader to initialise the sink with.</param>
    /// <exception cref="System.ArgumentException">Thrown when the loader doesn't support asynchronous loading.</exception>
    public AsyncIoSink(ISceneNodeLoader sceneNodeLoader)
      : base((ThreadBase)(sceneNodeLoader as AsyncIoBase))
    {
      // The base call casts with "as", so a loader that is not an AsyncIoBase gives a null thread
      // to the base; the flag is checked only after that.
      if (!sceneNodeLoader.AsynchronousSupport)
        throw new System.ArgumentException("SceneNodeLoader does not support asynchronous loading!");
    }

    /// <summary>
    /// Initialises a new AsyncIoSink for a scene node writer.
    /// </summary>
    /// <param name="sceneNodeWriter">Writer to initialise the sink with.</param>
    /// <exception cref="System.ArgumentException">Thrown when the writer doesn't support asynchronous operation.</exception>
    public AsyncIoSink (ISceneNodeWriter sceneNodeWriter)
      : base((ThreadBase)(sceneNodeWriter as AsyncIoBase))
    {
      // Same pattern as the loader overload: the cast runs in the base call before the support
      // flag is checked.
      if (!sceneNodeWriter.AsynchronousSupport)
        throw new System.ArgumentException("SceneNodeWriter does not support asynchronous loading!");
    }



    /// <summary>
    /// Accessor to the shared data.
    /// </summary>
    public AsyncIoData Data
    {
      get
      {
        // Assumes the thread given in the constructor is an AsyncIoBase; otherwise this
        // dereferences null.
        return (this.BaseThread as AsyncIoBase).Data;
      }
    }
  }
}
