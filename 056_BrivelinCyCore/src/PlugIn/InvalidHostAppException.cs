using System;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// Thrown by a plug-in's Initialize when the running application (Application.AppGuid) is not
	/// the one the plug-in belongs to; the plug-in host then records it as not initialized.
	/// </summary>
	public class InvalidHostAppException : Exception
	{
		public InvalidHostAppException()
			: base("The plug-in does not belong to this application.")
		{
		}
	}
}
