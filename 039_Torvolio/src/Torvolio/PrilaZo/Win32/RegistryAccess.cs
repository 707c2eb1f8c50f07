using System;
using Microsoft.Win32;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// Reads and writes the program's settings kept in the registry of the current user, as
	/// values of the key HKEY_CURRENT_USER\Software\Torvolio.
	/// </summary>
	public static class RegistryAccess
	{
		/// <summary>The key of the program below HKEY_CURRENT_USER.</summary>
		public const string ApplicationKey = @"Software\Torvolio";

		/// <summary>Returns the string value <paramref name="name"/>, or <paramref name="defaultValue"/> when there is none.</summary>
		public static string GetStringRegistryValue(string name, string defaultValue)
		{
			object value = GetValue(name);
			return value != null ? value.ToString() : defaultValue;
		}

		/// <summary>Sets the string value <paramref name="name"/>.</summary>
		public static void SetStringRegistryValue(string name, string value)
		{
			SetValue(name, value, RegistryValueKind.String);
		}

		/// <summary>Returns the number <paramref name="name"/>, or <paramref name="defaultValue"/> when there is none or it is no number.</summary>
		public static int GetIntRegistryValue(string name, int defaultValue)
		{
			object value = GetValue(name);
			if (value is int)
			{
				return (int)value;
			}

			int result;
			return (value != null && int.TryParse(value.ToString(), out result)) ? result : defaultValue;
		}

		/// <summary>Sets the number <paramref name="name"/>.</summary>
		public static void SetIntRegistryValue(string name, int value)
		{
			SetValue(name, value, RegistryValueKind.DWord);
		}

		/// <summary>Removes the value <paramref name="name"/> if it is there.</summary>
		public static void RemoveRegistryKey(string name)
		{
			try
			{
				using (RegistryKey key = Registry.CurrentUser.OpenSubKey(ApplicationKey, true))
				{
					if (key != null)
					{
						key.DeleteValue(name, false);
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, "RemoveRegistryKey", ex, LoggingType.ExceptionCaught);
			}
		}

		private static object GetValue(string name)
		{
			try
			{
				using (RegistryKey key = Registry.CurrentUser.OpenSubKey(ApplicationKey, false))
				{
					return key != null ? key.GetValue(name) : null;
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, "GetValue", ex, LoggingType.ExceptionCaught);
				return null;
			}
		}

		private static void SetValue(string name, object value, RegistryValueKind kind)
		{
			try
			{
				using (RegistryKey key = Registry.CurrentUser.CreateSubKey(ApplicationKey))
				{
					key.SetValue(name, value, kind);
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, "SetValue", ex, LoggingType.ExceptionCaught);
			}
		}
	}
}
