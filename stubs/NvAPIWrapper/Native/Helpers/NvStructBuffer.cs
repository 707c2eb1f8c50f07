// Stand-in for the NvAPIWrapper library (a managed binding of the NVIDIA driver API, nvapi64.dll):
// an API structure in unmanaged memory, written and read by byte offset; its first field is
// the version (size | version << 16). Strings are NvAPI_UnicodeString (2048 UTF-16 units).
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace NvAPIWrapper.Native.Helpers
{
    internal sealed class NvStructBuffer : IDisposable
    {
        internal const int UnicodeStringBytes = 4096;

        internal readonly IntPtr Pointer;
        private readonly int size;

        internal NvStructBuffer(int size, int version)
        {
            this.size = size;
            Pointer = Marshal.AllocHGlobal(size);
            Marshal.Copy(new byte[size], 0, Pointer, size);
            WriteUInt32(0, (uint)size | (uint)version << 16);
        }

        internal void WriteUInt32(int offset, uint value)
        {
            Marshal.WriteInt32(Pointer, offset, unchecked((int)value));
        }

        internal uint ReadUInt32(int offset)
        {
            return unchecked((uint)Marshal.ReadInt32(Pointer, offset));
        }

        internal void WriteString(int offset, string value)
        {
            byte[] bytes = Encoding.Unicode.GetBytes(value ?? string.Empty);
            Marshal.Copy(bytes, 0, Pointer + offset, Math.Min(bytes.Length, UnicodeStringBytes - 2));
        }

        internal string ReadString(int offset)
        {
            byte[] bytes = new byte[UnicodeStringBytes];
            Marshal.Copy(Pointer + offset, bytes, 0, bytes.Length);
            string s = Encoding.Unicode.GetString(bytes);
            int end = s.IndexOf('\0');
            return end < 0 ? s : s.Substring(0, end);
        }

        public void Dispose()
        {
            Marshal.FreeHGlobal(Pointer);
        }
    }
}
