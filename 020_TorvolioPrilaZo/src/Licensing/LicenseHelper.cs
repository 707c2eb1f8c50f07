using System.Linq;

namespace Torvolio.PrilaZo.Licensing
{
	/// <summary>
	/// Keeps one licence per application id, loaded from the licences folder. All state is static
	/// and unsynchronised, so calls are expected from a single thread.
	/// </summary>
	public static class LicenseHelper
	{
		private static System.Collections.Generic.SortedDictionary<string, LicenseAttributes> _mLicensedApplications;
		private static Torvolio.PrilaZo.BaseException _mLastError;
		private static string _mAppIdPostFix;
		private const string PUBLIC_KEY = "<RSAKeyValue><Modulus>taRfKhjDpZeuIgUrVb23Bwi+ZSX7l/qToDAfn6y4UuacstGk25B7G+NxChg2WDbYwsyf6iHth1D7UK17ET9DgrhpJuyffMxt3NRaa3dUoBzerF7HVk3DDpDJkybzdJi5Chss5vCARquLrt9RUr+EavGUMtvX12LMiNA2ahF7pyc=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>";
		private const string TS_REG_KEY = "ts";

		public static void InitializeLicensing(string id)
		{
			// Redundant with the overload, which sets the postfix again before anything reads it.
			_mAppIdPostFix = id;

			InitializeLicensing(false, id);
		}

		/// <summary>
		/// Initializes the service.
		/// </summary>
		/// <param name="forceRefresh">If set to <c>true</c> [force refresh].</param>
		public static void InitializeLicensing(bool forceRefresh, string id)
		{
			// The postfix is also part of the trial registry key name and marker file name, so it
			// must be set before any trial method runs.
			_mAppIdPostFix = id;
			_mLastError = null;

			// Without forceRefresh a second call only clears the last error and keeps the cached
			// licences.
			if ((_mLicensedApplications != null) && !(forceRefresh))
			{
				// we are already initialized
				return;
			}

			if (_mLicensedApplications != null)
			{
				// force re-intialization
				_mLicensedApplications.Clear();
				_mLicensedApplications = null;
			}

			// Must run before GetFiles so that LicensesPath is set.
			GlobalConfig.InitLicensesPath();

			_mLicensedApplications = new System.Collections.Generic.SortedDictionary<string, LicenseAttributes>();
			try
			{
				// Any exception here, including a missing folder or an unreadable file, ends the
				// whole scan. Licences added before it stay loaded.
				foreach (string licenseFile in System.IO.Directory.GetFiles(GlobalConfig.LicensesPath, "*.xml"))
				{
					string licenseId;
					LicenseAttributes licenseAttributes = LoadLicenseFromFile(licenseFile, out licenseId);

					// if licence is valid and it's id is not empty
					if ((licenseAttributes != null) && (!System.String.IsNullOrEmpty(licenseId)))
					{
						// Duplicate ids are resolved on disk. The losing file is deleted, so only
						// one licence file per id survives a scan.
						if (_mLicensedApplications.ContainsKey(licenseId))
						{
							LicenseAttributes curentLicence = _mLicensedApplications[licenseId];
							// The new file loses if it is limited while the kept one is not, or if
							// it expires earlier. Otherwise it replaces the kept one and the kept
							// file is deleted.
							if ((licenseAttributes.IsLimited) && (!(curentLicence.IsLimited)) || (licenseAttributes.ExpirationDate < curentLicence.ExpirationDate))
							{
								System.IO.File.Delete(licenseAttributes.Path);
								continue;
							}
							else
							{
								_mLicensedApplications.Remove(licenseId);
								System.IO.File.Delete(curentLicence.Path);
							}
						}

						_mLicensedApplications.Add(licenseId, licenseAttributes);
					}
				}
			}
			catch (System.Exception exc)
			{
				Logging.Log(null, exc);
			}
		}

