namespace Torvolio.PrilaZo.Bits
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A call into the service failed: the failure's message and HRESULT, the service's text for
    /// that HRESULT, and the job the call was made for (null for calls on the manager).
    /// </summary>
    public class BitsInterfaceNotificationEventArgs : NotificationEventArgs
    {
        #region Private Members
        private COMException            _exception;
        private string                  _description;
        #endregion

        #region Construction

        internal BitsInterfaceNotificationEventArgs(BitsJob job, COMException exception, string description)
            : base(job)
        {
            this._exception     = exception;
            this._description   = description;
        }
        #endregion

        #region Public Properties

        public string Message
        {
            get { return this._exception.Message; }
        }

        public int HResult
        {
            get { return this._exception.ErrorCode; }
        }

        public string Description
        {
            get { return this._description; }
        }
        #endregion
    }
}
