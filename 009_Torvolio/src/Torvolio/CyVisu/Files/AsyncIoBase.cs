using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Threading;

using Torvolio.CyMath;

using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Files
{
  /// <summary>
  /// Base data class for asynchronous reader/writer.
  /// </summary>
  public abstract class AsyncIoBase : ThreadBase
  {
    /// <summary>
    /// Public data object the owner can use to access/manipulate data.
    /// </summary>
    public AsyncIoData Data
    {
      get
      {
        // Unlike the setter, the getter takes no lock.
        return this.mData;
      }
      set
      {
        // Replacing the data object swaps the shared state that AsyncIoSink.Data hands to the
        // owner.
        this.mData = value;
      }
    }

    /// <summary>
    /// The data object.
    /// </summary>
    private AsyncIoData mData = new AsyncIoData();

    /// <summary>
    /// The thread method itself.
    /// </summary>
    /// <returns>0 if OK</returns>
    public abstract override int Run();
  }
}
