using System;
using System.ComponentModel;

namespace DraraLio
{
	/// <summary>
	/// Common part of the heat conduction models: the background worker that shows progress and
	/// cancels, the last exception and the progress events.
	/// </summary>
	[Serializable]
	public abstract class FemBaseStructure
	{
		/// <summary>
		/// Solver choice of the 3D models.
		/// </summary>
		public enum eSolveTyp
		{
			Standard = 0,
			Precondition = 1,
		}

		[NonSerialized]
		protected BackgroundWorker worker;

		[NonSerialized]
		protected DoWorkEventArgs doWorkEvent;

		[NonSerialized]
		protected Exception excepion;

		[NonSerialized]
		private MeFemThermEvents.OnCalculateEventHandler onCalculate;

		protected FemBaseStructure()
		{
		}

		protected FemBaseStructure(BackgroundWorker worker, DoWorkEventArgs doWorkEvent)
		{
			this.worker = worker;
			this.doWorkEvent = doWorkEvent;
		}

		/// <summary>
		/// A handler here gets the progress messages; without one they go to the worker.
		/// </summary>
		public event MeFemThermEvents.OnCalculateEventHandler OnCalculate
		{
			add { onCalculate += value; }
			remove { onCalculate -= value; }
		}

		/// <summary>
		/// The exception that ended the last read, assembly or solve; null after a success.
		/// </summary>
		public Exception Exception
		{
			get { return excepion; }
		}

		public abstract int CntNodes { get; }

		public abstract int CntElements { get; }

		protected void ReportStatus(string description, object data)
		{
			MeFemEventArgs args = new MeFemEventArgs(description, this, data);
			if (onCalculate != null)
			{
				onCalculate(args);
				return;
			}
			if (worker != null && worker.WorkerReportsProgress)
			{
				worker.ReportProgress(0, args);
			}
		}

		/// <summary>
		/// Throws FemExceptionCancelByUser once the worker has been asked to cancel.
		/// </summary>
		protected void StopIfCancelByUser()
		{
			if (worker != null && worker.CancellationPending)
			{
				if (doWorkEvent != null)
				{
					doWorkEvent.Cancel = true;
				}
				throw new FemExceptionCancelByUser();
			}
		}

		protected void ClearGCMemory()
		{
			GC.Collect();
			GC.WaitForPendingFinalizers();
			GC.Collect();
		}
	}
}
