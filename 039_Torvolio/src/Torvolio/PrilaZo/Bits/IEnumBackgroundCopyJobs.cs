namespace Torvolio.PrilaZo.Bits
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Enumerator over the service's jobs, as IBackgroundCopyManager.EnumJobs returns it.
    /// </summary>
    [ComImport]
    [Guid("1AF4F612-3B71-466F-8F58-7B6F73AC57AD")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IEnumBackgroundCopyJobs
    {
        /// <summary>
        /// Fetches the next job; pceltFetched is 0 once the list is at its end.
        /// </summary>
        void Next(uint celt, [MarshalAs(UnmanagedType.Interface)] out IBackgroundCopyJob rgelt, out uint pceltFetched);
    }
}
