/*
 * Handles an exception raised on a Windows Forms thread by logging its message and stack trace as
 * an error, then calling Reanimate on the core application.
 */
using System;
using System.Windows.Forms;
using System.Threading;
using Torvolio.ZenlaFen;
using Torvolio.CyCore;
using Torvolio.PrilaZo;

namespace ExceptionHandling
{
    class ExceptionHandler
	{
		public void OnThreadException(object sender, ThreadExceptionEventArgs t)
		{
			Logging.Log(this, "OnThreadException", 
				string.Format("{0}{1}{1}Stack Trace:{1}{2}", t.Exception.Message, Environment.NewLine, t.Exception.StackTrace),
				LoggingType.Error);

			Torvolio.CyCore.Application.Reanimate();
		}

		private static DialogResult ShowDialog(Exception e)
		{
			// Builds a localized message followed by the exception text and stack trace, shown in
			// an Abort/Retry/Ignore box.
			string msg = string.Format("{0}{1}{2}{2}Stack Trace:{2}{3}", 
				ResourceHelper.GetString("strApplicationExceptionMsg"), 
				e.Message, 
				Environment.NewLine, 
				e.StackTrace);
			return MessageBox.Show(msg,
				ResourceHelper.GetString("strApplicationExceptionTitle"), 
				MessageBoxButtons.AbortRetryIgnore, 
				MessageBoxIcon.Hand);
		}	

	}
}
