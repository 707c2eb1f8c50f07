// Stand-in for the NvAPIWrapper library (a managed binding of the NVIDIA driver API, nvapi64.dll):
// the general functions.
using System.Runtime.InteropServices;
using NvAPIWrapper.Native.General;
using NvAPIWrapper.Native.Helpers;

namespace NvAPIWrapper.Native
{
    public static class GeneralApi
    {
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate Status NvAPI_Initialize();

        /// <summary>
        /// Loads and initialises the driver API; throws NVIDIAApiException when it answers an
        /// error (LibraryNotFound without a driver).
        /// </summary>
        public static void Initialize()
        {
            NvApiInterface.Check(NvApiInterface.Get<NvAPI_Initialize>(0x0150E828)());
        }
    }
}
