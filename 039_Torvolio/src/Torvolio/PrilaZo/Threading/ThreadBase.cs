/*
 * Runs background jobs on dedicated threads and relays their status to Windows Forms controls. A
 * ThreadBase subclass does the work in Run, calls Wait or CheckForStopEvent to honour stop
 * requests, and calls FireStatusTick to report. RunOuter wraps Run, records the final status and
 * always sets the stop-acknowledge event. A sink subscribes to a job's ticks, starts its thread,
 * posts each tick to its listener controls with BeginInvoke, and raises Done on a Stopped tick.
 * Stopping is cooperative through the events in ThreadBaseData, with Thread.Abort as the fallback,
 * and ThreadController disposes each sink on its Done.
 */
using System;
using System.Diagnostics;
using System.Threading;
using System.Windows.Forms;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PrilaZo.Threading
{
    public class ThreadBaseData : SharedData
    {

        public ManualResetEvent SignalStopRequest
        {
            get { return signalStopRequest; }
        }

        public ManualResetEvent SignalStopAcknowledge
        {
            get { return signalStopAcknowledge; }
        }

        /// <summary>
        /// Guarded by the shared lock because the worker writes it while sinks and the controller
        /// read it from other threads.
        /// </summary>
        public StatusTickEventArgs LastStatus
        {
            get
            {
                ReadLock();
                StatusTickEventArgs retVal = lastStatus;
                ReadRelease();
                return retVal;
            }
            set
            {
                WriteLock();
                lastStatus = value;
                WriteRelease();
            }
        }

        /// <summary>
        /// Stays Unknown until RunOuter records Running.
        /// </summary>
        private StatusTickEventArgs lastStatus = new StatusTickEventArgs(ThreadBaseState.Unknown);
        /// <summary>
        /// Both events start unset and are manual-reset, and nothing here resets them, so once set
        /// they stay set. The request is set by ThreadSinkBase.Stop and polled by ThreadBase.Wait;
        /// the acknowledge is set whenever RunOuter exits.
        /// </summary>
        private ManualResetEvent signalStopRequest = new ManualResetEvent(false);
        private ManualResetEvent signalStopAcknowledge = new ManualResetEvent(false);
    }

    /// <summary>
    /// Thrown by ThreadBase.Wait to unwind Run; RunOuter catches it and records a StopExit status.
    /// </summary>
    public class StopRequestException : BaseException
    {
        public StopRequestException() : base("Stop requested.")
        { }
    }

    public abstract class ThreadBase
    {
        public event StatusTickHandler eventStatusTick;

        public ThreadBaseData BaseData
        {
            get
            {
                return baseData;
            }
        }

        /// <summary>
        /// Abstract method that must be implemented by inherting classes
        /// </summary>
        /// <returns>int</returns>
        public abstract int Run();

        /// <summary>
        /// Entry point of the worker thread; Run's return value becomes the exit code of the
        /// Stopped status. That status is stored in LastStatus directly rather than through
        /// FireStatusTick, so sinks receive a Stopped tick, and raise Done, only when Run fires one
        /// itself. Any other exception leaves LastStatus at Running and escapes, after the finally
        /// block sets the acknowledge.
        /// </summary>
        public virtual void RunOuter()
        {
            try
            {
                baseData.LastStatus = new StatusTickEventArgs(ThreadBaseState.Running);

                int retCode = Run();

                baseData.LastStatus = new StatusTickEventArgs(ThreadBaseState.Stopped, retCode);
            }
            catch (StopRequestException)
            {
                baseData.LastStatus = new StatusTickEventArgs(ThreadBaseState.Stopped, StatusTickEventArgs.StopExit);
            }
            catch (ThreadAbortException)
            {
                // The runtime raises ThreadAbortException again at the end of this catch block;
                // the status is recorded first, and the finally block still runs.
                baseData.LastStatus = new StatusTickEventArgs(ThreadBaseState.Stopped, StatusTickEventArgs.AbortExit);
            }
            finally
            {
                // Setting the acknowledge on every exit lets Stop return true even for a job that
                // had already finished.
                baseData.SignalStopAcknowledge.Set();
            }
        }

        protected void CheckForStopEvent()
        {
            Wait(0);
        }

        /// <summary>
        /// Blocks up to timeToWait milliseconds and throws StopRequestException as soon as a stop
        /// has been requested, so Run can use it as an interruptible sleep. With 0 it only polls,
        /// which is what CheckForStopEvent does.
        /// </summary>
        protected void Wait(int timeToWait)
        {
            if (baseData.SignalStopRequest.WaitOne(timeToWait, false) == true)
            {
                throw new StopRequestException();
            }
        }

        protected void FireStatusTick(ThreadBaseState state)
        {
            StatusTickEventArgs args = new StatusTickEventArgs(state);
            FireStatusTick(args);
        }

        protected void FireStatusTick(ThreadBaseState state, int exitCode)
        {
            StatusTickEventArgs args = new StatusTickEventArgs(state, exitCode);
            FireStatusTick(args);
        }

        protected void FireStatusTick(StatusTickEventArgs args)
        {
            // LastStatus is updated before handlers run, and the handlers run synchronously on the
            // calling thread, normally the worker.
            baseData.LastStatus = args;
            StatusTickHandler handler = eventStatusTick;
            if (handler != null)
            {
                handler(args);
            }
        }

        private ThreadBaseData baseData = new ThreadBaseData();
    }

    /// <summary>
    /// signal-sink pairs
    /// </summary>
    public class ThreadController
    {
        /// <summary>
        /// Reads each registered sink's last status while holding the list lock and returns true at
        /// the first one that reports running.
        /// </summary>
        public bool AnyRunningThreads
        {
            get
            {
                // return true if there are any pairs
                // currently running
                lock (list)
                {
                    foreach (ThreadSinkBase ts in list)
                    {
                        if (ts.LastStatus.IsRunning())
                        {
                            return true;
                        }
                    }
                }
                return false;
            }
        }

        /// <summary>
        /// The controller subscribes to Done so it can dispose and forget the sink once its job
        /// reports Stopped.
        /// </summary>
        public void AddThreadSink(ThreadSinkBase threadSink)
        {
            threadSink.Done += Done;
            lock (list)
            {
                list.Add(threadSink);
            }
        }

        /// <summary>
        /// The list is copied under the lock, and the lock is released before the Terminate calls.
        /// Each Terminate may wait about twice the timeout, and Done handlers, which take the same
        /// lock, can remove sinks in the meantime.
        /// </summary>
        public void TerminateAllThreads(int timeout)
        {
            ThreadSinkBase[] sinks;
            lock (list)
            {
                sinks = new ThreadSinkBase[list.Count];
                list.CopyTo(sinks, 0);
            }
            foreach (ThreadSinkBase ts in sinks)
            {
                ts.Terminate(timeout);
            }
        }

        /// <summary>
        /// Runs on the thread that raised Done, normally the worker. Disposing the sink also
        /// disposes its job when the job implements IDisposable.
        /// </summary>
        private void Done(object sender, ThreadSinkEventArgs e)
        {
            ThreadSinkBase sink = sender as ThreadSinkBase;
            if (sink == null)
            {
                return;
            }

            sink.Done -= Done;
            sink.Dispose();
            lock (list)
            {
                list.Remove(sink);
            }
        }

        /// <summary>
        /// Holds sinks from AddThreadSink until their Done fires; every access is under a lock on
        /// the list itself.
        /// </summary>
        private readonly System.Collections.Generic.IList<ThreadSinkBase> list = new System.Collections.Generic.List<ThreadSinkBase>();
    }

    /// <summary>
    /// The fields are public and are guarded by callers taking the SharedData locks.
    /// </summary>
    public class ThreadSinkData : SharedData
    {
        public System.Windows.Forms.Control ownerForm = null;
        public StatusTickHandler ownerDelegate = null;
    }

    public class ThreadSink : ThreadSinkBase,
            ISingleListenerSink
    {
        public ThreadSink(ThreadBase baseThread) : base(baseThread)
        { }


        #region IDisposable Interface Members

        /// <summary>
        /// On explicit disposal an attached listener is cleared, which closes and disposes its
        /// control; the base class then disposes the job.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (!disposed)
                {
                    if (disposing)
                    {
                        if (null != sinkData)
                        {
                            if (null != sinkData.ownerForm ||
                                null != sinkData.ownerDelegate)
                            {
                                ClearListener();
                            }
                        }
                    }
                    disposed = true;
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        #endregion

        #region ISingleListenerSink Members

        /// <summary>
        /// Replaces any previous listener without closing it.
        /// </summary>
        public void SetListener(Control ownerForm, StatusTickHandler ownerDelegate)
        {
            sinkData.WriteLock();
            sinkData.ownerForm = ownerForm;
            sinkData.ownerDelegate = ownerDelegate;
            sinkData.WriteRelease();
        }

        /// <summary>
        /// A visible Form is closed first, and the control is then disposed unless it is already
        /// disposing or disposed. Any exception here is swallowed and leaves ownerForm as it was,
        /// while the delegate is always cleared.
        /// </summary>
        public void ClearListener()
        {
            sinkData.WriteLock();
            if (null != sinkData.ownerForm)
            {
                Form asForm = sinkData.ownerForm as Form;
                try
                {
                    if (null != asForm)
                    {
                        if (true == asForm.Visible)
                        {
                            asForm.Close();
                        }
                    }

                    if (false == sinkData.ownerForm.Disposing &&
                        false == sinkData.ownerForm.IsDisposed)
                    {
                        sinkData.ownerForm.Dispose();
                    }

                    sinkData.ownerForm = null;
                }
                catch
                {
                    ;
                }
            }
            sinkData.ownerDelegate = null;
            sinkData.WriteRelease();
        }

        #endregion

        /// <summary>
        /// Runs on the thread that fired the tick. When the job's progress data reports Aborted,
        /// the listener is dropped and a stop is requested, so the job's next Wait throws. The tick
        /// is posted only when both a control and a delegate are set. The finally block raises Done
        /// for every Stopped tick, even after a logged exception, passing the aborted flag read
        /// here.
        /// </summary>
        public override void FireStatusTick(StatusTickEventArgs args)
        {
            bool aborted = false;
            try
            {
                // check for abort
                IProgressDataProvider provider = BaseThread as IProgressDataProvider;
                if (provider != null)
                {
                    aborted = provider.ProgressData.Aborted;
                    if (true == aborted)
                    {
                        // clear out the thread-owner pairing
                        ClearListener();

                        // request a clean stop without waiting, since this
                        // runs on the job's own thread
                        Stop(0);
                    }
                }

                // just a single pairing (only one owner to update as opposed to multiple)
                sinkData.ReadLock();
                if ((sinkData.ownerForm != null) && (sinkData.ownerDelegate != null))
                {
                    DoEvent(sinkData.ownerForm, sinkData.ownerDelegate, args);
                }
                sinkData.ReadRelease();

                // permit the thread pairs to resume
                System.Threading.Thread.Sleep(0);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                if (args.State == ThreadBaseState.Stopped)
                {
                    // fire done event
                    FireDone(new ThreadSinkEventArgs(args, aborted));
                }
            }
        }

        private bool disposed;
        private readonly ThreadSinkData sinkData = new ThreadSinkData();
    }

    public abstract class ThreadSinkBase : IDisposable
    {
        public event ThreadSinkEventHandler Done;

        public abstract void FireStatusTick(StatusTickEventArgs args);

        /// <summary>
        /// A null job is accepted; the sink then receives no ticks, and Stop returns false.
        /// </summary>
        public ThreadSinkBase(ThreadBase baseThread)
        {
            this.baseThread = baseThread;
            if (null != this.baseThread)
            {
                this.baseThread.eventStatusTick += new StatusTickHandler(FireStatusTick);
            }
        }

        #region IDisposable Interface Members

        /// <summary>
        /// Disposes the job if it implements IDisposable and drops the reference; after that, Stop
        /// returns false and LastStatus can no longer be read.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    // dispose of the processing thread object
                    if (this.baseThread as IDisposable != null)
                    {
                        (this.baseThread as IDisposable).Dispose();
                    }

                    this.baseThread = null;
                }
            }
            disposed = true;
        }

        public void Dispose()
        {
            Dispose(true);
        }

        #endregion

        public ThreadBase BaseThread
        {
            get
            {
                return baseThread;
            }
        }

        public StatusTickEventArgs LastStatus
        {
            get
            {
                return baseThread.BaseData.LastStatus;
            }
        }

        public int AbortTerminateTimeout
        {
            get { return abortTerminateTimeout; }
            set { abortTerminateTimeout = value; }
        }

        /// <summary>
        /// starts the thread
        /// </summary>
        public void Start()
        {
            // Each call creates and starts a new thread running the job's RunOuter. Both its
            // culture and its UI culture are taken from Application.CurrentCulture.
            workerThreadStart = new ThreadStart(this.baseThread.RunOuter);
            workerThread = new Thread(workerThreadStart);
            workerThread.CurrentCulture = System.Windows.Forms.Application.CurrentCulture;
            workerThread.CurrentUICulture = System.Windows.Forms.Application.CurrentCulture;
            workerThread.Start();
        }

        /// <summary>
        /// sets the stop event requesting a clean termination from within the thread body
        /// </summary>
        public bool Stop(int timeout)
        {
            // Sets the request and waits up to timeout milliseconds for RunOuter to acknowledge,
            // and a timeout of 0 only checks. A false result means the job has not exited yet; the
            // request stays set.
            bool acknowledged = false;

            if (null != baseThread)
            {
                baseThread.BaseData.SignalStopRequest.Set();
                if (baseThread.BaseData.SignalStopAcknowledge.WaitOne(timeout, false))
                {
                    // thread acknowledged
                    acknowledged = true;
                }
            }
            return acknowledged;
        }

        public bool Abort(long timeout)
        {
            // Returns false without doing anything if Start was never called. Otherwise it aborts
            // the thread and polls LastStatus every 100 ms until the state is Stopped or timeout
            // milliseconds have passed. The loop always sleeps at least once, so even a timeout of
            // 0 waits 100 ms. Example: timeout 1000 allows about ten polls.
            bool aborted = false;
            if (null != workerThread)
            {
                workerThread.Abort();
                long endTicks, startTicks = DateTime.Now.Ticks / TimeSpan.TicksPerMillisecond;
                do
                {
                    Thread.Sleep(100);
                    aborted = (baseThread.BaseData.LastStatus.State == ThreadBaseState.Stopped);
                    endTicks = DateTime.Now.Ticks / TimeSpan.TicksPerMillisecond;
                } while ((false == aborted) && ((endTicks - startTicks) < timeout));
            }
            return aborted;
        }

        /// <summary>
        /// Aborted is set on the progress data first, so a FireStatusTick during the stop sees it
        /// and drops the listeners. Example with timeout 1000: up to one second of waiting for the
        /// acknowledge, then, if none arrives, an abort with about one more second of polling.
        /// </summary>
        public bool Terminate(int timeout)
        {
            // tell any progress control to shut down
            IProgressDataProvider provider = BaseThread as IProgressDataProvider;
            if (null != provider)
            {
                provider.ProgressData.Aborted = true;
            }

            bool terminated = false;
            // try to acknowledge
            if (Stop(timeout))
            {
                // terminate the thread
                terminated = true;
            }
            // abort
            else if (Abort(timeout))
            {
                terminated = true;
            }
            return terminated;
        }

        protected virtual void FireDone(ThreadSinkEventArgs e)
        {
            ThreadSinkEventHandler handler = Done;
            if (null != handler)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// BeginInvoke posts the call to the control's thread and returns without waiting.
        /// Failures, such as a control with no handle, are logged and not rethrown.
        /// </summary>
        protected static void DoEvent(Control form, Delegate formDelegate, StatusTickEventArgs args)
        {
            try
            {
                form.BeginInvoke(formDelegate, new object[] { args });
            }
            catch (Exception ex)
            {
                Logging.Log(null, "ThreadSinkBase.DoEvent", ex.ToString(), LoggingType.ExceptionCaught);
            }
        }

        /// <summary>
        /// Calls to this method are left out unless DEBUG is defined.
        /// </summary>
        [Conditional("DEBUG")]
        protected static void EchoThread()
        {
            Logging.Log(null, "ThreadSinkBase.EchoThread", "working [" + Thread.CurrentThread.Name + "]\n", LoggingType.Debug);
        }

        /// <summary>
        /// Milliseconds Terminate may be allowed by callers that use this setting.
        /// </summary>
        protected int abortTerminateTimeout = 1000;
        private ThreadBase baseThread;
        private ThreadStart workerThreadStart;
        private Thread workerThread;
        private bool disposed;
    }

    public class ThreadSinkExData : SharedData
    {
        /// <summary>
        /// Holds ThreadListener entries, duplicates included, and is guarded by the SharedData
        /// locks.
        /// </summary>
        public System.Collections.ArrayList listenerList = null;

        public ThreadSinkExData()
        {
            listenerList = new System.Collections.ArrayList();
        }
    }

    public class ThreadSinkEx : ThreadSinkBase,
            IMultiListenerSink
    {
        public ThreadSinkEx(ThreadBase baseThread) : base(baseThread)
        { }

        /// <summary>
        /// Appends without checking for an equal entry, so a pair added twice receives each tick
        /// twice.
        /// </summary>
        public void AddListener(Control ownerForm, StatusTickHandler ownerDelegate)
        {
            try
            {
                sinkData.WriteLock();
                sinkData.listenerList.Add(new ThreadListener(ownerForm, ownerDelegate));
                sinkData.WriteRelease();
            }
            catch (Exception ex)
            {
                Logging.Log(this, "AddListener", ex.ToString(), LoggingType.ExceptionCaught);
            }
        }

        /// <summary>
        /// Removes every entry equal to the given pair under ThreadListener.Equals. Example: a null
        /// delegate matches on the control alone, so RemoveListener(form, null) removes all of that
        /// control's listeners.
        /// </summary>
        public void RemoveListener(Control ownerForm, StatusTickHandler ownerDelegate)
        {
            try
            {
                sinkData.WriteLock();
                ThreadListener toSearch = new ThreadListener(ownerForm, ownerDelegate);
                int index;
                do
                {
                    index = sinkData.listenerList.IndexOf(toSearch);
                    if (-1 != index)
                    {
                        sinkData.listenerList.RemoveAt(index);
                    }
                }
                // remove all occurances of such
                while (-1 != index);
                sinkData.WriteRelease();
            }
            catch (Exception ex)
            {
                Logging.Log(this, "RemoveListener", ex.ToString(), LoggingType.ExceptionCaught);
            }
        }

        /// <summary>
        /// Same flow as ThreadSink.FireStatusTick, except that the tick is posted to every listener
        /// in list order. On abort the list is only emptied; the controls are neither closed nor
        /// disposed.
        /// </summary>
        public override void FireStatusTick(StatusTickEventArgs args)
        {
            bool aborted = false;
            try
            {
                // check for abort
                IProgressDataProvider provider = BaseThread as IProgressDataProvider;
                if (provider != null)
                {
                    aborted = provider.ProgressData.Aborted;
                    if (aborted == true)
                    {
                        // clear out all the thread-listener pairings
                        ClearListeners();

                        // request a clean stop without waiting, since this
                        // runs on the job's own thread
                        Stop(0);
                    }
                }

                sinkData.ReadLock();
                System.Collections.IEnumerator listeners = sinkData.listenerList.GetEnumerator();
                while (listeners.MoveNext())
                {
                    ThreadListener listener = (ThreadListener)listeners.Current;
                    DoEvent(listener.form, listener.formDelegate, args);
                }
                sinkData.ReadRelease();

                // permit the thread pairs to resume
                System.Threading.Thread.Sleep(0);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                if (args.State == ThreadBaseState.Stopped)
                {
                    // fire done event
                    FireDone(new ThreadSinkEventArgs(args, aborted));
                }
            }
        }

        internal struct ThreadListener
        {
            /// <summary>
            /// constructor
            /// </summary>
            /// <param name="form">form</param>
            /// <param name="formDelegate">delegate</param>
            public ThreadListener(Control form, StatusTickHandler formDelegate)
            {
                this.form = form;
                this.formDelegate = formDelegate;
            }

            /// <summary>
            /// method checks the equality of pair
            /// </summary>
            /// <param name="other">other pair</param>
            /// <returns>true if equal</returns>
            public override bool Equals(object other)
            {
                // The controls must be equal, and the delegates must also be equal when both are
                // set; a null delegate on either side matches any delegate. Delegate equality
                // compares target and method.
                bool retVal = false;

                if (this.form.Equals(((ThreadListener)other).form))
                {
                    if (null != formDelegate && null != ((ThreadListener)other).formDelegate)
                    {
                        if (((ThreadListener)other).formDelegate == formDelegate)
                        {
                            retVal = true;
                        }
                    }
                    else
                    {
                        retVal = true;
                    }
                }

                return retVal;
            }

            public override int GetHashCode()
            {
                return form.GetHashCode() ^ formDelegate.GetHashCode();
            }

            public System.Windows.Forms.Control form;
            public StatusTickHandler formDelegate;
        }

        /// <summary>
        /// Empties the list without closing or disposing any control.
        /// </summary>
        private void ClearListeners()
        {
            try
            {
                sinkData.WriteLock();
                sinkData.listenerList.Clear();
                sinkData.WriteRelease();
            }
            catch (Exception ex)
            {
                Logging.Log(this, "ClearListeners", ex.ToString(), LoggingType.ExceptionCaught);
            }
        }

        private readonly ThreadSinkExData sinkData = new ThreadSinkExData();
    }
}
