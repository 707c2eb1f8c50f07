/*
 * Carries the BitsJob a notification is about; ErrorNotificationEventArgs extends it with the
 * error.
 */
namespace Torvolio.PrilaZo.Bits
{
    using System;

    /// <summary>
    /// Names the job a BitsManager notification is about.
    /// </summary>
    public class NotificationEventArgs : EventArgs
    {
        #region Private Members
        private BitsJob                 _job;
        #endregion

        #region Construction

        /// <summary>
        /// Internal, so only this assembly can create the arguments; the job is stored as passed,
        /// null included.
        /// </summary>
        internal NotificationEventArgs(BitsJob job)
        {
            this._job = job;
        }
        #endregion

        #region Public Properties

        public BitsJob Job
        {
            get { return this._job; }
        }
        #endregion
    }
}
