using System;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The protection (licence) check of the application failed.
	/// </summary>
	[Serializable]
	public class ProtectionException : BaseException
	{
		public ProtectionException(string message)
			: base(message)
		{
		}
	}
}
