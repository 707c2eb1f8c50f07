/*
 * Wraps one WMI class. The constructor fetches all of its instances at once, GetProperty reads a
 * named property from the first instance whose read does not throw, and Dispose releases both the
 * collection and the class. Use it in a using block so both are freed.
 */
namespace Torvolio.PrilaZo
{
	internal class WmiHelper : System.IDisposable
	{
		private readonly System.Management.ManagementClass _mManagementClass;
		private readonly System.Management.ManagementObjectCollection _mInstances;

		public WmiHelper(string wmiPath)
		{
			this._mManagementClass = new System.Management.ManagementClass(wmiPath);
			this._mInstances = this._mManagementClass.GetInstances();
		}

		public string GetProperty(string propertyName)
		{
			if (this._mInstances == null)
			{
				return null;
			}

			string result = null;
			// Each visited object is disposed in the finally block. The break after a read allows
			// at most one successful read, while a read that throws moves on to the next instance.
			foreach (System.Management.ManagementObject managementObject in this._mInstances)
			{
				if (!string.IsNullOrEmpty(result))
				{
					break;
				}

				try
				{
					var value = managementObject.GetPropertyValue(propertyName);
					if (value != null)
					{
						// If the value is null, result stays null, but the loop still stops.
						result = value.ToString();
					}

					break;
				}
				catch
				{
				}
				finally
				{
					managementObject.Dispose();
				}
			}

			return result;
		}

		/// <summary>
		/// Releases the fetched instance collection and the management class.
		/// </summary>
		public void Dispose()
		{
			if (this._mInstances != null)
			{
				this._mInstances.Dispose();
			}

			if (this._mManagementClass != null)
			{
				this._mManagementClass.Dispose();
			}
		}
	}

}
