// Stand-in for the Windows background transfer service (BITS): its manager object, found by the
// service's class id. It keeps the jobs of this process; they transfer local files only.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Torvolio.PrilaZo.Bits;

namespace BitsService
{
    [Guid("4991D34B-80A1-4291-83B6-3328366B9097")]
    public class BackgroundCopyManager : IBackgroundCopyManager
    {
        internal const int E_NOTIMPL = unchecked((int)0x80004001);
        internal const int E_INVALIDARG = unchecked((int)0x80070057);
        internal const int BG_E_INVALID_STATE = unchecked((int)0x80200002);
        internal const int BG_E_EMPTY = unchecked((int)0x80200003);
        internal const int BG_E_NETWORK_DISCONNECTED = unchecked((int)0x80200010);

        private const uint EnumAllUsers = 0x0001;

        /// <summary>The service's jobs, shared by every manager object of the process.</summary>
        private static readonly List<BackgroundCopyJob> jobs = new List<BackgroundCopyJob>();

        public void CreateJob(string DisplayName, BG_JOB_TYPE Type, out Guid pJobId, out IBackgroundCopyJob ppJob)
        {
            if (Type != BG_JOB_TYPE.BG_JOB_TYPE_DOWNLOAD)
            {
                throw new COMException("This transfer service makes download jobs only.", E_NOTIMPL);
            }
            BackgroundCopyJob job = new BackgroundCopyJob(DisplayName, Environment.UserName);
            lock (jobs)
            {
                jobs.Add(job);
            }
            pJobId = job.Id;
            ppJob = job;
        }

        public void EnumJobs(uint dwFlags, out IEnumBackgroundCopyJobs ppenum)
        {
            List<IBackgroundCopyJob> list = new List<IBackgroundCopyJob>();
            lock (jobs)
            {
                foreach (BackgroundCopyJob job in jobs)
                {
                    // Any caller gets the all-users flag here. The Windows service refuses that
                    // flag with access denied unless the caller is an administrator.
                    if ((dwFlags & EnumAllUsers) != 0 || job.Owner == Environment.UserName)
                    {
                        list.Add(job);
                    }
                }
            }
            ppenum = new JobEnumerator(list);
        }

        public void GetErrorDescription(int hResult, uint LanguageId, out string pErrorDescription)
        {
            // LanguageId is ignored. Describe gives fixed English text for the service's own codes
            // and the system's message for any other code, whatever language is asked for.
            pErrorDescription = Describe(hResult);
        }

        /// <summary>Text of an error code: the service's own codes, else the system's text.</summary>
        internal static string Describe(int hResult)
        {
            switch (hResult)
            {
                case BG_E_INVALID_STATE:
                    return "The requested action is not allowed in the current job state.";
                case BG_E_EMPTY:
                    return "There are no files attached to this job.";
                case BG_E_NETWORK_DISCONNECTED:
                    return "No network connection is available; the server cannot be reached.";
                case E_NOTIMPL:
                    return "Not implemented.";
                default:
                    Exception exception = Marshal.GetExceptionForHR(hResult);
                    return exception != null ? exception.Message : string.Empty;
            }
        }

        /// <summary>Removes a cancelled or completed job from the service.</summary>
        internal static void Remove(BackgroundCopyJob job)
        {
            lock (jobs)
            {
                jobs.Remove(job);
            }
        }
    }
}
