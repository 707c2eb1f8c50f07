/*
 * Declares the MDI parent form's private bookkeeping types: ordered lists that pair tools with
 * their data, groups of such lists, and per-menu records that pair each tool with its menu entry.
 * Because these are lists of key/value pairs rather than dictionaries, duplicate keys are allowed
 * and lookups are linear scans.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.Windows.Forms;
using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinToolbars;
using Brivelin.CyCore;
using Brivelin.CyCore.Dialogs;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Exceptions;
using Brivelin.CyVisu.Logger;

namespace Brivelin.ZenlaFen
{
	/// <summary>
	/// IE type MDI Parent Window.
	/// </summary>
	public partial class MDIParent : System.Windows.Forms.Form, Brivelin.CyCore.IMDIParent
	{
        #region Class Private fields
        /// <summary>
        /// Initialised once when the class is first used, so every MDIParent instance in the
        /// process shares the same value.
        /// </summary>
        private static Guid sessionId = Guid.NewGuid();

        // Nested classes
        private class ToolDataList : System.Collections.Generic.List<KeyValuePair<ToolBase, ToolsData>>
		{
			public ToolDataList()
			{
			}
		}

		/// <summary>
		/// Nests ToolDataList, so each entry pairs a tool with its own list of tool/data pairs.
		/// </summary>
		private class ToolGroupList : System.Collections.Generic.List<KeyValuePair<ToolBase, ToolDataList>>
		{
			public ToolGroupList()
			{
			}
		}

		private class ToolMenuEntryList : System.Collections.Generic.List<KeyValuePair<ToolBase, MenuEntry>>
		{
			public ToolMenuEntryList()
			{
			}
		}

		private class ToolMenu
		{
			public Guid menuID;

			public string menuText;

			public ToolBase tool;

			public readonly ToolMenuEntryList toolMenuEntryMap = new ToolMenuEntryList();

			public ToolMenu(Guid menuID, string menuText, ToolBase tool)
			{
				this.menuID = menuID;
				this.menuText = menuText;
				this.tool = tool;
			}

			/// <summary>
			/// Matches on the tools' Key values rather than on reference, so a different ToolBase
			/// instance with the same key still finds the entry. The first match in insertion order
			/// wins, and null is returned when nothing matches.
			/// </summary>
			public MenuEntry FindTool(ToolBase tool)
			{
				foreach (KeyValuePair<ToolBase, MenuEntry> entry in toolMenuEntryMap)
				{
					if (entry.Key.Key == tool.Key)
					{
						return entry.Value;
					}
				}

				return null;
			}
		}

		private class ToolMenuList : System.Collections.Generic.List<ToolMenu>
		{
			public ToolMenuList()
			{
			}
		}

		private class NamedToolsDataList : System.Collections.Generic.List<KeyValuePair<string, ToolsData>>
		{
			public NamedToolsDataList()
			{
			}
		}
        #endregion
    }
}
