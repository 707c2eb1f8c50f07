using System;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// The licence state of one feature: whether the key grants it and, for a dated licence, the
	/// day it runs out.
	/// </summary>
	internal sealed class LicInfo
	{
		public uint id = 0;
		public bool valid = false;
		public bool expires = false;
		public short year = 0;
		public short month = 0;
		public short day = 0;
		public bool DoNetworkCheck = false;

		/// <summary>
		/// Days from today to the expiry day: negative once the day has passed, 0 on the day
		/// itself. A date that does not exist counts as run out.
		/// </summary>
		public int SetExpiredDays()
		{
			try
			{
				DateTime expiry = new DateTime(year, month, day);
				return (expiry - DateTime.Today).Days;
			}
			catch (ArgumentOutOfRangeException)
			{
				return -1;
			}
		}
	}
}