		/// <summary>
		/// Parses the specified license file and add's it to the local database if it is valid for this application.
		/// </summary>
		/// <param name="licenseFile">The license file.</param>
		/// <returns></returns>
		public static bool AddLicense(string licenseFile, string appId)
		{
			string id;
			// Unlike the scan, a read failure here propagates to the caller.
			LicenseAttributes licenseAttributes = LoadLicenseFromFile(licenseFile, out id);

			if (licenseAttributes == null || System.String.IsNullOrEmpty(id))
			{
				return false;
			}

			// Throws rather than returning false, so the caller can show the wrong-id message
			// through ShowLastError.
			if (!id.Equals(appId))
			{
				_mLastError = new Torvolio.PrilaZo.Licensing.LicensingValidationException(LicensingValidationType.WrongAppId);
				throw _mLastError;
			}

			if (!IsValidLicenseAttributes(licenseAttributes))
			{
				return false;
			}

			// Assumes InitializeLicensing has already run. The dictionary is not created here.
			if (_mLicensedApplications.ContainsKey(id))
			{
				LicenseAttributes oldLicenseAttributes = _mLicensedApplications[id];

				try
				{
					// The replaced licence is renamed to .bak instead of deleted, and any older
					// .bak is overwritten. A failed rename is only logged and the new licence is
					// still registered.
					string backupPath = System.IO.Path.ChangeExtension(oldLicenseAttributes.Path, ".bak");
					if (System.IO.File.Exists(backupPath))
					{
						System.IO.File.Delete(backupPath);
					}
					System.IO.File.Move(oldLicenseAttributes.Path, backupPath);
				}
				catch (System.Exception exc)
				{
					Logging.Log(null, exc);
				}

				_mLicensedApplications.Remove(id);
			}

			_mLicensedApplications.Add(id, licenseAttributes);

			return true;
		}

		/// <summary>
		/// Checks if the service is initialized and if the given application has a valid licence for it.
		/// </summary>
		/// <param name="appId">The app GUID.</param>
		/// <returns>True if valid.</returns>
		public static bool IsLicensed(string appId)
		{
			// Lazy initialisation uses the last postfix passed in. Before any call that postfix is
			// null.
			if (_mLicensedApplications == null) InitializeLicensing(_mAppIdPostFix);

			if (_mLicensedApplications == null)
			{
				return false;
			}

			if (!_mLicensedApplications.ContainsKey(appId))
			{
				return false;
			}

			// Signature checking runs on every call and sets _mLastError when it fails.
			return IsValidLicenseAttributes(_mLicensedApplications[appId]);
		}


		public static string GetLicenseAttribute(string appId, string attribute)
		{
			if (_mLicensedApplications == null)
			{
				InitializeLicensing(_mAppIdPostFix);
			}

			if (_mLicensedApplications == null)
			{
				return string.Empty;
			}

			if (!_mLicensedApplications.ContainsKey(appId))
			{
				return string.Empty;
			}

			try
			{
				// Attribute names are matched case-sensitively. An unknown name yields an empty
				// string, the same as a missing licence.
				if (attribute == "UserName")
				{
					return _mLicensedApplications[appId].UserName;
				}
				if (attribute == "UserCompany")
				{
					return _mLicensedApplications[appId].UserCompany;
				}
				if (attribute == "UserSerial")
				{
					return _mLicensedApplications[appId].UserSerial;
				}
				if (attribute == "expiration")
				{
					// The date is formatted with the current culture's short date pattern.
					return _mLicensedApplications[appId].ExpirationDate.ToShortDateString();
				}
			}
			catch (System.Exception exc)
			{
				Logging.Log(null, exc);
				return string.Empty;
			}

			return string.Empty;
		}

		public static int GetHardwareSerialVersion(string identifier)
		{
			return 2;
		}

