using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Threading;

using Torvolio.CyMath;

using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;

namespace Torvolio.CyVisu.Files
{
  /// <summary>
  /// Shared data class for asynchronous reader/writer.
  /// </summary>
  public class AsyncIoData : SharedProgressData
  {
    /// <summary>
    /// The scene node the SceneNodeLoader is loading.
    /// </summary>
    private ISceneNode mScene;
    /// <summary>
    /// A scene node list the SceneNodeLoader is loading.
    /// </summary>
    private ISceneNodeList mSceneList;
    /// <summary>
    /// Source/Target file stream.
    /// </summary>
    private Stream mFileStream;
    /// <summary>
    /// The BatchConvert flag.
    /// </summary>
    private bool mBatchConvert;

    /// <summary>
    /// The scene node the SceneNodeLoader is loading.
    /// </summary>
    public ISceneNode Scene
    {
      get
      {
        return this.mScene;
      }
      set
      {
        // Writes take the write lock, but the getter reads the field without the read lock.
        this.WriteLock();
        this.mScene = value;
        this.WriteRelease();
      }
    }

    /// <summary>
    /// A scene node list the SceneNodeLoader is loading.
    /// </summary>
    public ISceneNodeList SceneList
    {
      get
      {
        return this.mSceneList;
      }
      set
      {
        this.WriteLock();
        this.mSceneList = value;
        this.WriteRelease();
      }
    }

    /// <summary>
    /// Accessor methods for the source/target file name.
    /// </summary>
    public string FileName
    {
      get
      {
        string lName;
        // The name is copied under the read lock; a null name stays null.
        this.ReadLock();
        if (mFileName != null)
          lName = (string)mFileName.Clone();
        else
          lName = null;
        this.ReadRelease();
        return lName;
      }
      set
      {
        this.WriteLock();
        mFileName = value;
        this.WriteRelease();
      }
    }

    /// <summary>
    /// Source/Target file name.
    /// </summary>
    private string mFileName = string.Empty;

    /// <summary>
    /// Accessor method for the source/target file stream.
    /// </summary>
    public Stream FileStream
    {
      get
      {
        return this.mFileStream;
      }
      set
      {
        // Only the reference is replaced under the lock; the stream is neither opened nor closed
        // here.
        this.WriteLock();
        this.mFileStream = value;
        this.WriteRelease();
      }
    }

    /// <summary>
    /// Accessor method for the BatchConvert flag. This flag must be set to true when
    /// the file is being loaded in a batch conversion routine. In this case it is more
    /// than likely that we do not want to see error/confirmation messages.
    /// </summary>
    public bool BatchConvert
    {
      get
      {
        return this.mBatchConvert;
      }
      set
      {
        this.WriteLock();
        this.mBatchConvert = value;
        this.WriteRelease();
      }
    }
  }
}
