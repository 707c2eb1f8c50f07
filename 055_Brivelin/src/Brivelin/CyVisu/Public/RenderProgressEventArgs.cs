using System;

namespace Brivelin.CyVisu.Public {
	/// <summary>
	/// The handler sets Abort to ask the renderer to stop; Progress runs from 0 at start to 1 at
	/// end.
	/// </summary>
	public class RenderProgressEventArgs : EventArgs	{
		/// <summary>
		/// Canceln des Renderns gewünscht
		/// </summary>
		public bool Abort;
		
		/// <summary>
		/// Aktueller Fortschritt 0..1 zwischen Start und Ende
		/// </summary>
		public double Progress;

		public RenderProgressEventArgs() {
		}
	}
}
