using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// Sends a mail through the user's mail program: the recipients added and the subject and body given are
	/// handed to it as a mailto link, and its window for a new mail opens for the user to send.
	/// </summary>
	public class MAPI
	{
		private readonly List<string> recipientsTo = new List<string>();

		public bool AddRecipientTo(string email)
		{
			if (string.IsNullOrEmpty(email))
			{
				return false;
			}
			recipientsTo.Add(email);
			return true;
		}

		/// <summary>Opens the new mail; 0 when the mail program was started, 1 when none could be.</summary>
		public int SendMailPopup(string subject, string body)
		{
			string link = "mailto:" + string.Join(";", recipientsTo.ToArray())
				+ "?subject=" + Uri.EscapeDataString(subject ?? "")
				+ "&body=" + Uri.EscapeDataString(body ?? "");
			try
			{
				Process.Start(link);
				return 0;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.Message, LoggingType.ExceptionCaught);
				return 1;
			}
		}
	}
}
