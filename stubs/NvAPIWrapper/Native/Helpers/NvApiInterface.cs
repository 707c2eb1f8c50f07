// Stand-in for the NvAPIWrapper library (a managed binding of the NVIDIA driver API, nvapi64.dll):
// the functions of the driver API, fetched by interface id from nvapi_QueryInterface of
// nvapi64.dll (nvapi.dll in a 32-bit process). A missing library answers LibraryNotFound, a
// function the library does not give NoImplementation.
using System;
using System.Runtime.InteropServices;
using NvAPIWrapper.Native.Exceptions;
using NvAPIWrapper.Native.General;

namespace NvAPIWrapper.Native.Helpers
{
    internal static class NvApiInterface
    {
        [DllImport("nvapi64.dll", EntryPoint = "nvapi_QueryInterface", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr QueryInterface64(uint id);

        [DllImport("nvapi.dll", EntryPoint = "nvapi_QueryInterface", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr QueryInterface32(uint id);

        internal static T Get<T>(uint id) where T : class
        {
            IntPtr function;
            try
            {
                function = Environment.Is64BitProcess ? QueryInterface64(id) : QueryInterface32(id);
            }
            catch (DllNotFoundException)
            {
                throw new NVIDIAApiException(Status.LibraryNotFound);
            }
            catch (EntryPointNotFoundException)
            {
                throw new NVIDIAApiException(Status.LibraryNotFound);
            }
            if (function == IntPtr.Zero)
            {
                throw new NVIDIAApiException(Status.NoImplementation);
            }
            return (T)(object)Marshal.GetDelegateForFunctionPointer(function, typeof(T));
        }

        internal static void Check(Status status)
        {
            if (status != Status.Ok)
            {
                throw new NVIDIAApiException(status);
            }
        }
    }
}
