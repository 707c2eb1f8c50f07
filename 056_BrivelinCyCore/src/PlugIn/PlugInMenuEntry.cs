using System;
using System.Collections.Generic;
using Torvolio.CyPlugIn;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// A menu entry that a plug-in adds to the main menus: its plug-in, name, menu and group, click
	/// handler, image and sub entries.
	/// </summary>
	public class PlugInMenuEntry
	{
		private readonly IPlugIn plugIn;
		private readonly Guid entryID;

		public PlugInMenuEntry(IPlugIn plugIn, string name, MenuCategories category, SubMenuCategories subCategory, MenuEntryEventHandler eventHandler)
			: this(plugIn, name, category, subCategory, eventHandler, -1, null)
		{
		}

		public PlugInMenuEntry(IPlugIn plugIn, string name, MenuCategories category, SubMenuCategories subCategory, MenuEntryEventHandler eventHandler, int imageIndex, List<PlugInMenuEntry> subEntries)
		{
			this.plugIn = plugIn;
			this.entryID = Guid.NewGuid();
			this.Name = name;
			this.Category = category;
			this.SubCategory = subCategory;
			this.EventHandler = eventHandler;
			this.ImageIndex = imageIndex;
			this.SubEntries = subEntries;
			this.EntryIndex = -1;
			this.DocumentRelated = true;
		}

		public IPlugIn PlugIn
		{
			get { return this.plugIn; }
		}

		public Guid EntryID
		{
			get { return this.entryID; }
		}

		/// <summary>
		/// The key of the entry in the main window's tools: the plug-in's type and the entry name.
		/// </summary>
		public string Key
		{
			get { return (this.plugIn != null ? this.plugIn.GetType().FullName : string.Empty) + "." + this.Name; }
		}

		public string Name { get; set; }

		public MenuCategories Category { get; set; }

		public SubMenuCategories SubCategory { get; set; }

		public MenuEntryEventHandler EventHandler { get; set; }

		/// <summary>
		/// The image of the entry in the host's menu images (<see cref="IPlugInHost.MenuAddImage"/>); -1 for none.
		/// </summary>
		public int ImageIndex { get; set; }

		/// <summary>
		/// The position of the entry within its group; -1 for the end.
		/// </summary>
		public int EntryIndex { get; set; }

		/// <summary>
		/// The number of the entry among the entries of its plug-in (the main window finds an
		/// entry's key by its plug-in and this number).
		/// </summary>
		public int PlugInIndex { get; set; }

		public List<PlugInMenuEntry> SubEntries { get; set; }

		public bool FirstInGroup { get; set; }

		public bool IsCheckable { get; set; }

		public bool DocumentRelated { get; set; }

		/// <summary>
		/// When the entry is enabled.
		/// </summary>
		public MenuEntryActivation Activate { get; set; }
	}
}
