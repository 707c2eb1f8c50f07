namespace Torvolio.PrilaZo.Bits
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Bytes and files of a job, total and transferred. A total of ulong.MaxValue means the size
    /// is not known yet.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BG_JOB_PROGRESS
    {
        public ulong BytesTotal;
        public ulong BytesTransferred;
        public uint FilesTotal;
        public uint FilesTransferred;
    }
}