		/// <summary>
		/// Shows a message box with the given title containing the last error message.
		/// </summary>
		/// <param name="title">Title of the message box.</param>
		public static void ShowLastError(string title)
		{
			if (_mLastError == null)
			{
				return;
			}

			// Does nothing when no error has been recorded.
			System.Windows.Forms.MessageBox.Show(_mLastError.MessageString, title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
		}

		/// <summary>
		/// Initializes the service for a trial version.
		/// </summary>
		/// <param name="appGuid">The application id of the application to create the trial for.</param>
		/// <returns>False if already initialized.</returns>
		public static bool InitializeTrial(System.Guid appGuid)
		{
			// Opening the key writable means this returns null both when the key is missing and
			// when HKCU\Software\Classes cannot be opened for writing.
			Microsoft.Win32.RegistryKey keycurrentRegistryValues = GetAppRegKeyCU(appGuid, true);
			if (keycurrentRegistryValues == null)
			{
				// no key here, we are in a new client, therefore so should check for any temp files provided from the trial package
				string temporaryDataDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
				// The marker in common application data is shared by all users. If it exists with
				// no HKCU key, a trial has run under another profile or the key was removed, so
				// the trial is refused.
				string tempFile = System.IO.Path.Combine(temporaryDataDirectory, appGuid + _mAppIdPostFix);

				// if the file is present then we have already run the program before
				if (System.IO.File.Exists(tempFile))
				{
					return false;
				}

				// if no key in CU, create it
				keycurrentRegistryValues = CreateAppRegKeyCU(appGuid);

				if (keycurrentRegistryValues != null)
				{
					// if we were succesfull in creating the key, write to it.
					keycurrentRegistryValues.SetValue(TS_REG_KEY, Torvolio.PrilaZo.IO.CryptoHelper.EncryptString(DateToString(System.DateTime.Today)));
					try
					{
						// A failure to write the marker is only logged. The trial still starts,
						// because the registry value is already written.
						System.IO.File.WriteAllBytes(tempFile, new byte[0]);
						System.IO.File.SetAttributes(tempFile, System.IO.FileAttributes.Hidden);
					}
					catch (System.Exception exc)
					{
						Logging.Log(null, "LicenseHelper.Initialize", exc, LoggingType.ExceptionCaught);
					}
				}
			}
			else // if we have a value in CU, validate that we're not using an old trial and time manipulation
			{
				// check for time manipulation from time of initial install
				if (TimeCheck())
				{
					Logging.Log(null, "InitializeTrial", "System clock manipulation detected!", LoggingType.Fatal);
					return false;
				}

				// check to see if we've already expired
				if (GetDate(keycurrentRegistryValues, TS_REG_KEY) == System.DateTime.MinValue)
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Counted in working days for the trial, but IsExpiringSoon also compares calendar days
		/// against it.
		/// </summary>
		private const int MAX_TRIAL_DAYS = 10;

		/// <summary>
		/// Determines whether the specified trial has expired.
		/// </summary>
		public static bool HasExpired(System.Guid appGuid)
		{
			return TrialDaysLeft(appGuid) < 0;
		}

		public static bool HasTrialInformation(System.Guid appGuid)
		{
			return (GetAppRegKeyCU(appGuid, false) != null);
		}
		/// <summary>
		/// Determines the number of days left on the current trial, returns -1 if expired.
		/// </summary>
		public static int TrialDaysLeft(System.Guid appGuid)
		{
			int iDaysUsed = DaysUsed(appGuid);

			if (iDaysUsed >= 0)
			{
				// At exactly 10 days used this returns 0, which is not yet expired. Only 11 or
				// more, or tampering, gives -1.
				if (iDaysUsed > MAX_TRIAL_DAYS)
				{
					return -1;
				}

				return (MAX_TRIAL_DAYS - iDaysUsed);
			}

			return -1;
		}

		/// <summary>
		/// Determines the number of working days used on the current trial using only HKCU.
		/// </summary>
		public static int DaysUsed(System.Guid appGuid)
		{
			Microsoft.Win32.RegistryKey keycurrentRegistryValues = GetAppRegKeyCU(appGuid, false);
			if (keycurrentRegistryValues != null)
			{
				System.DateTime firstTrialUseDate = GetDate(keycurrentRegistryValues, TS_REG_KEY);

				// A stored date that could not be read returns MinValue, which passes this check.
				if (firstTrialUseDate > System.DateTime.Today)
				{
					// current date is before the first time we ran, counts as tampering
					return -1;
				}
				// Example: first use on a Monday, today the Monday two weeks later gives 10
				// working days, so TrialDaysLeft returns 0.
				return DaysBetween(firstTrialUseDate, System.DateTime.Today);
			}

			return -1;
		}

		public static bool IsLimited(string appId)
		{
			if (_mLicensedApplications == null) InitializeLicensing(_mAppIdPostFix);

			if (_mLicensedApplications == null)
			{
				return false;
			}

			if (!_mLicensedApplications.ContainsKey(appId))
			{
				return false;
			}

			return _mLicensedApplications[appId].IsLimited;
		}

		public static bool IsExpiringSoon(string appId)
		{
			int iDaysTo = DaysToExpirationLeft(appId);

			// Example: a limited licence expiring in 7 calendar days returns true. An unlimited or
			// missing licence gives -1 and returns false.
			return (iDaysTo >= 0) && (iDaysTo <= MAX_TRIAL_DAYS);
		}

		/// <summary>
		/// Determines the number of days left on the expiration date, counting weekends too.
		/// </summary>
		public static int DaysToExpirationLeft(string appId)
		{
			if (_mLicensedApplications == null) InitializeLicensing(_mAppIdPostFix);

			if (_mLicensedApplications == null)
			{
				return -1;
			}

			if (!_mLicensedApplications.ContainsKey(appId))
			{
				return -1;
			}

			if (_mLicensedApplications[appId].IsLimited)
			{
				// Comparing dates only makes the same-day expiry come out as 0 days, not a
				// negative value.
				System.TimeSpan sspan = _mLicensedApplications[appId].ExpirationDate.Date.Subtract(System.DateTime.Now.Date);

				return sspan.Days;
			}

			return -1;
		}



		#region Private static helper functions

		private static Microsoft.Win32.RegistryKey CreateAppRegKeyCU(System.Guid appGuid)
		{
			Microsoft.Win32.RegistryKey hkcuSw = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", true);
			if (hkcuSw != null)
			{
				Microsoft.Win32.RegistryKey hkcuClass = hkcuSw.OpenSubKey("Classes", true);
				if (hkcuClass != null)
				{
					// The key is created under HKCU\Software\Classes using the GUID text plus the
					// postfix as its name.
					return hkcuClass.CreateSubKey(appGuid + _mAppIdPostFix);
				}
			}
			return null;
		}

		private static Microsoft.Win32.RegistryKey GetAppRegKeyCU(System.Guid appGuid, bool writeable)
		{
			Microsoft.Win32.RegistryKey hkcuSw = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", writeable);
			if (hkcuSw != null)
			{
				Microsoft.Win32.RegistryKey hkcuClass = hkcuSw.OpenSubKey("Classes", writeable);
				if (hkcuClass != null)
				{
					return hkcuClass.OpenSubKey(appGuid + _mAppIdPostFix, writeable);
				}
			}
			return null;
		}

		// simple ymd format but with no slashes or it is hard to tell the difference between ymd and mdy (i.e. could be a month of 2010 or day of 2010)
		// rather than storing them just as bytes, to make them harder to find, if someone gets hold of the registry key they can just calc the date, also it means the encoding/decoding routines dont need to know any context from the keys or if it is a data etc.
		private static string DateToString(System.DateTime date)
		{
			// Example: 5 March 2010 gives "20100305", which StringToDate reads back.
			return string.Format("{0:D4}{1:D2}{2:D2}", date.Year, date.Month, date.Day);
		}

		private static System.DateTime StringToDate(string strDate)
		{
			// Any other length, or fields that are not numbers or not a valid date, give MinValue.
			if (!System.String.IsNullOrEmpty(strDate) && (8 == strDate.Length))
			{
				try
				{
					System.Int32 iYear = System.Convert.ToInt32(strDate.Substring(0, 4));
					System.Int32 iMonth = System.Convert.ToInt32(strDate.Substring(4, 2));
					System.Int32 iDay = System.Convert.ToInt32(strDate.Substring(6, 2));

					return new System.DateTime(iYear, iMonth, iDay);
				}
				catch (System.Exception exc)
				{
					Logging.Log(null, "StringToDate", exc, LoggingType.ExceptionCaught);
				}
			}
			return System.DateTime.MinValue;
		}

		/// <summary>
		/// Gets the encrypted date.
		/// </summary>
		/// <param name="keydates">The regkey containing the dates.</param>
		/// <param name="name">Name of the entry.</param>
		/// <returns>DateTime.MinValue if any problems</returns>
		private static System.DateTime GetDate(Microsoft.Win32.RegistryKey keydates, string name)
		{
			// A non-string value such as a DWORD becomes null through the as cast and is treated
			// as missing.
			string strDate = keydates.GetValue(name, System.String.Empty) as string;

			if (!System.String.IsNullOrEmpty(strDate))
			{
				string strDecrypted = Torvolio.PrilaZo.IO.CryptoHelper.DecryptString(strDate);
				if (!System.String.IsNullOrEmpty(strDecrypted))
				{
					return StringToDate(strDecrypted);
				}
			}

			return System.DateTime.MinValue;
		}

		/// <summary>
		/// Loads the license from file.
		/// </summary>
		/// <param name="licPath">The lic path.</param>
		/// <param name="id">The id.</param>
		/// <returns></returns>
		private static LicenseAttributes LoadLicenseFromFile(string licPath, out string id)
		{
			// Throws on a missing or unreadable file. Callers either catch this for the whole scan
			// or let it propagate.
			string licenseContent = System.IO.File.ReadAllText(licPath, System.Text.Encoding.UTF8);

			// extract the id from the license
			id = ReadValue(licenseContent);

			if (string.IsNullOrEmpty(id))
			{
				return null;
			}

			// load the license and return the resulting structure
			return new LicenseAttributes(id, licPath, licenseContent);
		}


		/// <summary>
		/// Reads the value from a license file.
		/// </summary>
		/// <param name="licenseFileContent">Content of the license file.</param>
		/// <returns></returns>
		private static string ReadValue(string licenseFileContent)
		{
			// Uses the first <name> and first </name> in the text, with no XML parsing. Example:
			// "<name>AB</name>" gives start 6, end 8 and the id "AB".
			int iStart = licenseFileContent.IndexOf("<name>", System.StringComparison.InvariantCulture);
			int iEnd = licenseFileContent.IndexOf("</name>", System.StringComparison.InvariantCulture);

			if ((iStart >= 0) && (iEnd >= 0))
			{
				iStart += 6; //Skip "<name>"

				// An empty element fails this check and yields null.
				if (iStart < iEnd)
				{
					return licenseFileContent.Substring(iStart, (iEnd - iStart));
				}
			}

			return null;
		}

		/// <summary>
		/// Checks whether the system event log holds entries written after the end of tomorrow, i.e. the clock was set back.
		/// </summary>
		/// <returns>True if tampering detected, otherwise false.</returns>
		private static bool TimeCheck()
		{
			// end of tomorrow, any entry written later means the clock was set back
			System.DateTime thresholdDateTime = new System.DateTime(System.DateTime.Today.Year, System.DateTime.Today.Month, System.DateTime.Today.Day, 23, 59, 59);
			thresholdDateTime = thresholdDateTime.AddDays(1);


			// Reads every entry in the system log, which can be slow on a large log.
			System.Diagnostics.EventLog eventLog = new System.Diagnostics.EventLog("system");

			return eventLog.Entries.Cast<System.Diagnostics.EventLogEntry>().Any(entry => entry.TimeWritten > thresholdDateTime);
		}

		/// <summary>
		/// Check whether a license is valid.
		/// </summary>
		/// <param name="licAttribs">The lic attribs.</param>
		/// <returns>False when the license is missing or invalid.</returns>
		private static bool IsValidLicenseAttributes(LicenseAttributes licAttribs)
		{
			try
			{
				ValidateLicenseAttributes(licAttribs);
				return true;
			}
			catch (Torvolio.PrilaZo.BaseException exception)
			{
				_mLastError = exception;
				Logging.Log(null, exception);
				return false;
			}
			catch (System.Exception exception)
			{
				// only used the case of a non-prilaZo exception e.g. IO
				Logging.Log(null, exception);
				return false;
			}
		}

		/// <summary>
		/// Validates the license attributes.
		/// </summary>
		/// <param name="licAttribs">The lic attribs.</param>
		/// <exception cref="Torvolio.PrilaZo.Licensing.LicensingValidationException">Invalid license or expired.</exception>
		private static void ValidateLicenseAttributes(LicenseAttributes licAttribs)
		{
			if (licAttribs == null)
			{
				throw new Torvolio.PrilaZo.Licensing.LicensingValidationException(LicensingValidationType.InvalidLicense);
			}

			try
			{
				// check the license itself for validity (i.e. encryption but not expiration)
				using (Rhino.Licensing.LicenseValidator lv = new Rhino.Licensing.LicenseValidator(PUBLIC_KEY, licAttribs.Path))
				{
					lv.AssertValidLicense();
					// Signature check only. The expiry date is not checked here.
					lv.DisableFutureChecks();
				}
			}
			catch (System.Exception exc)
			{
				if (GlobalConfig.LoggingLevel == LoggingLevelType.Debug)
				{
					Logging.Log(null, exc);
				}
				// Every validator failure, expiry included, is reported as InvalidLicense.
				throw new Torvolio.PrilaZo.Licensing.LicensingValidationException(LicensingValidationType.InvalidLicense);
			}
		}

		/// <summary>
		/// Calculates the number of Monday to Friday between two dates
		/// </summary>
		/// <param name="laterDate">The later date.</param>
		/// <param name="earlierDate">The earlier date.</param>
		/// <returns></returns>
		private static System.Int32 DaysBetween(System.DateTime earlierDate, System.DateTime laterDate)
		{
			System.Int32 iDays = 0;

			// Counts from earlierDate up to, but not including, laterDate, so the same date gives
			// 0. A time part on either date shifts which days are counted.
			for (System.DateTime iCounterDate = earlierDate; iCounterDate < laterDate; iCounterDate = iCounterDate.AddDays(1))
			{
				if (iCounterDate.DayOfWeek != System.DayOfWeek.Sunday && iCounterDate.DayOfWeek != System.DayOfWeek.Saturday)
				{
					// count only monday to friday days
					iDays++;
				}
			}
			return iDays;
		}
		#endregion

	}

}
