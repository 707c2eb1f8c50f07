namespace Torvolio.PrilaZo.Threading
{
    using System.Threading;

    /// <summary>
    /// Base of data shared between a worker thread and its listeners: every read and write of
    /// a field goes under one lock of the instance. The lock may be taken again by the thread
    /// that holds it.
    /// </summary>
    public class SharedData
    {
        /// <summary>Takes the lock for reading.</summary>
        public void ReadLock()
        {
            Monitor.Enter(this.syncRoot);
        }

        /// <summary>Releases a lock taken by <see cref="ReadLock"/>.</summary>
        public void ReadRelease()
        {
            Monitor.Exit(this.syncRoot);
        }

        /// <summary>Takes the lock for writing.</summary>
        public void WriteLock()
        {
            Monitor.Enter(this.syncRoot);
        }

        /// <summary>Releases a lock taken by <see cref="WriteLock"/>.</summary>
        public void WriteRelease()
        {
            Monitor.Exit(this.syncRoot);
        }

        /// <summary>Returns a copy of the field, read under the lock.</summary>
        protected T LockedCopy<T>(ref T field)
        {
            this.ReadLock();
            try
            {
                return field;
            }
            finally
            {
                this.ReadRelease();
            }
        }

        /// <summary>Sets the field to the value, under the lock.</summary>
        protected void LockedSet<T>(ref T field, ref T value)
        {
            this.WriteLock();
            try
            {
                field = value;
            }
            finally
            {
                this.WriteRelease();
            }
        }

        private readonly object syncRoot = new object();
    }
}
