using System.Runtime.InteropServices;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// wrap _dwmapi.dll_ Desktop Window Manager
	/// </summary>
	public sealed class DwmApi
	{
		#region dwmapi wrapper

		/// <summary>
		/// wrap the call to dwmapi.dll
		/// </summary>
		/// <param name="pfEnabled">query result</param>
		/// <returns>success of this method</returns>
		[DllImport("dwmapi.dll")]
		public static extern int DwmIsCompositionEnabled(ref int pfEnabled);

		#endregion

		/// <summary>
		/// private constructor, no instances
		/// </summary>
		private DwmApi()
		{
		}
	}
}
