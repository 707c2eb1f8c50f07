// Stand-in for the NvAPIWrapper library (a managed binding of the NVIDIA driver API, nvapi64.dll):
// the result codes of the API functions.
namespace NvAPIWrapper.Native.General
{
    public enum Status
    {
        Ok = 0,
        Error = -1,
        LibraryNotFound = -2,
        NoImplementation = -3,
        ApiNotInitialized = -4,
        InvalidArgument = -5,
        NvidiaDeviceNotFound = -6,
        EndEnumeration = -7,
        SettingNotFound = -160,
        ProfileNotFound = -163,
        ExecutableNotFound = -166,
    }
}
