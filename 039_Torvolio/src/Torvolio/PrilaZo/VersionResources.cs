using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Resources;

namespace Torvolio.PrilaZo
{
	/// <summary>
	/// The resources of the edition of the program (its name, icons, pictures, links): the
	/// resource file "Version.resources" beside the program. Between <see cref="ReadOpen"/>
	/// and <see cref="ReadClose"/> <see cref="ReadValue{T}"/> reads any of them;
	/// <see cref="Initialize"/> reads the common ones into the properties. Without the file
	/// every value is its default.
	/// </summary>
	public static class VersionResources
	{
		/// <summary>The name of the resource file.</summary>
		public const string FileName = "Version.resources";

		private static readonly object syncRoot = new object();
		private static Hashtable values;
		private static int openCount;

		/// <summary>Gets the name of the program shown in its title bar.</summary>
		public static string Caption { get; private set; } = "Torvolio";

		/// <summary>Gets the caption of the about dialog.</summary>
		public static string AboutDialogCaption { get; private set; }

		/// <summary>Gets the caption of the about page.</summary>
		public static string AboutPageCaption { get; private set; }

		/// <summary>Gets the picture of the about page in lists.</summary>
		public static Image AboutPageIcon { get; private set; }

		/// <summary>Gets the logo on the about page.</summary>
		public static Image AboutPageLogo { get; private set; }

		/// <summary>Gets the icon of the program's windows.</summary>
		public static Icon AppIcon { get; private set; }

		/// <summary>Gets the picture of the application menu button, or null.</summary>
		public static Image ApplicationMenuButtonImage { get; private set; }

		/// <summary>Gets the background picture of the main window, or null.</summary>
		public static Image Background { get; private set; }

		/// <summary>Gets the text of the button that buys a licence online.</summary>
		public static string LicenseBuyOnlineText { get; private set; }

		/// <summary>Gets the address the button that buys a licence online opens.</summary>
		public static string LicenseBuyOnlineURL { get; private set; }

		/// <summary>Gets the address of the training videos, or null.</summary>
		public static string TrainingVideosUrl { get; private set; }

		/// <summary>Reads the common values into the properties.</summary>
		public static void Initialize()
		{
			ReadOpen();
			try
			{
				Caption = ReadValue("strCaption", Caption);
				AboutDialogCaption = ReadValue("strAboutDialogCaption", Caption);
				AboutPageCaption = ReadValue("strAboutPageCaption", Caption);
				AboutPageIcon = ReadValue<Image>("imgAboutPageIcon", null);
				AboutPageLogo = ReadValue<Image>("imgAboutPageLogo", null);
				AppIcon = ReadValue<Icon>("icoAppIcon", null);
				ApplicationMenuButtonImage = ReadValue<Image>("imgApplicationMenuButton", null);
				Background = ReadValue<Image>("imgBackground", null);
				LicenseBuyOnlineText = ReadValue("strLicenseBuyOnlineText", string.Empty);
				LicenseBuyOnlineURL = ReadValue("strLicenseBuyOnlineURL", string.Empty);
				TrainingVideosUrl = ReadValue<string>("strTrainingVideosUrl", null);
			}
			finally
			{
				ReadClose();
			}
		}

		/// <summary>Opens the resource file for <see cref="ReadValue{T}"/>; each call needs its <see cref="ReadClose"/>.</summary>
		public static void ReadOpen()
		{
			lock (syncRoot)
			{
				if (openCount++ > 0)
				{
					return;
				}

				values = new Hashtable();
				string path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FileName);
				if (!File.Exists(path))
				{
					return;
				}

				try
				{
					using (ResourceReader reader = new ResourceReader(path))
					{
						IDictionaryEnumerator entry = reader.GetEnumerator();
						while (entry.MoveNext())
						{
							values[entry.Key] = entry.Value;
						}
					}
				}
				catch (Exception ex)
				{
					Logging.Log(null, "ReadOpen", ex, LoggingType.ExceptionCaught);
				}
			}
		}

		/// <summary>Returns the resource <paramref name="name"/>, or <paramref name="defaultValue"/> when it is missing, of another type or the file is not open.</summary>
		public static T ReadValue<T>(string name, T defaultValue)
		{
			lock (syncRoot)
			{
				if (values != null && name != null && values[name] is T)
				{
					return (T)values[name];
				}

				return defaultValue;
			}
		}

		/// <summary>Closes the resource file opened by <see cref="ReadOpen"/>.</summary>
		public static void ReadClose()
		{
			lock (syncRoot)
			{
				if (openCount > 0 && --openCount == 0)
				{
					values = null;
				}
			}
		}
	}
}
