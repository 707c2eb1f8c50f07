using System;
using System.Windows.Forms;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Dialogs
{
	/// <summary>
	/// Reports an exception that the program goes on after: it is logged and its message shown to
	/// the user.
	/// </summary>
	public static class ExceptionDlg
	{
		public static void HandleException(Exception exception)
		{
			if (exception == null)
			{
				return;
			}

			Logging.Log(null, exception);
			MessageBox.Show(exception.Message, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}
	}
}
