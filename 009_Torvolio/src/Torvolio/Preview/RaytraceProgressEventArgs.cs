using System;
using System.Runtime.InteropServices;

namespace Torvolio.Preview
{
    /// <summary>
    /// Progress of a ray-traced rendering, handed to the host; the host sets Abort to stop it.
    /// No class interface is generated, so COM clients see only IRaytraceProgressEventArgs.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class RaytraceProgressEventArgs : EventArgs, IRaytraceProgressEventArgs
    {
        public bool Abort { get; set; }

        public double Progress { get; set; }
    }
}
