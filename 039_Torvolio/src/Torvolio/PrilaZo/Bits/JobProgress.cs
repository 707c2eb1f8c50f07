namespace Torvolio.PrilaZo.Bits
{
    /// <summary>
    /// Bytes of a job, total and transferred, as read from the service when the job's Progress
    /// was read. A total of ulong.MaxValue means the size is not known yet.
    /// </summary>
    public class JobProgress
    {
        #region Private Members
        private BG_JOB_PROGRESS         _progress;
        #endregion

        #region Construction

        internal JobProgress(BG_JOB_PROGRESS progress)
        {
            this._progress = progress;
        }
        #endregion

        #region Public Properties

        public ulong BytesTotal
        {
            get { return this._progress.BytesTotal; }
        }

        public ulong BytesTransferred
        {
            get { return this._progress.BytesTransferred; }
        }
        #endregion
    }
}
