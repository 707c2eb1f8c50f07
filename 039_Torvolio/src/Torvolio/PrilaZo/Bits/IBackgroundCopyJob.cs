/*
 * Declares the COM job interface the wrapper uses to add files, suspend, resume, cancel or
 * complete a transfer, and to read its id, progress, state, name and priority.
 */
namespace Torvolio.PrilaZo.Bits
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// One transfer job of the BITS service. Only the methods this wrapper calls are declared.
    /// </summary>
    [ComImport]
    [Guid("37668D37-507E-4160-9316-26306D150B12")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IBackgroundCopyJob
    {
        /// <summary>
        /// Declaration order fixes each method's slot in the COM table, so moving or inserting a
        /// member changes which native method a call reaches.
        /// </summary>
        void AddFile([MarshalAs(UnmanagedType.LPWStr)] string RemoteUrl, [MarshalAs(UnmanagedType.LPWStr)] string LocalName);

        void Suspend();

        void Resume();

        void Cancel();

        void Complete();

        void GetId(out Guid pVal);

        void GetProgress(out BG_JOB_PROGRESS pVal);

        void GetState(out BG_JOB_STATE pVal);

        void GetDisplayName([MarshalAs(UnmanagedType.LPWStr)] out string pVal);

        void SetPriority(BG_JOB_PRIORITY Val);

        void GetPriority(out BG_JOB_PRIORITY pVal);

        void SetNotifyFlags(uint Val);

        /// <summary>
        /// Takes the callback object as IUnknown; the service then calls it for the events the
        /// flags set with SetNotifyFlags allow.
        /// </summary>
        void SetNotifyInterface([MarshalAs(UnmanagedType.IUnknown)] object Val);
    }
}
