// Stand-in for the Windows background transfer service (BITS): one transfer job. Resume queues the
// transfer on a pool thread; a local file (path or file: URL on this machine) is copied, anything
// else would need a network connection, which this service never opens, so the job ends in the
// error state with a transport error (BITS holds that as a transient error until its no-progress
// timeout; here no connection can ever come, so the job fails at once).
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using Torvolio.PrilaZo.Bits;

namespace BitsService
{
    public class BackgroundCopyJob : IBackgroundCopyJob
    {
        private const uint NotifyTransferred = 0x0001;
        private const uint NotifyError = 0x0002;
        private const uint NotifyDisable = 0x0004;
        private const uint NotifyModification = 0x0008;
        private const int ErrorFileNotFound = unchecked((int)0x80070002);

        private readonly object sync = new object();
        private readonly List<BackgroundCopyFile> files = new List<BackgroundCopyFile>();
        private readonly string displayName;
        private BG_JOB_STATE state = BG_JOB_STATE.BG_JOB_STATE_SUSPENDED;
        private BG_JOB_PRIORITY priority = BG_JOB_PRIORITY.BG_JOB_PRIORITY_NORMAL;
        private BackgroundCopyError error;
        private IBackgroundCopyCallback callback;
        private uint notifyFlags = NotifyTransferred | NotifyError;
        /// <summary>Counts resumes and suspends, so a transfer started before one stops.</summary>
        private int run;

        internal BackgroundCopyJob(string displayName, string owner)
        {
            this.displayName = displayName;
            Owner = owner;
            Id = Guid.NewGuid();
        }

        internal Guid Id { get; private set; }

        internal string Owner { get; private set; }

        public void AddFile(string RemoteUrl, string LocalName)
        {
            if (string.IsNullOrEmpty(RemoteUrl) || string.IsNullOrEmpty(LocalName) || !Path.IsPathRooted(LocalName))
            {
                throw new COMException(BackgroundCopyManager.Describe(BackgroundCopyManager.E_INVALIDARG), BackgroundCopyManager.E_INVALIDARG);
            }
            lock (sync)
            {
                if (IsFinal(state) || state == BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED)
                {
                    ThrowInvalidState();
                }
                files.Add(new BackgroundCopyFile(RemoteUrl, LocalName));
            }
        }

        public void Suspend()
        {
            lock (sync)
            {
                if (IsFinal(state) || state == BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED)
                {
                    ThrowInvalidState();
                }
                if (state == BG_JOB_STATE.BG_JOB_STATE_SUSPENDED)
                {
                    return;
                }
                state = BG_JOB_STATE.BG_JOB_STATE_SUSPENDED;
                run++;
            }
            Notify(NotifyModification, c => c.JobModification(this, 0));
        }

        public void Resume()
        {
            int thisRun;
            lock (sync)
            {
                if (IsFinal(state) || state == BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED)
                {
                    ThrowInvalidState();
                }
                if (state != BG_JOB_STATE.BG_JOB_STATE_SUSPENDED && state != BG_JOB_STATE.BG_JOB_STATE_ERROR &&
                    state != BG_JOB_STATE.BG_JOB_STATE_TRANSIENT_ERROR)
                {
                    return;
                }
                if (files.Count == 0)
                {
                    throw new COMException(BackgroundCopyManager.Describe(BackgroundCopyManager.BG_E_EMPTY), BackgroundCopyManager.BG_E_EMPTY);
                }
                state = BG_JOB_STATE.BG_JOB_STATE_QUEUED;
                error = null;
                thisRun = ++run;
            }
            Notify(NotifyModification, c => c.JobModification(this, 0));
            ThreadPool.QueueUserWorkItem(delegate { Transfer(thisRun); });
        }

        public void Cancel()
        {
            lock (sync)
            {
                if (IsFinal(state))
                {
                    ThrowInvalidState();
                }
                state = BG_JOB_STATE.BG_JOB_STATE_CANCELLED;
                run++;
                foreach (BackgroundCopyFile file in files)
                {
                    DeleteTemporary(file);
                }
            }
            BackgroundCopyManager.Remove(this);
        }

        public void Complete()
        {
            lock (sync)
            {
                if (state != BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED)
                {
                    ThrowInvalidState();
                }
                foreach (BackgroundCopyFile file in files)
                {
                    if (File.Exists(file.LocalName))
                    {
                        File.Delete(file.LocalName);
                    }
                    File.Move(file.TemporaryName, file.LocalName);
                }
                state = BG_JOB_STATE.BG_JOB_STATE_ACKNOWLEDGED;
            }
            BackgroundCopyManager.Remove(this);
        }

        public void GetId(out Guid pVal)
        {
            pVal = Id;
        }

        public void GetProgress(out BG_JOB_PROGRESS pVal)
        {
            lock (sync)
            {
                pVal = new BG_JOB_PROGRESS();
                pVal.FilesTotal = (uint)files.Count;
                foreach (BackgroundCopyFile file in files)
                {
                    if (file.Completed)
                    {
                        pVal.FilesTransferred++;
                    }
                    pVal.BytesTransferred += file.BytesTransferred;
                    pVal.BytesTotal = (file.BytesTotal == ulong.MaxValue || pVal.BytesTotal == ulong.MaxValue) ?
                        ulong.MaxValue : pVal.BytesTotal + file.BytesTotal;
                }
            }
        }

