// Stand-in for the NvAPIWrapper library (a managed binding of the NVIDIA driver API, nvapi64.dll):
// the handle of a profile in a driver settings session.
using System;

namespace NvAPIWrapper.Native.DRS.Structures
{
    public struct DRSProfileHandle
    {
        internal IntPtr MemoryAddress;
    }
}
