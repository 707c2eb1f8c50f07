using System;
using System.Collections.Generic;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// A group of a ribbon tab that a plug-in fills: the menu entries and the tools it shows.
	/// </summary>
	public class RibbonGroupData
	{
		private readonly string groupId;
		private readonly MenuEntryList menuEntries = new MenuEntryList();
		private readonly List<PlugInMenuEntry> plugInMenuEntries = new List<PlugInMenuEntry>();
		private readonly ToolsDataList toolsDataList = new ToolsDataList();

		public RibbonGroupData(string groupId)
		{
			this.groupId = groupId;
			this.GroupText = groupId;
			this.DocumentRelated = true;
		}

		/// <summary>
		/// The key of the group in its tab.
		/// </summary>
		public string GroupId
		{
			get { return this.groupId; }
		}

		/// <summary>
		/// The caption of the group.
		/// </summary>
		public string GroupText { get; set; }

		/// <summary>
		/// Whether the group's tools are enabled only while a document is open.
		/// </summary>
		public bool DocumentRelated { get; set; }

		/// <summary>
		/// The menu entries shown in the group.
		/// </summary>
		public MenuEntryList MenuEntries
		{
			get { return this.menuEntries; }
		}

		/// <summary>
		/// The plug-in menu entries shown in the group.
		/// </summary>
		public List<PlugInMenuEntry> PlugInMenuEntries
		{
			get { return this.plugInMenuEntries; }
		}

		/// <summary>
		/// The tools shown in the group.
		/// </summary>
		public ToolsDataList ToolsDataList
		{
			get { return this.toolsDataList; }
		}

		/// <summary>
		/// The menu entry (or sub entry) whose tool has the key (its EntryID); null if none.
		/// </summary>
		public MenuEntry FindMenuEntry(string key)
		{
			return FindMenuEntry(this.menuEntries, key);
		}

		private static MenuEntry FindMenuEntry(MenuEntryList entries, string key)
		{
			foreach (MenuEntry entry in entries)
			{
				if (entry.EntryID.ToString() == key)
				{
					return entry;
				}
				MenuEntry found = FindMenuEntry(entry.SubMenuEntries, key);
				if (found != null)
				{
					return found;
				}
			}
			return null;
		}

		/// <summary>
		/// The plug-in menu entry (or sub entry) with the key; null if none.
		/// </summary>
		public PlugInMenuEntry FindPlugInMenuEntry(string key)
		{
			return FindPlugInMenuEntry(this.plugInMenuEntries, key);
		}

		private static PlugInMenuEntry FindPlugInMenuEntry(List<PlugInMenuEntry> entries, string key)
		{
			if (entries == null)
			{
				return null;
			}
			foreach (PlugInMenuEntry entry in entries)
			{
				if (entry.Key == key)
				{
					return entry;
				}
				PlugInMenuEntry found = FindPlugInMenuEntry(entry.SubEntries, key);
				if (found != null)
				{
					return found;
				}
			}
			return null;
		}
	}
}
