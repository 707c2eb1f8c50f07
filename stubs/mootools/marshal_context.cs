// Stand-in for the C++/CLI marshalling context (msclr::interop::marshal_context): converts managed strings into
// native wide strings that stay valid until the context is disposed, then frees them.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace msclr.interop
{
    public sealed class marshal_context : IDisposable
    {
        private readonly List<IntPtr> allocations = new List<IntPtr>();

        /// <summary>
        /// Returns a zero-terminated native copy of the string, owned by this context.
        /// </summary>
        public unsafe char* marshal_as(string value)
        {
            IntPtr native = Marshal.StringToHGlobalUni(value);
            allocations.Add(native);
            return (char*)native.ToPointer();
        }

        public void Dispose()
        {
            foreach (IntPtr native in allocations)
            {
                Marshal.FreeHGlobal(native);
            }
            allocations.Clear();
        }
    }
}
