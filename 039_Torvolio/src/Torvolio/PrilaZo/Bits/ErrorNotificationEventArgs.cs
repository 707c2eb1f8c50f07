namespace Torvolio.PrilaZo.Bits
{
    /// <summary>
    /// Names the job that ended in the error state and the error the service gave for it.
    /// </summary>
    public class ErrorNotificationEventArgs : NotificationEventArgs
    {
        #region Private Members
        private BitsError               _error;
        #endregion

        #region Construction

        internal ErrorNotificationEventArgs(BitsJob job, BitsError error)
            : base(job)
        {
            this._error = error;
        }
        #endregion

        #region Public Properties

        public BitsError Error
        {
            get { return this._error; }
        }
        #endregion
    }
}
