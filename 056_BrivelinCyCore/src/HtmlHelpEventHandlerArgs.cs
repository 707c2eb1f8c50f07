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

		public HtmlHelpEventHandlerArgs(string id)
		{
			this.id = id;
		}

		public string Id
		{
			get { return this.id; }
		}
	}
}
