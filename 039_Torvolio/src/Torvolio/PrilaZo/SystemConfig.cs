using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;
namespace Torvolio.PrilaZo {
	/// <summary>
	/// Implements information regarding the system hosting the current session.
	/// </summary>
	public static class SystemConfig {
		#region Private Members
		/// <summary>
		/// Set only in Initialize. When false, the composition state is never queried and keeps its
		/// previous value.
		/// </summary>
		private static bool hasDwm;
		private static bool isDwmCompositionEnabled;

		private static SizeF dpi;

		#endregion Private Members

		#region Public Properties
		/// <summary>
		/// true when desktop composition is enabled (Aero).
		/// </summary>
		public static bool IsDwmCompositionEnabled {
			get { return isDwmCompositionEnabled; }
		}

		/// <summary>
		/// The screen DPI.
		/// </summary>
		public static SizeF ScreenDpi {
			get { return dpi; }
		}

		/// <summary>
		/// The screen DPI.
		/// </summary>
		public static float ScreenDpiX {
			get { return dpi.Width; }
		}

		/// <summary>
		/// The screen DPI.
		/// </summary>
		public static float ScreenDpiY {
			get { return dpi.Height; }
		}
		#endregion Public Properties

		#region Public Methods
		/// <summary>
		/// Initializes constant members.
		/// </summary>
		public static void Initialize(Form form) {
			hasDwm = false;
			// Desktop composition exists only on NT 6 and later, so older systems skip the file
			// check.
			if (Environment.OSVersion.Platform == PlatformID.Win32NT
				&& (Environment.OSVersion.Version.Major >= 6)) {

				try {
					// check if dwmapi exists
					hasDwm = File.Exists(Path.Combine(System.Environment.SystemDirectory, @"dwmapi.dll"));
				}
				catch (Exception e) {
					// Any failure while probing is treated as no DWM.
					Logging.Log(null, @"SystemConfig.Initialize", e.Message, LoggingType.ExceptionCaught);
					hasDwm = false;
				}
			}
			// Must run after hasDwm is set, because DetermineDwmComposition depends on it.
			DetermineDwmComposition();
			DetermineScreenDpi(form);
		}

		/// <summary>
		/// Call this when the screen resolution changes.
		/// </summary>
		/// <para>It is assumed that the caller is able to dispatch this to the main thread.</para>
		public static void OnDisplayChanged(Form form) {
			DetermineScreenDpi(form);
		}

		/// <summary>
		/// Call this when the DWM composition has changed.
		/// </summary>
		/// <para>It is assumed that the caller is able to dispatch this to the main thread.</para>
		public static void OnDwmCompositionChanged() {
			DetermineDwmComposition();
		}
		#endregion Public Methods

		#region Private Methods
		private static void DetermineScreenDpi(Form form) {

			// get the current screen DPI
			if (form != null) {
				// A null form leaves dpi unchanged, so before the first successful call it is 0 by
				// 0.
				Graphics graphics = form.CreateGraphics();

				dpi = new SizeF(graphics.DpiX, graphics.DpiY);
				graphics.Dispose();
			}
		}

		private static void DetermineDwmComposition() {
			if (hasDwm) {
				int isEnabled = 0;
				// Any positive value counts as enabled.
				DwmApi.DwmIsCompositionEnabled(ref isEnabled);
				isDwmCompositionEnabled = (isEnabled > 0);
			}
		}
		#endregion Private Methods
	}

}
