using System;

namespace Torvolio.CyVisu.Public
{
	/// <summary>
	/// EventArgs for a progression event. The SceneManager does not throw progression
	/// events, but the subclasses do. You can for example show a progress bar during
	/// point cloud registration, which needs much time.
	/// </summary>
	public class RenderProgressEventArgs : EventArgs
	{		
		#region Properties ---------------------------------------------------------------

		/// <summary>
		/// Boolean which indicates if the ProgressForm should abort calculating
		/// This is done by pressing "cancel", or whatever other form of abortation is implemented
		/// </summary>
		public bool Abort;

		/// <summary>
		/// Percentage value of the progress. (value between 0 and 100). Do NOT use the
		/// values of this object in a MultiThreading-Environment (you can use it to tidy
		/// up the source code while experimenting, but you must set up thread-save-variables
		/// then at all means)
		/// </summary>
		public double Progress;
		#endregion Properties ---------------------------------------------------------------
	}
}
