// Stand-in for the NvAPIWrapper library (a managed binding of the NVIDIA driver API, nvapi64.dll):
// an API function answered with an error status.
using System;
using NvAPIWrapper.Native.General;

namespace NvAPIWrapper.Native.Exceptions
{
    public class NVIDIAApiException : Exception
    {
        public NVIDIAApiException(Status status)
            : base(status.ToString())
        {
            Status = status;
        }

        public Status Status { get; private set; }
    }
}
