using System;
using System.Runtime.InteropServices;

namespace RoofCalc
{
  /// <summary>
  /// Handle block of a roof net (8 bytes, allocated outside the managed heap as the roof styles
  /// expect): it holds the GC handle of the RoofNet that does the work.
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public unsafe struct CRoofNet
  {
    private IntPtr mNet;

    public static void* @new(ulong size)
    {
      return Marshal.AllocHGlobal(new IntPtr((long)size)).ToPointer();
    }

    public static void delete(void* memory, ulong size)
    {
      if (memory != null)
      {
        Marshal.FreeHGlobal(new IntPtr(memory));
      }
    }

    /// <summary>
    /// Sets up a fresh, empty net in the given block and returns it.
    /// </summary>
    public static CRoofNet* CreateFrom(CRoofNet* memory)
    {
      memory->mNet = GCHandle.ToIntPtr(GCHandle.Alloc(new RoofNet()));
      return memory;
    }

    /// <summary>
    /// Deletes what the net holds (planes, outline, results); the net itself stays usable.
    /// </summary>
    public static void delete_CRoofNet(CRoofNet* roofNet)
    {
      if (roofNet != null && roofNet->Net != null)
      {
        roofNet->Net.Clear();
      }
    }

    /// <summary>
    /// Releases the net and its block.
    /// </summary>
    public static void Release(CRoofNet* roofNet)
    {
      if (roofNet == null)
      {
        return;
      }
      if (roofNet->mNet != IntPtr.Zero)
      {
        GCHandle.FromIntPtr(roofNet->mNet).Free();
        roofNet->mNet = IntPtr.Zero;
      }
      delete(roofNet, 8UL);
    }

    public RoofNet Net
    {
      get { return mNet == IntPtr.Zero ? null : (RoofNet)GCHandle.FromIntPtr(mNet).Target; }
    }

    /// <summary>
    /// Computes the roof surfaces of the planes filled in; false when there is nothing to compute
    /// or the outline is not closed.
    /// </summary>
    public bool calc_roof()
    {
      RoofNet net = Net;
      return net != null && net.Calculate();
    }
  }
}
