namespace Torvolio.PrilaZo.Threading
{
    using System;

    /// <summary>
    /// The state of a worker thread (<see cref="ThreadBase"/>) as told to its listeners, with the
    /// exit code once it has stopped.
    /// </summary>
    public class StatusTickEventArgs : EventArgs
    {
        /// <summary>Exit code of a thread that ended on a stop request.</summary>
        public const int StopExit = -1;

        /// <summary>Exit code of a thread that was aborted.</summary>
        public const int AbortExit = -2;

        public StatusTickEventArgs(ThreadBaseState state)
            : this(state, 0)
        {
        }

        public StatusTickEventArgs(ThreadBaseState state, int exitCode)
        {
            this.state = state;
            this.exitCode = exitCode;
        }

        /// <summary>Gets the state of the thread.</summary>
        public ThreadBaseState State
        {
            get { return this.state; }
        }

        /// <summary>Gets the exit code (the result of Run, <see cref="StopExit"/> or <see cref="AbortExit"/>).</summary>
        public int ExitCode
        {
            get { return this.exitCode; }
        }

        /// <summary>Tells whether the thread is running.</summary>
        public bool IsRunning()
        {
            return this.state == ThreadBaseState.Running;
        }

        private readonly ThreadBaseState state;
        private readonly int exitCode;
    }
}
