// Wrapper class for the control. Handles all message to and from
// the control.
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections;
using System.Runtime.InteropServices; // DllImport
using System.Security;
using System.Security.Permissions;
using System.Drawing;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Class that encapsulates the control.
	/// </summary>
	[DesignTimeVisible(true)]
	[Designer(typeof(PreviewControlDesigner), typeof(System.ComponentModel.Design.IDesigner))]
	[Designer(typeof(evrilix.ListLabel14.Design.ListLabelPreviewControlDesigner))]
	[DesignerCategory("Component")]
	[Description("A control that displays preview files (*.LL).")]
	[ToolboxBitmap(typeof(resfinder), "listlabel14.ListLabel.bmp")]
	[ToolboxItem(true)]
	[CLSCompliant(true)]
	public class ListLabelPreviewControl : System.Windows.Forms.Control
	{
		#region Message types
		/// <summary>
		/// Event handler type for our PageChanged event.
		/// </summary>
		public delegate void PageChangedHandler(object sender, PageChangedEventArgs e);
		/// <summary>
		/// Event handler type for our ButtonPress event.
		/// </summary>
		public delegate void ButtonPressHandler(object sender, ButtonPressEventArgs e);
		/// <summary>
		/// Event handler type for our LoadFinished event.
		/// </summary>
		public delegate void LoadFinishedHandler(object sender, LoadFinishedEventArgs e);
		#endregion
		#region Message definitions + member functions

		/// <summary>
		/// Event that's called when the viewed page changes.
		/// </summary>
		[Description("This event is called when the viewed page changes.")]
		public event PageChangedHandler PageChanged;
		/// <summary>
		/// Event that's called when a toolbar button is pressed.
		/// </summary>
		[Description("This event is called when a toolbar button is pressed.")]
		public event ButtonPressHandler ButtonPress;
		/// <summary>
		/// Event that's called when the page has finished loading.
		/// </summary>
		[Description("This event is called when the page has finished loading.")]
		public event LoadFinishedHandler LoadFinished;
		
		#endregion
		#region EventsData
		/// <summary>
		/// Class that's passed with the PageChanged event.
		/// </summary>
		public class PageChangedEventArgs : EventArgs
		{
			/// <summary>
			/// Index of the new page.
			/// </summary>
			public int NewIndex;
		}
		/// <summary>
		/// Class that's passed with the ButtonPress event.
		/// </summary>
		public class ButtonPressEventArgs : EventArgs
		{
			/// <summary>
			/// Type of the pressed button.
			/// </summary>
			public int ButtonID;
			/// <summary>
			/// Determines whether the button press should be ignored.
			/// </summary>
			public bool Ignore;
		}
		/// <summary>
		/// Class that's passed with the LoadFinished event.
		/// </summary>
		public class LoadFinishedEventArgs : EventArgs
		{
			/// <summary>
			/// Determines whether the file was loaded successfully.
			/// </summary>
			public bool isSuccessful;
		}
		#endregion
		#region Global DLL imports

		/// <summary>
		/// Convenience function to retrieve the value of a property.
		/// </summary>
		/// <param name="hWnd">Handle to the control.</param>
		/// <param name="Msg">Message ID to send.</param>
		/// <param name="wParam">Writeable parameter.</param>
		/// <param name="lParam">Writeable parameter.</param>
		/// <returns>Return value of the control.</returns>
		[DllImport("user32.dll", CharSet=CharSet.Ansi)]
		[SuppressUnmanagedCodeSecurity]
		static extern int SendMessage(IntPtr hWnd, uint Msg, int wParam, int lParam);

		/// <summary>
		/// Convenience function for setting properties.
		/// </summary>
		/// <param name="hWnd">Handle to the control.</param>
		/// <param name="Msg">Message ID to send.</param>
		/// <param name="wParam">Writeable parameter.</param>
		/// <param name="lParam">Writeable parameter.</param>
		/// <returns>Return value of the control.</returns>
		[DllImport("user32.dll", CharSet=CharSet.Ansi)]
		[SuppressUnmanagedCodeSecurity]
		static extern int SendMessage(IntPtr hWnd, uint Msg, int wParam, [MarshalAs(UnmanagedType.LPStr)] string lParam);

		/// <summary>
		/// Convenience function for setting properties.
		/// </summary>
		/// <param name="hWnd">Handle to the control.</param>
		/// <param name="Msg">Message ID to send.</param>
		/// <param name="wParam">Writeable parameter.</param>
		/// <param name="lParam">Writeable parameter.</param>
		/// <returns>Return value of the control.</returns>
		[DllImport("user32.dll", CharSet=CharSet.Ansi)]
		[SuppressUnmanagedCodeSecurity]
		static extern int SendMessage(IntPtr hWnd, uint Msg, [MarshalAs(UnmanagedType.LPStr)] string wParam, [MarshalAs(UnmanagedType.LPStr)] string lParam);
		
		/// <overloads>Overloaded. Convenience function  of a property.</overloads>
		/// <summary>
		/// Convenience function for retrieving properties.
		/// </summary>
		/// <param name="hWnd">Handle to the control.</param>
		/// <param name="Msg">Message ID to send.</param>
		/// <param name="wParam">Writeable parameter.</param>
		/// <param name="lParam">Writeable parameter.</param>
		/// <returns>Return value of the control.</returns>
		[DllImport("user32.dll", CharSet=CharSet.Ansi)]
		[SuppressUnmanagedCodeSecurity]
		static extern int SendMessage(IntPtr hWnd, uint Msg, [MarshalAs(UnmanagedType.LPStr)] string wParam, 
			System.Text.StringBuilder lParam);

		/// <overloads>Overloaded. Convenience function for setting properties.</overloads>
		/// <summary>
		/// Convenience function for retrieving properties.
		/// </summary>
		/// <param name="hWnd">Handle to the control.</param>
		/// <param name="Msg">Message ID to send.</param>
		/// <param name="wParam">Writeable parameter.</param>
		/// <param name="lParam">Writeable parameter.</param>
		/// <returns>Return value of the control.</returns>
		[DllImport("user32.dll", CharSet=CharSet.Ansi)]
		[SuppressUnmanagedCodeSecurity]
		static extern int SendMessage(IntPtr hWnd, uint Msg, int wParam, 
			System.Text.StringBuilder lParam);
		
		/// <overloads>Overloaded. Convenience function for setting properties.</overloads>
		/// <summary>
		/// Special version for setting the event handler method handle.
		/// </summary>
		/// <param name="hWnd">Handle to the control.</param>
		/// <param name="Msg">Message ID to send.</param>
		/// <param name="wParam">Writeable parameter.</param>
		/// <param name="lParam">Value to be transferred.</param>
		/// <returns>Return value of the control.</returns>
		[DllImport("user32.dll", CharSet=CharSet.Ansi)]
		[SuppressUnmanagedCodeSecurity]
		static extern int SendMessage(IntPtr hWnd, uint Msg, int wParam, LlStgsysCallbackHandler lParam);

        /// <summary>
        /// Loads the library (= function wrapper)
        /// </summary>
        /// <param name="lpFileName">File name to open</param>
        [DllImport("kernel32.dll", CharSet=CharSet.Ansi)]
        [SuppressUnmanagedCodeSecurity]
        static extern int LoadLibrary(string lpFileName);
		#endregion
		/// <summary>
		/// Default constructor.
		/// </summary>
		public ListLabelPreviewControl()
		{
            // Loaded before any handle exists, because the window class named in CreateParams must
            // already be registered when the handle is created. The return value is not checked.
            LoadLibrary("cmls14.dll");
            // Only fields are set here, and no message is sent. Handle_Created pushes these values
            // to the window once the handle exists.
            attachedParent = null;
			m_sSaveAsFilename = "";
			m_bShowToolbar = true;
			m_bShowThumbnails = true;
			m_bIsSlideshowMode = false;
			m_bShowUnprintableArea = false;
			m_CloseMode = LlPreviewControlCloseMode.KeepFile;

			// Create toolbar configuration object.
			// Important: this construct must be kept - otherwise, the user-level
			// configuration wouldn't be able to distinguish between already set
			// and still unset properties!
			m_cb = new LlStgsysCallbackHandler(GeneralLlStgsysCallback);
			// Must exist before the handle is created, because both the callback's button query
			// and RefreshToolbar in Handle_Created read it.
			m_ToolbarButtons = new ListLabelPreviewButtons(this);
			HandleCreated += new EventHandler(Handle_Created);
		}

        /// <summary>
        /// Called after the handle has been created (under .NET, this happens lazy,
        /// it doesn't always mean that the window is actually visible).
        /// </summary>
        private void Handle_Created(Object sender, EventArgs e)
        {
            // These functions need to be called after all internal variables of the
            // control have been set into a valid state - see discussion above.

            // Initialize the callback handler
            SendMessage(Handle, 1067u, 0, m_cb);
            // Transfer the currently set properties
            FileName = FileName;
            // The callback is registered before these lines so events raised while the file loads
            // already reach GeneralLlStgsysCallback. Each self-assignment runs the setter again,
            // so the value cached in its field reaches the native window. Outside design mode the
            // FileName getter reads from the window, so its self-assignment re-sends what the
            // window reports rather than _fileName.
            ShowToolbar = ShowToolbar;
            ShowUnprintableArea = ShowUnprintableArea;
            ShowThumbnails = ShowThumbnails;
            BackColor = BackColor;
            // Refresh the toolbar
            RefreshToolbar();
        }

		/// <summary>
		/// This is necessary to use the Stgsys control's own window class.
		/// </summary>
		protected override CreateParams CreateParams
		{
  		    [SecurityPermission(SecurityAction.LinkDemand, Flags=SecurityPermissionFlag.UnmanagedCode)]
		    get
			{
				CreateParams cp = base.CreateParams;
				// Design mode keeps the base window class. The native viewer class is used only at
				// run time.
				if (!DesignMode)
				{
					cp.ClassName = "LlStgsysViewerControl14A";
				}
				return cp;
			}
		}

		#region Global members
		private string _fileName = string.Empty;
		/// <summary>
		/// Preview file name.
		/// </summary>
		[Editor(typeof(Design.DesignerFileEditorPreview), typeof(System.Drawing.Design.UITypeEditor))]
		[Browsable(true)]
		[DefaultValue("")]
		[Description("Preview file to be displayed.")]
		public string FileName
		{
			get
			{
				// Outside design mode the name is read back from the native window, not from
				// _fileName.
				if (!DesignMode)
				{
					return this.GetFileName();
				}
				else
				{
					return _fileName;
				}
			}
			set
			{
				// While an engine is attached, only an empty string is accepted. Any other value
				// is ignored and nothing is sent.
				if (attachedParent == null || value == string.Empty)
				{
					_fileName = value;
					// This is read after _fileName changes but before the load message. Outside
					// design mode it therefore still holds the file currently shown, which is the
					// file deleted below.
					string oldfilename = (string)this.FileName;
					if (!DesignMode)
					{
						// Open the file as read only if this is forced.
						SendMessage(Handle, 1030u, 22, ForceReadOnly ? 1 : 0);
						// The read-only flag is sent first so it applies to this open, and the
						// wParam mode follows the same flag.
						SendMessage(Handle, 1029u, ForceReadOnly ? 2 : 0, value);
						// The previous file is deleted only after the new name has been handed
						// over, and only in DeleteFile mode. An empty previous name is skipped.
						if (oldfilename != string.Empty && (int)m_CloseMode == (int)LlPreviewControlCloseMode.DeleteFile)
							System.IO.File.Delete(oldfilename);
						// Re-sends the stored slideshow mode after the new file has been opened.
						SlideshowMode = SlideshowMode; 
					}
				}
			}
		}

		/// <summary>
		/// Behaviour of the control when changing the file name or exiting.
		/// </summary>
		[Browsable(true)]
		[Description("Behaviour of the control when changing the file name or exiting.")]
		[DefaultValue(LlPreviewControlCloseMode.KeepFile)]
		public LlPreviewControlCloseMode CloseMode
		{
			get
			{
				return m_CloseMode;
			}
			set
			{
				m_CloseMode = value;
			}
		}


        private LlLanguage m_Language = LlLanguage.Default;

		/// <summary>
		/// Sets the language for the configuration dialogs.
		/// </summary>
		[Description("Sets the language for the configuration dialogs.")]
		[Localizable(true)]
		[DefaultValue(LlLanguage.Default)]
		public LlLanguage Language
		{
			get
			{
				return m_Language;
			}
			set
			{
				m_Language = value;
				SendMessage(Handle, 1030u, 12, (int)value);
			}
		}


        private string m_sSaveAsFilename;
		/// <summary>
		/// Default file name for 'Save As...' dialog.
		/// </summary>
		[Description("Default file name for 'Save As...' dialog.")]
		[Browsable(true)]
		[DefaultValue("")]
		public string SaveAsFileName
		{
			get
			{
				return m_sSaveAsFilename;
			}
			set
			{
				m_sSaveAsFilename = value;
				// At design time values are only stored. Handle_Created sends them once a run-time
				// handle exists.
				if (!DesignMode)
				{
					SendMessage(Handle, 1030u, 8,
						value);
				}
			}
		}


        private bool m_bShowUnprintableArea;
		/// <summary>
		/// Show or hide the unprintable area in the control.
		/// </summary>
		[Description("Show or hide the unprintable area in the control.")]
		[Browsable(true)]
		[DefaultValue(false)]
		public bool ShowUnprintableArea
		{
			get
			{
				return m_bShowUnprintableArea;
			}
			set
			{
				m_bShowUnprintableArea = value;
				if (!DesignMode)
				{
					SendMessage(Handle, 1030u, 18,
						value ? 1 : 0);
				}
			}
		}

		
		private bool m_bShowToolbar;
		/// <summary>
		/// Show or hide the default toolbar.
		/// </summary>
		[Description("Show or hide the default toolbar.")]
		[Browsable(true)]
		[DefaultValue(true)]
		public bool ShowToolbar
		{
			get
			{
				return m_bShowToolbar;
			}
			set
			{
				m_bShowToolbar = value;
				if (!DesignMode)
				{
					SendMessage(Handle, 1030u, 2,
						value ? 1 : 0);
				}
			}
		}

		private bool m_bShowThumbnails;
		/// <summary>
		/// Show or hide the thumbnail bar.
		/// </summary>
		[Description("Show or hide the thumbnail bar.")]
		[Browsable(true)]
		[DefaultValue(true)]
		public bool ShowThumbnails
		{
			get
			{
				return m_bShowThumbnails;
			}
			set
			{
				m_bShowThumbnails = value;
				if (!DesignMode)
				{
					SendMessage(Handle, 1030u, 20,
						value ? 1 : 0);
				}
			}
		}

		private static int ColorToColorref(Color clr)
		{
			// COLORREF order with red in the low byte, and alpha is dropped. Example: R=255,
			// G=128, B=0 gives 255 + 32768 + 0 = 33023 (0x0080FF).
			return clr.R + (clr.G << 8) + (clr.B << 16);
		}

		/// <summary>
		/// Background color.
		/// </summary>
		[Browsable(true)]
		[Description("Background color.")]
		public override Color BackColor
		{
			get
			{
				return base.BackColor;
			}
			set
			{
				base.BackColor = value;
				if (!DesignMode)
				{
					int nColor = ColorToColorref(value);
					SendMessage(Handle, 1030u, 10, nColor);
				}
			}
		}
		/// <summary>
		/// Current page.
		/// </summary>
		[Browsable(false)]
		[Description("Current page.")]
		public int CurrentPage
		{
			get
			{
				return SendMessage(Handle, 1045u, 0, 0);
			}
			set
			{
				if (!DesignMode)
				{
					SendMessage(Handle, 1044u, (int)value, 0);
				}
			}
		}
		/// <summary>
		/// Total page count.
		/// </summary>
		[Browsable(false)]
		[Description("Total page count.")]
		public int PageCount
		{
			get
			{
				return SendMessage(Handle, 1046u, 0, 0);
			}
		}

		private bool forceReadOnly;
		/// <summary>
		/// Always force file open as read only.
		/// </summary>
		[Description("Always force file open as read only.")]
		[Browsable(false)]
		public bool ForceReadOnly
		{
			get
			{
				return forceReadOnly;
			}
			set
			{
				forceReadOnly = value;
			}
		}
		/// <summary>
		/// Destructor that cleans up everything.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Detach runs first because, with an engine still attached, the FileName setter below
			// would ignore the empty name. In DeleteFile mode the file may already be deleted
			// here.
			Detach();
			if (FileName != string.Empty)
				FileName = "";
			base.Dispose(disposing);
		} // end Dispose
		#endregion
		#region Member functions

		/// <summary>
		/// Sets zoom ratio to 200%.
		/// </summary>
		public void ZoomTimes2()
		{
			SendMessage(Handle, 1038u, 0, 0);
		}
		
		/// <summary>
		/// Sets zoom ratio to 100%.
		/// </summary>
		public void ZoomRevert()
		{
			SendMessage(Handle, 1036u, 0, 0);
		}
		/// <summary>
		/// Resets zoom mode to window size.
		/// </summary>
		public void ZoomReset()
		{
			SendMessage(Handle, 1037u, 0, 0);
		}
		/// <summary>
		/// Prints the current page of the control.
		/// </summary>
		/// <param name="showPrintOptions">Determines whether the optional or default mode is to be used.</param>
		public void PrintCurrentPage(bool showPrintOptions)
		{
			SendMessage(Handle, 1055u, showPrintOptions ? 1 : 0, 0);
		}
		/// <summary>
		/// Prints the whole file.
		/// </summary>
		/// <param name="showPrintOptions">Determines whether the optional or default mode is to be used.</param>
		public void PrintAllPages(bool showPrintOptions)
		{
			SendMessage(Handle, 1056u, showPrintOptions ? 1 : 0, 0);
		}
		/// <summary>
		/// Goes to the first page of the control.
		/// </summary>
		public void GotoFirst()
		{
			SendMessage(Handle, 1044u, 0, 0);
		}
		
		/// <summary>
		/// Goes to the last page of the control.
		/// </summary>
		public void GotoLast()
		{
			int nPageCount = SendMessage(Handle, 1046u, 0, 0);
			// Page indices are zero-based, so the last page is count - 1.
			SendMessage(Handle, 1044u, nPageCount - 1, 0);
		}
		/// <summary>
		/// Goes to the next page of the control.
		/// </summary>
		public void GotoNext()
		{
			int nCurrent = SendMessage(Handle, 1045u, 0, 0);
			SendMessage(Handle, 1044u, nCurrent + 1, 0);
		}
		/// <summary>
		/// Goes to the preceding page of the control.
		/// </summary>
		public void GotoPrevious()
		{
			int nCurrent = SendMessage(Handle, 1045u, 0, 0);
			// Stops at the first page, so an index below 0 is never sent.
			if (nCurrent > 0)
				SendMessage(Handle, 1044u, nCurrent - 1, 0);
		}
		/// <summary>
		/// Function for setting the zoom level.
		/// </summary>
		/// <param name="percentage">Factor in percent.</param>
		[Obsolete("Use the LlZoomMode or LlZoomPredefined enumeration instead.")]
		public void SetZoom(int percentage)
		{
			SendMessage(Handle, 1034u, percentage, 0);
		}
		/// <summary>
		/// Function for setting the zoom mode.
		/// </summary>
		/// <param name="zoomMode">New zoom mode to be set.</param>
		/// <param name="value">Additional value. It represents the zoom factor (in %) for zoom mode PercentZoomFactor. For other modes, this parameter is ignored.</param>
		public void SetZoom(LlZoomMode zoomMode, double value)
		{
			// If we're dealing with a real zoom factor, first, calculate the real value.
			if (zoomMode == LlZoomMode.PercentZoomFactor)
			{
				// Emulate the old behaviour (max 3000%)
				if (value > 30)
				{
					// The value is a factor here, not a percentage: 30 means 3000%, the upper
					// limit kept.
					value = 30;
				}
				value *= 100;
			}
			// Example: 2.5 becomes 250. Convert.ToInt32 rounds halves to even, so 0.125 gives 12.5
			// and then 12.
			SendMessage(Handle, 1034u, Convert.ToInt32(value), (int)zoomMode);
		}
		/// <summary>
		/// Function for setting the zoom mode.
		/// </summary>
		/// <param name="zoomPredefined">New zoom mode to be set.</param>
		public void SetZoom(LlZoomPredefined zoomPredefined)
		{
			SendMessage(Handle, 1034u, Convert.ToInt32(zoomPredefined), 0);
		}
		/// <summary>
		/// Function for getting the zoom level.
		/// </summary>
		/// <returns>Current zoom level.</returns>
		public double GetZoom(LlZoomMode zoomMode)
		{
			// Returns the current zoom level of the preview control, also for LlZoomMode.PercentZoomFactor.
			int currentZoom = SendMessage(Handle, 1033u, 0, (int)zoomMode);
			if (zoomMode == LlZoomMode.PercentZoomFactor)
			{
				// Inverse of SetZoom, so a reply of 250 returns 2.5. Other modes return the raw
				// integer.
				return (double)currentZoom / 100;
			}
			else
			{
				return currentZoom;
			}
		}
		/// <summary>
		/// Passes a stgsys option to the control.
		/// </summary>
		/// <param name="option">Option name.</param>
		/// <param name="value">Value to be passed.</param>
		public void SetOptionString(string option, string value)
		{
			SendMessage(Handle, 1064u, option, value);
		}
		/// <summary>
		/// Retrieves the current value of a stgsys option.
		/// </summary>
		/// <param name="option">Option name for the query.</param>
		/// <returns>Current value.</returns>
		public string GetOptionString(string option)
		{
			// The first message returns only the length. The buffer is then sized at twice that
			// plus one, and the extra slot holds the terminating zero.
			int length = SendMessage(Handle, 1066u, option, "");
			System.Text.StringBuilder Result = new System.Text.StringBuilder(length * 2 + 1);
			// Call a second time with correct buffer size:
			SendMessage(Handle, 1065u, 
				option, Result);
			return Result.ToString();
		}

		/// <summary>
		/// Retrieves the current file name.
		/// </summary>
		/// <returns>File name as string.</returns>
		private string GetFileName()
		{
			int length = SendMessage(Handle, 1079u, 0, 0);
			// The same message is used for both steps. With wParam 0 and no buffer it returns the
			// length, and with the length and a buffer the second call fills it.
			System.Text.StringBuilder Result = new System.Text.StringBuilder(length * 2 + 1);
			// Call a second time with correct buffer size:
			SendMessage(Handle, 1079u, 
				length, Result);
			return Result.ToString();
		}
		
		#endregion

        /// <summary>
        /// Native callback registered in Handle_Created. nMsg 9 asks for a toolbar button's state,
        /// 1 reports a page change, 8 a button press and 12 the end of loading. Any other message,
        /// and any case that falls out of its inner logic, returns 0.
        /// </summary>
        private int GeneralLlStgsysCallback(Int16 nMsg, IntPtr lParam, int lUserParam)
        {
            switch (nMsg)
            {
                case 9:
                    // The control queries the state of a button on its default toolbar.
                    switch (lParam.ToInt32())
                    {
                        // Each reply is the configured LlButtonState value minus one, so a state
                        // whose enum value is 1 is answered as 0. Button IDs not listed here break
                        // out and get 0.
                        case 100:
                            return (int)ToolbarButtons.ZoomTimes2 - 1;
                        case 101:
                            return (int)ToolbarButtons.ZoomRevert - 1;
                        case 102:
                            return (int)ToolbarButtons.GotoFirst - 1;
                        case 103:
                            return (int)ToolbarButtons.GotoLast - 1;
                        case 104:
                            return (int)ToolbarButtons.GotoPrev - 1;
                        case 105:
                            return (int)ToolbarButtons.GotoNext - 1;
                        case 108:
                            return (int)ToolbarButtons.ZoomReset - 1;
                        case 112:
                            return (int)ToolbarButtons.PrintCurrentPage - 1;
                        case 113:
                            return (int)ToolbarButtons.PrintAllPages - 1;
                        case 114:
                            return (int)ToolbarButtons.Exit - 1;
                        case 115:
                            return (int)ToolbarButtons.SendTo - 1;
                        case 116:
                            return (int)ToolbarButtons.SaveAs - 1;
                        case 117:
                            return (int)ToolbarButtons.PrintToFax - 1;
                        case 125:
                            return (int)ToolbarButtons.ZoomCombo - 1;
                        case 126:
                            return (int)ToolbarButtons.SlideshowMode - 1;
                        case 124:
                            return (int)ToolbarButtons.PageRange - 1;
                        default:
                            break;
                    }
                    break;
                case 1:
                    // Page has changed.
                    if (PageChanged != null)
                    {
                        PageChangedEventArgs e = new PageChangedEventArgs();
                        e.NewIndex = lParam.ToInt32();
                        PageChanged(this, e);
                    }
                    break;
                case 8:
                    // A button on the default toolbar was pressed
                    if (ButtonPress != null)
                    {
                        ButtonPressEventArgs e = new ButtonPressEventArgs();
                        // False = default behaviour
                        e.Ignore = false;
                        e.ButtonID = lParam.ToInt32();
                        // Notify the event.
                        ButtonPress(this, e);
                        // Returning 1 makes the control skip its own handling of the button. With
                        // no subscriber the case breaks and 0 is returned, so the default action
                        // runs.
                        if (e.Ignore)
                        {
                            // Not 0 -> default behaviour is ignored
                            return 1;
                        }
                        else
                        {
                            return 0;
                        }

                    }
                    break;
                case 12:
                    // The file has been loaded
                    if (LoadFinished != null)
                    {
                        LoadFinishedEventArgs e = new LoadFinishedEventArgs();
                        // Any nonzero lParam counts as success.
                        e.isSuccessful = (lParam.ToInt32() != 0) ? true : false;
                        // Notify the event.
                        LoadFinished(this, e);
                    }
                    break;
                default:
                    break;
            }
            return 0;
        }

		/// <summary>
		/// Refresh the whole toolbar - necessary if toolbar properties have been changed.
		/// </summary>
		public void RefreshToolbar()
		{
			SendMessage(Handle, 1059u, 0, 0);
		}

		internal void Attach(ListLabel parentComponent)
        {
            if (this.attachedParent != null)
            {
                this.Detach();
            }
            this.attachedParent = parentComponent;
            // An earlier engine is detached first, which in DeleteFile mode deletes the file
            // currently shown. Reading Handle creates the window if it does not exist yet.
            attachedParent.Core.LlAssociatePreviewControl(this.Handle, 0);
        }
		
		
		internal void Detach()
		{
			// Captured before the association is dropped. It is deleted only when detaching
			// actually happens.
			string oldFileName = this.FileName;
			// When the engine's core handle is -1, nothing is done: the parent stays attached and
			// the file is kept.
			if (this.attachedParent != null && this.attachedParent.Core.Handle != -1)
			{
				this.attachedParent.Core.LlAssociatePreviewControl(IntPtr.Zero, 0);
				this.attachedParent = null;
				if (oldFileName != string.Empty && (int)m_CloseMode == (int)LlPreviewControlCloseMode.DeleteFile)
					System.IO.File.Delete(oldFileName);
			}
		}

		/// <summary>
		/// Kept in a field, not a local, so the delegate handed to native code stays reachable and
		/// is not collected while the window can still call it.
		/// </summary>
		protected LlStgsysCallbackHandler m_cb;
        /// <summary>
        /// Non-null while an engine is associated, and the FileName setter then accepts only an
        /// empty name.
        /// </summary>
        private ListLabel attachedParent;
		private LlPreviewControlCloseMode m_CloseMode;

		// Add a toolbar configuration object.
		// Important: this construct must be kept - otherwise, the user-level
		// configuration wouldn't be able to distinguish between already set
		// and still unset properties!
		private ListLabelPreviewButtons m_ToolbarButtons;
		
		/// <summary>
		/// Toolbar button states.
		/// </summary>
		[Description("Toolbar button states.")]
		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ListLabelPreviewButtons ToolbarButtons
		{
			get
			{
				return m_ToolbarButtons;
			}
			set
			{
				m_ToolbarButtons = value;
			}
		}

		/// <summary>
		/// Retrieves the real status of a button on the toolbar, according to
		/// its settings (screen width and so forth).
		/// </summary>
		/// <param name="buttonID">ID of the button (can be CMD_DEFAULT_2, CMD_DEFAULT_1 and so on)</param>
		/// <returns>Status bitmap; negative values are error codes.</returns>
		public int GetActualButtonState(int buttonID)
		{
			// The window is not queried at all while ShowToolbar is false.
			if (this.ShowToolbar)
				return SendMessage(Handle, 1069u, buttonID, 0);
			else
				// Error code; toolbar must be visible
				return -18;
		}

		/// <summary>
		/// Test for whether the current file can be closed safely - meaning it has been changed
		/// in design mode, and the user was asked whether he wants to save the changes or not.
		/// The function is useful f.e. if you swap several files in and out - see
		/// ASP.NET examples for more details.
		/// </summary>
		/// <returns>True if the file can be closed, false otherwise.</returns>
		public bool CanClose()
		{
			int canClose = SendMessage(Handle, 1032u, 0, 0);
			// Only an exact 1 gives true. A 0, a negative code or any other reply gives false.
			if (canClose == 1)
				return true;
			else
				return false;
		}

		/// <summary>
		/// Calls the object's Save As... function (see LL_PRV_ST_OPTIONSTR_SAVE_AS).
		/// </summary>
		public void SaveAs()
		{
			SendMessage(Handle, 1061u, 0, 0);
		}

		/// <summary>
		/// Calls the object's Send To... function (see LL_PRV_ST_OPTIONSTR_SENDTO_PARAM).
		/// </summary>
		public void SendTo()
		{
			SendMessage(Handle, 1063u, 0, 0);
		}

		private bool m_bIsSlideshowMode;
		/// <summary>
		/// Slideshow mode; read-only (show normal)
		/// </summary>
		public bool SlideshowMode
		{
			get
			{
				return m_bIsSlideshowMode;
			}
			set
			{
				m_bIsSlideshowMode = value;
				// A value of 2 switches slideshow on and 0 switches it off. The FileName setter
				// calls this again after each load.
				SendMessage(Handle, 1073u, value ? 2 : 0, 0);
			}
		}
	} // end class PreviewControl	


	/// <summary>
	/// Collection of toolbar button settings for stgsys control.
	/// </summary>
	/// <seealso cref="ListLabelPreviewControl.ToolbarButtons"/>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class ListLabelPreviewButtons
	{
		ListLabelPreviewControl m_Parent;
		LlButtonState m_PrintToFax;
		LlButtonState m_PrintAllPages;
		LlButtonState m_GotoFirst;
		LlButtonState m_SendTo;
		LlButtonState m_PrintCurrentPage;
		LlButtonState m_GotoPrev;
		LlButtonState m_GotoLast;
		LlButtonState m_Exit;
		LlButtonState m_SaveAs;
		LlButtonState m_GotoNext;
		LlButtonState m_ZoomTimes2;
		LlButtonState m_ZoomRevert;
		LlButtonState m_ZoomReset;
		LlButtonState m_PageRange;
		LlButtonState m_ZoomCombo;
        LlButtonState m_SlideshowMode;
		


		/// <summary>
		/// Constructor; sets all toolbar buttons to their default state.
		/// </summary>
		public ListLabelPreviewButtons(ListLabelPreviewControl parent)
		{
			// The parent must not be null, because every setter calls its RefreshToolbar, which
			// also creates the control's handle if it does not exist yet.
			m_Parent = parent;

			// Every button starts at Default, which the callback reports as Default minus one.
			m_PrintToFax = LlButtonState.Default;
			m_PrintAllPages = LlButtonState.Default;
			m_GotoFirst = LlButtonState.Default;
			m_SendTo = LlButtonState.Default;
			m_PrintCurrentPage = LlButtonState.Default;
			m_GotoPrev = LlButtonState.Default;
			m_GotoLast = LlButtonState.Default;
			m_Exit = LlButtonState.Default;
			m_SaveAs = LlButtonState.Default;
			m_GotoNext = LlButtonState.Default;
			m_ZoomTimes2 = LlButtonState.Default;
			m_ZoomRevert = LlButtonState.Default;
			m_ZoomReset = LlButtonState.Default;
			m_PageRange = LlButtonState.Default;
			m_ZoomCombo = LlButtonState.Default;
            m_SlideshowMode = LlButtonState.Default;
		}

		/// <summary>
		/// Print to fax
		/// </summary>
		public LlButtonState PrintToFax
		{
			get
			{
				return m_PrintToFax;
			}
			set
			{
				m_PrintToFax = value;
				// Each setter refreshes the toolbar. The window reads the states back through the
				// button query in GeneralLlStgsysCallback.
				m_Parent.RefreshToolbar();
			}
		} // end PrintToFax

		/// <summary>
		/// Print all pages
		/// </summary>
		public LlButtonState PrintAllPages
		{
			get
			{
				return m_PrintAllPages;
			}
			set
			{
				m_PrintAllPages = value;
				m_Parent.RefreshToolbar();
			}
		} // end PrintAllPages

		/// <summary>
		/// Goto first page of preview
		/// </summary>
		public LlButtonState GotoFirst
		{
			get
			{
				return m_GotoFirst;
			}
			set
			{
				m_GotoFirst = value;
				m_Parent.RefreshToolbar();
			}
		} // end GotoFirst

		/// <summary>
		/// Toolbar button for starting SendTo action
		/// </summary>
		public LlButtonState SendTo
		{
			get
			{
				return m_SendTo;
			}
			set
			{
				m_SendTo = value;
				m_Parent.RefreshToolbar();
			}
		} // end SendTo

		/// <summary>
		/// Print current page button
		/// </summary>
		public LlButtonState PrintCurrentPage
		{
			get
			{
				return m_PrintCurrentPage;
			}
			set
			{
				m_PrintCurrentPage = value;
				m_Parent.RefreshToolbar();
			}
		} // end PrintCurrentPage
		
		/// <summary>
		/// Goto previous page button
		/// </summary>
		public LlButtonState GotoPrev
		{
			get
			{
				return m_GotoPrev;
			}
			set
			{
				m_GotoPrev = value;
				m_Parent.RefreshToolbar();
			}
		} // end GotoPrev

		/// <summary>
		/// Goto last page button
		/// </summary>
		public LlButtonState GotoLast
		{
			get
			{
				return m_GotoLast;
			}
			set
			{
				m_GotoLast = value;
				m_Parent.RefreshToolbar();
			}
		} // end GotoLast

		/// <summary>
		/// Exit preview button
		/// </summary>
		public LlButtonState Exit
		{
			get
			{
				return m_Exit;
			}
			set
			{
				m_Exit = value;
				m_Parent.RefreshToolbar();
			}
		} // end Exit

		/// <summary>
		/// Toolbar button for starting LL_VIEWER_STGSYS_SAVEAS
		/// </summary>
		public LlButtonState SaveAs
		{
			get
			{
				return m_SaveAs;
			}
			set
			{
				m_SaveAs = value;
				m_Parent.RefreshToolbar();
			}
		} // end SaveAs

		/// <summary>
		/// Goto next page function
		/// </summary>
		public LlButtonState GotoNext
		{
			get
			{
				return m_GotoNext;
			}
			set
			{
				m_GotoNext = value;
				m_Parent.RefreshToolbar();
			}
		} // end GotoNext

		/// <summary>
		/// Zoom height * 2 function
		/// </summary>
		public LlButtonState ZoomTimes2
		{
			get
			{
				return m_ZoomTimes2;
			}
			set
			{
				m_ZoomTimes2 = value;
				m_Parent.RefreshToolbar();
			}
		} // end ZoomTimes2

		/// <summary>
		/// Zoom 100% function
		/// </summary>
		public LlButtonState ZoomRevert
		{
			get
			{
				return m_ZoomRevert;
			}
			set
			{
				m_ZoomRevert = value;
				m_Parent.RefreshToolbar();
			}
		} // end ZoomRevert


		/// <summary>
		/// Button for swtiching the zoom mode to view the whole page
		/// </summary>
		public LlButtonState ZoomReset
		{
			get
			{
				return m_ZoomReset;
			}
			set
			{
				m_ZoomReset = value;
				m_Parent.RefreshToolbar();
			}
		} // end ZoomReset

		/// <summary>
		/// Page range print button
		/// </summary>
		public LlButtonState PageRange
		{
			get
			{
				return m_PageRange;
			}
			set
			{
				m_PageRange = value;
				m_Parent.RefreshToolbar();
			}
		} // end PageRange

		/// <summary>
		/// Zoom combo
		/// </summary>
		public LlButtonState ZoomCombo
		{
			get
			{
				return m_ZoomCombo;
			}
			set
			{
				m_ZoomCombo = value;
				m_Parent.RefreshToolbar();
			}
		} // end ZoomCombo

		/// <summary>
		/// Slideshow mode
		/// </summary>
		public LlButtonState SlideshowMode
		{
			get
			{
				return m_SlideshowMode;
			}
			set
			{
				m_SlideshowMode = value;
				m_Parent.RefreshToolbar();
			}
		} // end SlideshowMode

	} // end class ListLabelPreviewButtons






	/// <summary>
	/// Exclude Events to be used, from designer code serialization. This code is loaded always
	/// at design time, similar to the ControlDesigner class.
	/// </summary>
	internal class PreviewControlDesigner : System.Windows.Forms.Design.ControlDesigner
	{
		/// <summary>
		/// Disable event capturing for our control at design time.
		/// </summary>
		protected override void PostFilterEvents(IDictionary events)
		{
			// Base filtering runs first, and then these events are taken out of the list the
			// designer offers for this control.
			base.PostFilterEvents(events);

			// Excluded because they can be static at design time
			events.Remove("BindingContextChanged");
			events.Remove("BackColorChanged");
			events.Remove("BackgroundImageChanged");
			events.Remove("Click");
			events.Remove("CausesValidationChanged");
			events.Remove("ChangeUICues");
			events.Remove("DoubleClick");
			events.Remove("ContextMenuChanged");
			events.Remove("ContextMenuChanged");
			events.Remove("CursorChanged");
			events.Remove("Enter");
			events.Remove("KeyDown");
			events.Remove("KeyPress");
			events.Remove("KeyUp");
			events.Remove("Layout");
			events.Remove("Leave");
			events.Remove("MouseDown");
			events.Remove("MouseEnter");
			events.Remove("MouseHover");
			events.Remove("MouseLeave");
			events.Remove("MouseMove");
			events.Remove("MouseUp");
			events.Remove("Move");
			events.Remove("QueryAccessibilityHelp");
			events.Remove("QueryContinueDrag");
			events.Remove("TextChanged");
			events.Remove("Validated");
			events.Remove("Validating");
		}
	}
}
