namespace Torvolio.PrilaZo.Bits
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Wraps one IBackgroundCopyJob. Each property queries the COM object on every read; a failed
    /// call is handed to the manager, which reports it through OnInterfaceError.
    /// </summary>
    public class BitsJob
    {
        #region Private Constants
        // BG_NOTIFY_* flags: the callbacks the manager asks the service for.
        private const uint              NotifyJobTransferred    = 0x0001;
        private const uint              NotifyJobError          = 0x0002;
        private const uint              NotifyJobModification   = 0x0008;
        #endregion

        #region Private Members
        private IBackgroundCopyJob      _job;
        private BitsManager             _manager;
        private Guid                    _guid;
        #endregion

        #region Construction

        internal BitsJob(BitsManager manager, IBackgroundCopyJob job)
        {
            if ( job == null )
                throw new ArgumentNullException("IBackgroundCopyJob");

            this._manager   = manager;
            this._job       = job;
            this._job.GetId(out this._guid);
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// Id the service gave the job.
        /// </summary>
        public Guid JobId
        {
            get { return this._guid; }
        }

        public string DisplayName
        {
            get
            {
                string displayName = string.Empty;

                try
                {
                    this._job.GetDisplayName(out displayName);
                }
                catch( COMException exp )
                {
                    this.ThrowBitsException(exp);
                }

                return displayName;
            }
        }

        public JobState State
        {
            get
            {
                BG_JOB_STATE state = BG_JOB_STATE.BG_JOB_STATE_QUEUED;

                try
                {
                    this._job.GetState(out state);
                }
                catch( COMException exp )
                {
                    this.ThrowBitsException(exp);
                }

                return (JobState)state;
            }
        }

        public JobPriority Priority
        {
            get
            {
                BG_JOB_PRIORITY priority = BG_JOB_PRIORITY.BG_JOB_PRIORITY_NORMAL;

                try
                {
                    this._job.GetPriority(out priority);
                }
                catch( COMException exp )
                {
                    this.ThrowBitsException(exp);
                }

                return (JobPriority)priority;
            }
            set
            {
                try
                {
                    this._job.SetPriority((BG_JOB_PRIORITY)value);
                }
                catch( COMException exp )
                {
                    this.ThrowBitsException(exp);
                }
            }
        }

        /// <summary>
        /// Bytes of the job, total and transferred, read now.
        /// </summary>
        public JobProgress Progress
        {
            get
            {
                BG_JOB_PROGRESS progress = new BG_JOB_PROGRESS();

                try
                {
                    this._job.GetProgress(out progress);
                }
                catch( COMException exp )
                {
                    this.ThrowBitsException(exp);
                }

                return new JobProgress(progress);
            }
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Adds a file to transfer: remote URL and local file name. False when the service
        /// refused it.
        /// </summary>
        public bool AddFile(string remoteName, string localName)
        {
            try
            {
                this._job.AddFile(remoteName, localName);

                return true;
            }
            catch( COMException exp )
            {
                this.ThrowBitsException(exp);
            }

            return false;
        }

        public void Suspend()
        {
            try
            {
                this._job.Suspend();
            }
            catch( COMException exp )
            {
                this.ThrowBitsException(exp);
            }
        }

        public void Resume()
        {
            try
            {
                this._job.Resume();
            }
            catch( COMException exp )
            {
                this.ThrowBitsException(exp);
            }
        }

        public void Cancel()
        {
            try
            {
                this._job.Cancel();
            }
            catch( COMException exp )
            {
                this.ThrowBitsException(exp);
            }
        }

        /// <summary>
        /// Ends a transferred job: the service puts its files in place under their local names.
        /// </summary>
        public void Complete()
        {
            try
            {
                this._job.Complete();
            }
            catch( COMException exp )
            {
                this.ThrowBitsException(exp);
            }
        }
        #endregion

        #region Internal Members

        internal IBackgroundCopyJob Interface
        {
            get { return this._job; }
        }

        /// <summary>
        /// Asks the service to call the manager when the job is transferred, fails or changes.
        /// </summary>
        internal void SetNotifications(IBackgroundCopyCallback callback)
        {
            try
            {
                this._job.SetNotifyInterface(callback);
                this._job.SetNotifyFlags(NotifyJobTransferred | NotifyJobError | NotifyJobModification);
            }
            catch( COMException exp )
            {
                this.ThrowBitsException(exp);
            }
        }

        /// <summary>
        /// Hands a failed COM call to the manager: it raises OnInterfaceError, or throws the
        /// exception again when nobody listens.
        /// </summary>
        internal void ThrowBitsException(COMException exp)
        {
            this._manager.PublishException(this, exp);
        }
        #endregion
    }
}
