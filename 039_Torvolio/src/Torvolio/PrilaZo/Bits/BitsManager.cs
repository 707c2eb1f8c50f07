namespace Torvolio.PrilaZo.Bits
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Reflection;
    using System.Runtime.InteropServices;
    using System.Threading;

    /// <summary>
    /// Front of the background transfer service (BITS): creates download jobs, keeps the jobs it
    /// knows by their id, and turns the service's callbacks into events.
    /// </summary>
    public class BitsManager : IBackgroundCopyCallback
    {
        #region Private Constants
        /// <summary>
        /// Class id of the service's BackgroundCopyManager object.
        /// </summary>
        private static readonly Guid    BackgroundCopyManagerClassId = new Guid("4991D34B-80A1-4291-83B6-3328366B9097");
        private const int               ClassNotRegistered = unchecked((int)0x80040154);
        #endregion

        #region Private Members
        private IBackgroundCopyManager  _manager;
        private Dictionary<Guid, BitsJob> _jobs;
        #endregion

        #region Public Events
        public event EventHandler<BitsInterfaceNotificationEventArgs> OnInterfaceError;
        public event EventHandler<NotificationEventArgs>        OnJobAdded;
        public event EventHandler<NotificationEventArgs>        OnJobRemoved;
        public event EventHandler<NotificationEventArgs>        OnJobModified;
        public event EventHandler<NotificationEventArgs>        OnJobTransferred;
        public event EventHandler<ErrorNotificationEventArgs>   OnJobError;
        #endregion

        #region Construction

        /// <summary>
        /// Connects to the service; throws a COMException when it is not there.
        /// </summary>
        public BitsManager()
        {
            this._manager   = CreateBackgroundCopyManager();
            this._jobs      = new Dictionary<Guid, BitsJob>();
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// The jobs known from the last EnumJobs and the jobs created since, by id.
        /// </summary>
        public Dictionary<Guid, BitsJob> Jobs
        {
            get { return this._jobs; }
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Creates a job (suspended, without files) and raises OnJobAdded. Null when the service
        /// refused it and an OnInterfaceError handler took the failure.
        /// </summary>
        public BitsJob CreateJob(string displayName, JobType jobType)
        {
            BitsJob job = null;

            try
            {
                Guid                guid;
                IBackgroundCopyJob  backgroundCopyJob;

                this._manager.CreateJob(displayName, (BG_JOB_TYPE)jobType, out guid, out backgroundCopyJob);

                job = new BitsJob(this, backgroundCopyJob);
            }
            catch( COMException exp )
            {
                this.PublishException(null, exp);

                return null;
            }

            job.SetNotifications(this);

            lock ( this._jobs )
            {
                this._jobs[job.JobId] = job;
            }

            this.RaiseEvent(this.OnJobAdded, new NotificationEventArgs(job));

            return job;
        }

        /// <summary>
        /// Reads the service's job list again: jobs new to this manager are watched and raise
        /// OnJobAdded, jobs the service no longer has are dropped and raise OnJobRemoved.
        /// </summary>
        public void EnumJobs(JobOwner jobOwner)
        {
            List<BitsJob>               added   = new List<BitsJob>();
            List<BitsJob>               removed = new List<BitsJob>();
            Dictionary<Guid, BitsJob>   found   = new Dictionary<Guid, BitsJob>();

            try
            {
                IEnumBackgroundCopyJobs enumJobs;
                IBackgroundCopyJob      backgroundCopyJob;
                uint                    fetched;

                this._manager.EnumJobs((uint)jobOwner, out enumJobs);

                enumJobs.Next(1, out backgroundCopyJob, out fetched);
                while ( fetched == 1 )
                {
                    Guid    guid;
                    BitsJob job;

                    backgroundCopyJob.GetId(out guid);

                    lock ( this._jobs )
                    {
                        if ( !this._jobs.TryGetValue(guid, out job) )
                        {
                            job = new BitsJob(this, backgroundCopyJob);
                            added.Add(job);
                        }
                    }

                    found[guid] = job;

                    enumJobs.Next(1, out backgroundCopyJob, out fetched);
                }
            }
            catch( COMException exp )
            {
                this.PublishException(null, exp);

                return;
            }

            lock ( this._jobs )
            {
                foreach ( KeyValuePair<Guid, BitsJob> entry in this._jobs )
                {
                    if ( !found.ContainsKey(entry.Key) )
                        removed.Add(entry.Value);
                }

                this._jobs.Clear();
                foreach ( KeyValuePair<Guid, BitsJob> entry in found )
                    this._jobs.Add(entry.Key, entry.Value);
            }

            foreach ( BitsJob job in added )
            {
                job.SetNotifications(this);
                this.RaiseEvent(this.OnJobAdded, new NotificationEventArgs(job));
            }

            foreach ( BitsJob job in removed )
                this.RaiseEvent(this.OnJobRemoved, new NotificationEventArgs(job));
        }
        #endregion

        #region Internal Methods

        /// <summary>
        /// Reports a failed COM call through OnInterfaceError; throws it again when nobody listens.
        /// </summary>
        internal void PublishException(BitsJob job, COMException exp)
        {
            EventHandler<BitsInterfaceNotificationEventArgs> handler = this.OnInterfaceError;

            if ( handler == null )
                throw exp;

            string description = string.Empty;

            try
            {
                this._manager.GetErrorDescription(exp.ErrorCode, Convert.ToUInt32(Thread.CurrentThread.CurrentUICulture.LCID), out description);
            }
            catch( COMException )
            {
                // The service has no text for this code: the event carries the message only.
            }

            handler(this, new BitsInterfaceNotificationEventArgs(job, exp, description));
        }
        #endregion

        #region IBackgroundCopyCallback

        void IBackgroundCopyCallback.JobTransferred(IBackgroundCopyJob pJob)
        {
            BitsJob job = this.FindJob(pJob);

            if ( job != null )
                this.RaiseEvent(this.OnJobTransferred, new NotificationEventArgs(job));
        }

        void IBackgroundCopyCallback.JobError(IBackgroundCopyJob pJob, IBackgroundCopyError pError)
        {
            BitsJob job = this.FindJob(pJob);

            if ( job != null )
                this.RaiseEvent(this.OnJobError, new ErrorNotificationEventArgs(job, new BitsError(job, pError)));
        }

        void IBackgroundCopyCallback.JobModification(IBackgroundCopyJob pJob, uint dwReserved)
        {
            BitsJob job = this.FindJob(pJob);

            if ( job != null )
                this.RaiseEvent(this.OnJobModified, new NotificationEventArgs(job));
        }
        #endregion

        #region Private Methods

        private BitsJob FindJob(IBackgroundCopyJob backgroundCopyJob)
        {
            Guid    guid;
            BitsJob job;

            backgroundCopyJob.GetId(out guid);

            lock ( this._jobs )
            {
                this._jobs.TryGetValue(guid, out job);
            }

            return job;
        }

        private void RaiseEvent<T>(EventHandler<T> handler, T eventArgs) where T : EventArgs
        {
            if ( handler != null )
                handler(this, eventArgs);
        }

        /// <summary>
        /// There is no COM here: the service's object is the class that carries the manager's
        /// class id as its [Guid], found among the loaded assemblies and the assemblies beside
        /// this one. Without one the call fails as COM does for an unregistered class.
        /// </summary>
        private static IBackgroundCopyManager CreateBackgroundCopyManager()
        {
            foreach ( Assembly assembly in AppDomain.CurrentDomain.GetAssemblies() )
            {
                Type type = FindManagerType(assembly);
                if ( type != null )
                    return (IBackgroundCopyManager)Activator.CreateInstance(type);
            }

            string folder = Path.GetDirectoryName(typeof(BitsManager).Assembly.Location);
            foreach ( string file in Directory.GetFiles(folder, "*.dll") )
            {
                Assembly assembly;
                try
                {
                    assembly = Assembly.LoadFrom(file);
                }
                catch( Exception )
                {
                    continue;
                }

                Type type = FindManagerType(assembly);
                if ( type != null )
                    return (IBackgroundCopyManager)Activator.CreateInstance(type);
            }

            throw new COMException("Class not registered: " + BackgroundCopyManagerClassId.ToString("B"), ClassNotRegistered);
        }

        private static Type FindManagerType(Assembly assembly)
        {
            if ( assembly.IsDynamic )
                return null;

            Type[] types;
            try
            {
                types = assembly.GetExportedTypes();
            }
            catch( Exception )
            {
                return null;
            }

            foreach ( Type type in types )
            {
                if ( type.IsClass && !type.IsAbstract && !type.IsImport &&
                     typeof(IBackgroundCopyManager).IsAssignableFrom(type) &&
                     Attribute.IsDefined(type, typeof(GuidAttribute)) &&
                     (type.GUID == BackgroundCopyManagerClassId) )
                {
                    return type;
                }
            }

            return null;
        }
        #endregion
    }
}
