/*
 * Wraps one IBackgroundCopyError COM object that belongs to a BitsJob and exposes its parts as
 * properties. Every getter makes a fresh call to the COM object, so no value is cached and each
 * read crosses the interop boundary again. A COMException from any call is passed to the parent
 * job's ThrowBitsException. The getter's fallback value (empty string, null, UnknownError or 0) is
 * reached only if that method returns instead of throwing.
 */
namespace Torvolio.PrilaZo.Bits
{
    using System;
    using System.Threading;
    using System.Runtime.InteropServices;

    public class BitsError
    {
        #region Private Members
        private IBackgroundCopyError    _backgroundCopyError;
        private BitsJob                 _parent;
        #endregion

        #region Construction

        /// <summary>
        /// Only the COM error is null-checked. Parent is stored as given and is used both to wrap
        /// files and to report COM failures.
        /// </summary>
        internal BitsError(BitsJob parent, IBackgroundCopyError backgroundCopyError)
        {
            if ( backgroundCopyError == null )
                throw new ArgumentNullException("IBackgroundCopyError");

            this._backgroundCopyError   = backgroundCopyError;
            this._parent                = parent;
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// Error description.
        /// </summary>
        public string Description
        {
            get
            {
                string description = string.Empty;

                try 
                {
                    // The description is requested in the language of the current thread's UI
                    // culture, so the same error can read differently on threads with different
                    // cultures.
                    this._backgroundCopyError.GetErrorDescription(Convert.ToUInt32(Thread.CurrentThread.CurrentUICulture.LCID), out description);

                }
                catch( COMException exp )
                {
                    this._parent.ThrowBitsException(exp);
                }

                return description;
            }
        }

        /// <summary>
        /// Error context.
        /// </summary>
        public string ContextDescription
        {
            get
            {
                string description = string.Empty;

                try 
                {
                    this._backgroundCopyError.GetErrorContextDescription(Convert.ToUInt32(Thread.CurrentThread.CurrentUICulture.LCID), out description);

                }
                catch( COMException exp )
                {
                    this._parent.ThrowBitsException(exp);
                }

                return description;
            }
        }

        /// <summary>
        /// Returns job transfer protocol.
        /// </summary>
        public string Protocol
        {
            get
            {
                string protocol = string.Empty;

                try 
                {
                    this._backgroundCopyError.GetProtocol(out protocol);

                }
                catch( COMException exp )
                {
                    this._parent.ThrowBitsException(exp);
                }

                return protocol;
            }
        }
        
        /// <summary>
        /// File.
        /// </summary>
        public BitsFile File
        {
            get
            {
                try
                {
                    IBackgroundCopyFile backgroundCopyFile = null;

                    this._backgroundCopyError.GetFile(out backgroundCopyFile);

                    // Each read builds a new BitsFile around the file interface returned for this
                    // error, sharing the same parent job.
                    return new BitsFile(_parent, backgroundCopyFile);
                }
                catch( COMException exp )
                {
                    this._parent.ThrowBitsException(exp);
                }

                return null;
            }
        }

        /// <summary>
        /// Context.
        /// </summary>
        public ErrorContext ErrorContext
        {
            get
            {
                try
                {
                    BG_ERROR_CONTEXT context   = 0;
                    int              errorCode = 0;

                    // GetError yields both the context and the code. This getter keeps only the
                    // context, and ErrorCode makes its own separate call to get the code.
                    this._backgroundCopyError.GetError(out context, out errorCode);

                    // The cast maps by numeric value, so it relies on ErrorContext using the same
                    // numbers as BG_ERROR_CONTEXT.
                    return (ErrorContext)context;
                }
                catch( COMException exp )
                {
                    this._parent.ThrowBitsException(exp);
                }

                return ErrorContext.UnknownError;
            }
        }

        /// <summary>
        /// Error code.
        /// </summary>
        public int ErrorCode
        {
            get
            {
                BG_ERROR_CONTEXT context   = 0;
                int              errorCode = 0;

                try
                {
                    this._backgroundCopyError.GetError(out context, out errorCode);

                    return errorCode;
                }
                catch( COMException exp )
                {
                    this._parent.ThrowBitsException(exp);
                }

                // Reached only when ThrowBitsException returns after a COM failure.
                return errorCode;
            }
        }
        #endregion
    }
}
