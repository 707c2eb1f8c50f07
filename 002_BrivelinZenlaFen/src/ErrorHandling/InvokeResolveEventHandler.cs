using System;
using System.Drawing;
using System.Reflection;
using System.Diagnostics;
using System.Threading;
using System.Windows.Forms;
using Brivelin.CyCore;
using Brivelin.ZenlaFen;
using Brivelin.PrilaZo;

namespace ErrorHandling
{
   	internal class ExceptionHandler
	{
        // The thread exception handling event handler
		public void OnThreadException(object sender, ThreadExceptionEventArgs t)
		{
			// {1} is used twice, so a blank line separates the message from the "Stack Trace:"
			// heading.
			string message = string.Format("{0}{1}{1}Stack Trace:{1}{2}", t.Exception.Message, Environment.NewLine, t.Exception.StackTrace);

			// The error is only logged here and nothing is shown to the user.
			Logging.Log(this, "OnThreadException", message, LoggingType.EXCEPTION);

			// The exception is not rethrown, so the program resumes after logging.
			Brivelin.CyCore.Application.Reanimate();
		}

		private static DialogResult ShowExceptionDialog(Exception exception)
		{
			// The localized text is followed directly by the exception message, then a blank line
			// and the stack trace.
			string message = string.Format("{0}{1}{2}{2}Stack Trace:{2}{3}",
				ResourceHelper.GetString("strApplicationExceptionMsg"),
				exception.Message,
				Environment.NewLine,
				exception.StackTrace);

			// The caller decides what Abort, Retry and Ignore mean.
			return MessageBox.Show(message, ResourceHelper.GetString("strApplicationExceptionTitle"), MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Hand);
		}
	}
}

namespace Brivelin.ZenlaFen
{
   	/// <summary>
	/// A helper class to retrieve resources defined in a resx.
	/// </summary>
	public sealed class ResourceHelper
	{
		/// <summary>
		/// use for message translations
		/// </summary>
		static System.Resources.ResourceManager resourceStrings;
		/// <summary>
		/// use for images
		/// </summary>

		static System.Resources.ResourceManager resourceImages;

		/// <summary>
		/// Runs once, before first use. The base names must match the embedded resource names, or
		/// every lookup fails.
		/// </summary>
		static ResourceHelper()
		{
			resourceStrings = new System.Resources.ResourceManager("Brivelin.ZenlaFen.Resources.Strings", typeof(ResourceHelper).Assembly);
			resourceImages = new System.Resources.ResourceManager("Brivelin.ZenlaFen.Resources.Images", typeof(ResourceHelper).Assembly);
		}

		/// <summary>
		/// Load a Bitmap from the embedded resources.
		/// </summary>
		/// <param name="name">The name of the Bitmap target.</param>
		/// <returns>a bitmap runtime instance</returns>
		public static Bitmap LoadBitmap(string name)
		{
			// Each call returns a new Bitmap, which the caller must dispose.
			using (Image image = (Image)resourceImages.GetObject(name))
			{
				return new Bitmap(image);
			}
		}

		/// <summary>
		/// Gets the resource string by the resource key name.
		/// </summary>
		/// <param name="name">resource key name, the name must match a string that is contained in Resources/Strings.resx</param>
		/// <returns>The string, null if the name can not be located.</returns>
		public static string GetString(string name)
		{
			// Looks up the value for the current UI culture.
			return resourceStrings.GetString(name);
		}
	}
}
