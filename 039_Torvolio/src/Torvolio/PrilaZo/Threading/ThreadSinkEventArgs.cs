/*
 * Holds read-only event data: a status snapshot together with a flag saying whether the run was
 * aborted. Both values are set once in the constructor and afterwards can only be read through the
 * two getters.
 */
#region Using Directives

using System;
using System.Runtime.CompilerServices;

#endregion

namespace Torvolio.PrilaZo.Threading
{
    /// <summary>
    /// Provides event data for the Aborted-Event of a ThreadSink-instance.
    /// </summary>
    public class ThreadSinkEventArgs : EventArgs
    {
        #region Construct/initialize/destruct
        
        /// <summary>
        /// statusArgs is stored as given, with no null check, so a null value comes back unchanged
        /// from StatusEventArgs.
        /// </summary>
        public ThreadSinkEventArgs(StatusTickEventArgs statusArgs, bool aborted)
        {
            this.mStatusArgs = statusArgs;
            this.mAborted = aborted;
        }

        #endregion

        #region Properties

        public StatusTickEventArgs StatusEventArgs
        {
            get { return (this.mStatusArgs); }
        }

        public bool Aborted
        {
            get { return (this.mAborted); }
        }
        #endregion

        #region Members

        private readonly StatusTickEventArgs mStatusArgs;
        private readonly bool mAborted;

        #endregion
    }
}
