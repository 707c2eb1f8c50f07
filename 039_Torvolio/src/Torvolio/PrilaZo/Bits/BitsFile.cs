/*
 * Keeps one COM file object together with the BitsJob that owns it; only the file object is
 * required.
 */
namespace Torvolio.PrilaZo.Bits
{
    using System;

    /// <summary>
    /// Wraps one IBackgroundCopyFile of a job, as a BitsError names it.
    /// </summary>
    public class BitsFile
    {
        #region Private Members
        private IBackgroundCopyFile     _backgroundCopyFile;
        private BitsJob                 _parent;
        #endregion

        #region Construction

        internal BitsFile(BitsJob parent, IBackgroundCopyFile backgroundCopyFile)
        {
            // A null file object throws ArgumentNullException before either field is set. A null
            // parent is accepted as given.
            if ( backgroundCopyFile == null )
                throw new ArgumentNullException("IBackgroundCopyFile");

            this._backgroundCopyFile    = backgroundCopyFile;
            this._parent                = parent;
        }
        #endregion
    }
}
