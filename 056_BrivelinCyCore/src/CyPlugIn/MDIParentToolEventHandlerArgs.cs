using System;
using System.Windows.Forms;

namespace Torvolio.CyPlugIn
{
	/// <summary>
	/// A tool event of the main window: the toolbar tool, the mouse button and what happened.
	/// </summary>
	public class MDIParentToolEventHandlerArgs : EventArgs
	{
		/// <summary>
		/// The toolbar or ribbon tool of the event.
		/// </summary>
		public readonly object eventTool;
		public readonly MouseButtons button;
		public readonly eMDIParentToolEventHandlerTyp typ;
		/// <summary>
		/// The handler's answer to the window, e.g. the tooltip text asked for by GetTooltip.
		/// </summary>
		public object resultObject;

		public MDIParentToolEventHandlerArgs(object eventTool, MouseButtons button, eMDIParentToolEventHandlerTyp typ)
		{
			this.eventTool = eventTool;
			this.button = button;
			this.typ = typ;
		}

		public object Sender
		{
			get { return this.eventTool; }
		}
	}
}
