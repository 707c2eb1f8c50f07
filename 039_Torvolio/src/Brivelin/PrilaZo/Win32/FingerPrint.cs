using System;
using System.Net.NetworkInformation;
using System.Security.Cryptography;
using System.Text;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// The fingerprint of this machine that a licence file is bound to: a hash of the machine name, the processor
	/// count, the operating system and the network adapters' addresses, as five groups of hex digits.
	/// </summary>
	public static class FingerPrint
	{
		public static string Value()
		{
			StringBuilder source = new StringBuilder();
			source.Append(Environment.MachineName).Append('|').Append(Environment.ProcessorCount).Append('|').Append(Environment.OSVersion.Platform);
			foreach (NetworkInterface adapter in NetworkInterface.GetAllNetworkInterfaces())
			{
				if (adapter.NetworkInterfaceType != NetworkInterfaceType.Loopback)
				{
					source.Append('|').Append(adapter.GetPhysicalAddress());
				}
			}
			byte[] hash;
			using (SHA1 sha = SHA1.Create())
			{
				hash = sha.ComputeHash(Encoding.UTF8.GetBytes(source.ToString()));
			}
			StringBuilder value = new StringBuilder();
			for (int i = 0; i < 10; i++)
			{
				if (i > 0 && i % 2 == 0)
				{
					value.Append('-');
				}
				value.Append(hash[i].ToString("X2"));
			}
			return value.ToString();
		}
	}
}
