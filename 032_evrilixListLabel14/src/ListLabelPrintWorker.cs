using System;
using System.Threading;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Runs a preview or export job that the designer asks for on a worker thread. The thread
	/// prints through the designer print core (ListLabel.Core hands it to every thread but the
	/// creating one) into the control the designer gave; the state is 1 while the job runs and 0
	/// once it has ended.
	/// </summary>
	internal class ListLabelPrintWorker
	{
		private ListLabel parent;
		private DesignerPrintJobEventArgs eventArgs;
		private ManualResetEvent threadStarted = new ManualResetEvent(false);
		private volatile int threadState;

		public ListLabelPrintWorker(ListLabel parent)
		{
			this.parent = parent;
		}

		public void SetEventArgs(DesignerPrintJobEventArgs e)
		{
			eventArgs = e;
			threadStarted.Reset();
		}

		/// <summary>
		/// Thread procedure. An engine error ends the job; the designer reads the end from the
		/// state.
		/// </summary>
		public void Print()
		{
			threadState = 1;
			threadStarted.Set();
			try
			{
				LlPrintMode printMode = eventArgs.Function == LlDesignerPrintJob.StartExport ? LlPrintMode.Export : LlPrintMode.PreviewControl;
				LlCore core = parent.Core;
				if (printMode == LlPrintMode.PreviewControl)
					core.LlAssociatePreviewControl(eventArgs.ControlHandle, 1);
				parent.Print(eventArgs.UserParameter, parent.AutoProjectType, eventArgs.ProjectFileName, false, printMode, LlBoxType.None, IntPtr.Zero, string.Empty, false, core.TempPath);
			}
			catch (ListLabelException)
			{
			}
			finally
			{
				threadState = 0;
			}
		}

		public void WaitForThreadStart()
		{
			threadStarted.WaitOne();
		}

		/// <summary>
		/// Asks the running job to stop; the job ends at its next print call.
		/// </summary>
		public void Abort()
		{
			LlCore core = parent.InternalCore(true);
			if (threadState != 0 && core != null)
				core.LlPrintAbort();
		}

		/// <summary>
		/// The job finalizes itself when its print loop ends; nothing is left to do here.
		/// </summary>
		public void FinalizePrinting()
		{
		}

		public int GetThreadState()
		{
			return threadState;
		}
	}
}
