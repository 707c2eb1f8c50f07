/*
 * Logs an unhandled UI-thread exception, with its message and stack trace, as an error and then
 * calls Application.Reanimate. shouldTerminate builds a localized message with the stack trace and
 * lets the user answer Abort, Retry or Ignore. The MDIParent part declares nested list types that
 * pair tools with their data and menu entries. MenuBinding ties a menu id and text to a tool and
 * looks up entries by tool key. A session Guid is shared by the whole type.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using Infragistics.Shared;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTabbedMdi;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyMath;
using Torvolio.CyGUI.Base;

using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;

using Torvolio.CaltaRa;
using Torvolio.ZenlaFen;
using ResourceHelper = Torvolio.ZenlaFen.ResourceHelper;





namespace ErrorHandling
{
	#region ErrorHandler

	internal class ErrorHandler
	{
		/// <summary>
		/// Returns without rethrowing, so the message loop keeps running after the log entry and
		/// the Reanimate call.
		/// </summary>
		public void OnThreadException( object sender, ThreadExceptionEventArgs t )
		{
			Logging.Log( this, "OnThreadException",
				string.Format(
					"{0}{1}{1}Stack Trace:{1}{2}",
					t.Exception.Message,
					Environment.NewLine,
					t.Exception.StackTrace
				),
				LoggingType.Error );

			
			// Called only after the log write, so the failure is recorded before the application
			// is reanimated.
			Torvolio.CyCore.Application.Reanimate();
		}
		
		static DialogResult shouldTerminate( Exception e )
		{
			// Resulting text is the localized lead string, then the message with no separator
			// between them, two newlines, "Stack Trace:", a newline and the trace.
			string msg = string.Format(
				"{0}{1}{2}{2}Stack Trace:{2}{3}",
				ResourceHelper.GetString(
				"strApplicationExceptionMsg" ),
				e.Message,
				Environment.NewLine,
				e.StackTrace );

			// The caller gets the button the user pressed: Abort, Retry or Ignore.
			return MessageBox.Show(
				msg,
				ResourceHelper.GetString( "strApplicationExceptionTitle" ),
				MessageBoxButtons.AbortRetryIgnore,
				MessageBoxIcon.Stop );
		}
	}

	#endregion ErrorHandler
}







namespace Torvolio.ZenlaFen
{
	public partial class MDIParent : Form, IMDIParent
	{
		/// <summary>
		/// Derived from List<KeyValuePair<ToolBase, ToolsData>>,
		/// to simplify its usage.
		/// </summary>
		private class ToolCategoryEntries : List<KeyValuePair<ToolBase, ToolsData>>
		{}

		private class CategoryToolMap :
			List<KeyValuePair<ToolBase, ToolCategoryEntries>>
		{
			public CategoryToolMap()
			{
			}
		}

		private class ToolEntryList : List<KeyValuePair<ToolBase, MenuEntry>>
		{}

		/// <summary>
		/// Binds a menu's Guid and text to its owning tool; toolMenuEntryMap holds the menu entry
		/// of each tool.
		/// </summary>
		private class MenuBinding
		{
			public Guid menuID;
			public string menuText;
			public ToolBase tool;
			public readonly ToolEntryList toolMenuEntryMap =
				new ToolEntryList();

			public MenuBinding( 
				Guid menuID, string menuText, ToolBase tool )
			{
				this.menuID = menuID;
				this.menuText = menuText;
				this.tool = tool;
			}

			/// <summary>
			/// Linear search that compares tool Key values rather than references, so another
			/// instance with the same key matches; the first match wins and null means none.
			/// </summary>
			public MenuEntry FindTool( ToolBase tool )
			{
				foreach ( KeyValuePair<ToolBase, MenuEntry> pair in
					this.toolMenuEntryMap )
				{
					if ( pair.Key.Key == tool.Key )
					{
						return pair.Value;
					}
				}

				return null;
			}
		}

		private class MenuNodeList : 
			List<MenuBinding>
		{}

		private class NamedToolsDataList : 
			List<KeyValuePair<string, ToolsData>>
		{}

		/// <summary>
		/// Created once when the type initializes, so every MDIParent in the process shares this
		/// one id.
		/// </summary>
		private static System.Guid sessionId = System.Guid.NewGuid();
	}
}