        public void GetState(out BG_JOB_STATE pVal)
        {
            lock (sync)
            {
                pVal = state;
            }
        }

        public void GetDisplayName(out string pVal)
        {
            pVal = displayName;
        }

        public void SetPriority(BG_JOB_PRIORITY Val)
        {
            lock (sync)
            {
                // The priority is only stored. Transfer never reads it, and a job starts as soon
                // as it is resumed, whereas the Windows service orders jobs by their priority.
                priority = Val;
            }
        }

        public void GetPriority(out BG_JOB_PRIORITY pVal)
        {
            lock (sync)
            {
                pVal = priority;
            }
        }

        public void SetNotifyFlags(uint Val)
        {
            lock (sync)
            {
                notifyFlags = Val;
            }
        }

        public void SetNotifyInterface(object Val)
        {
            lock (sync)
            {
                callback = Val as IBackgroundCopyCallback;
            }
        }

        /// <summary>
        /// Moves the job's files, one after the other, as long as the job is not suspended or
        /// cancelled meanwhile (run changes then).
        /// </summary>
        private void Transfer(int thisRun)
        {
            if (!SetState(thisRun, BG_JOB_STATE.BG_JOB_STATE_CONNECTING))
            {
                return;
            }
            Notify(NotifyModification, c => c.JobModification(this, 0));

            BackgroundCopyFile[] pending;
            lock (sync)
            {
                pending = files.FindAll(f => !f.Completed).ToArray();
            }
            foreach (BackgroundCopyFile file in pending)
            {
                Uri uri;
                bool local = Uri.TryCreate(file.RemoteName, UriKind.Absolute, out uri) && uri.IsFile && !uri.IsUnc;
                string protocol = (uri != null) ? uri.Scheme : string.Empty;
                if (!local)
                {
                    Fail(thisRun, BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_GENERAL_TRANSPORT, BackgroundCopyManager.BG_E_NETWORK_DISCONNECTED, file, protocol);
                    return;
                }
                string source = uri.LocalPath;
                if (!File.Exists(source))
                {
                    Fail(thisRun, BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_REMOTE_FILE, ErrorFileNotFound, file, protocol);
                    return;
                }
                lock (sync)
                {
                    file.BytesTotal = (ulong)new FileInfo(source).Length;
                }
                if (!SetState(thisRun, BG_JOB_STATE.BG_JOB_STATE_TRANSFERRING))
                {
                    return;
                }
                Notify(NotifyModification, c => c.JobModification(this, 0));
                try
                {
                    // The whole file is copied in one call, so BytesTransferred jumps from zero to
                    // the full size and GetProgress shows nothing in between. The Windows service
                    // reports progress as the data arrives.
                    File.Copy(source, file.TemporaryName, true);
                }
                catch (Exception e)
                {
                    Fail(thisRun, BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_LOCAL_FILE, e.HResult, file, protocol);
                    return;
                }
                lock (sync)
                {
                    file.BytesTransferred = file.BytesTotal;
                    file.Completed = true;
                }
            }

            if (SetState(thisRun, BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED))
            {
                Notify(NotifyTransferred, c => c.JobTransferred(this));
            }
        }

        private void Fail(int thisRun, BG_ERROR_CONTEXT context, int code, BackgroundCopyFile file, string protocol)
        {
            BackgroundCopyError newError = new BackgroundCopyError(context, code, file, protocol);
            lock (sync)
            {
                if (run != thisRun)
                {
                    return;
                }
                error = newError;
                state = BG_JOB_STATE.BG_JOB_STATE_ERROR;
            }
            Notify(NotifyError, c => c.JobError(this, newError));
        }

        /// <summary>Sets the state unless the job was suspended, resumed or cancelled meanwhile.</summary>
        private bool SetState(int thisRun, BG_JOB_STATE newState)
        {
            lock (sync)
            {
                if (run != thisRun)
                {
                    return false;
                }
                state = newState;
                return true;
            }
        }

        /// <summary>Calls the job's notification interface if its flags ask for this call.</summary>
        private void Notify(uint flag, Action<IBackgroundCopyCallback> call)
        {
            IBackgroundCopyCallback target;
            lock (sync)
            {
                target = ((notifyFlags & flag) != 0 && (notifyFlags & NotifyDisable) == 0) ? callback : null;
            }
            if (target == null)
            {
                return;
            }
            try
            {
                call(target);
            }
            catch (Exception)
            {
                // The service does not care whether the receiver handled the notification.
            }
        }

        private static bool IsFinal(BG_JOB_STATE state)
        {
            return state == BG_JOB_STATE.BG_JOB_STATE_ACKNOWLEDGED || state == BG_JOB_STATE.BG_JOB_STATE_CANCELLED;
        }

        private static void ThrowInvalidState()
        {
            throw new COMException(BackgroundCopyManager.Describe(BackgroundCopyManager.BG_E_INVALID_STATE), BackgroundCopyManager.BG_E_INVALID_STATE);
        }

        private static void DeleteTemporary(BackgroundCopyFile file)
        {
            try
            {
                if (File.Exists(file.TemporaryName))
                {
                    File.Delete(file.TemporaryName);
                }
            }
            catch (IOException)
            {
                // A temporary file still in use stays behind, as with the service.
            }
        }
    }
}
