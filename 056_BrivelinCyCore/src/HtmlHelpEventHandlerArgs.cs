using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The help request of a command: the id of its button or tool, by which the help plug-in
	/// finds the entry to show.
	/// </summary>
	public class HtmlHelpEventHandlerArgs : EventArgs
	{
		private readonly string id;
		private readonly bool contextHelp;

		public HtmlHelpEventHandlerArgs(string id, bool contextHelp)
		{
			this.id = id;
			this.contextHelp = contextHelp;
		}

		public string Id
		{
			get { return this.id; }
		}

		/// <summary>
		/// True when the request comes from a command as it starts (a button, a tool).
		/// </summary>
		public bool ContextHelp
		{
			get { return this.contextHelp; }
		}
	}
}
