using System;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// An entry a plug-in adds to a menu or a ribbon group of the main window: a button, a check
	/// button or a popup with sub entries. The window makes a tool of it keyed by its
	/// <see cref="EntryID"/> and calls <see cref="ClickHandler"/> when it is clicked.
	/// </summary>
	public class MenuEntry
	{
		/// <summary>
		/// The kind of the entry.
		/// </summary>
		public enum EntryType
		{
			/// <summary>a button</summary>
			Button,
			/// <summary>a button that stays checked or unchecked</summary>
			Check,
			/// <summary>a popup menu holding the sub entries</summary>
			Popup,
			// the window's names (003 MDIParent.RibbonToolsAndSettings.cs): its twin 075 MDIParent.RibbonToolsAndSettings.cs makes the same tools for Check and Popup
			StateButton = Check,
			PopUp = Popup
		}

		private readonly Guid entryID;
		private readonly MenuEntryList subMenuEntries = new MenuEntryList();

		public MenuEntry(Guid entryID)
		{
			this.entryID = entryID;
			this.ImageIndex = -1;
			this.DocumentRelated = true;
			this.MenuEntryType = EntryType.Button;
		}

		/// <summary>
		/// The identity of the entry (the key of its tool in the window).
		/// </summary>
		public Guid EntryID
		{
			get { return this.entryID; }
		}

		/// <summary>
		/// The text shown.
		/// </summary>
		public string Text { get; set; }

		/// <summary>
		/// The index of the entry's image in the image list given with it (-1: none).
		/// </summary>
		public int ImageIndex { get; set; }

		/// <summary>
		/// Called when the entry is clicked.
		/// </summary>
		public MenuEntryClickEventHandler ClickHandler { get; set; }

		/// <summary>
		/// Whether the entry is enabled only while a document is open.
		/// </summary>
		public bool DocumentRelated { get; set; }

		/// <summary>
		/// Whether a separator goes before the entry.
		/// </summary>
		public bool FirstInGroup { get; set; }

		/// <summary>
		/// The kind of the entry.
		/// </summary>
		public EntryType MenuEntryType { get; set; }

		/// <summary>
		/// Whether a check entry starts checked.
		/// </summary>
		public bool InitiallyChecked { get; set; }

		/// <summary>
		/// The entries of a popup entry.
		/// </summary>
		public MenuEntryList SubMenuEntries
		{
			get { return this.subMenuEntries; }
		}
	}
}
