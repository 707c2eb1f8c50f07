using System;
using Torvolio.CyCore.Settings;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// The description of a tool that a plug-in adds to the main window (toolbar, ribbon, menu,
	/// category): its identity, kind, name, tooltip, image and handlers, and its sub tools (the
	/// tools of a popup or the how-buttons of a tool).
	/// </summary>
	public class ToolsData
	{
		/// <summary>
		/// The kind of the tool.
		/// </summary>
		public enum TypeOfTool
		{
			Tool,
			Button,
			PushButton,
			StateButton,
			CommandButton,
			ButtonWithState,
			ButtonWithoutState,
			ToggleSingle,
			Simple,
			Popup,
			PopupMenu,
			PopUpMenu,
			Menu,
			MenuWithSubTools,
			Submenu,
			SubTool,
			DropDown,
			DropDownItem,
			HowButton,
			CustomContainer,
			AssignedToMenu,
			CategoryTool,
			SpecializedTool,
			BaseObject,
			Immediate,
			Locking,
			NonLocking,
			MouseClick,
			SimpleToolObject,
			TYPE_2
		}

		private readonly Guid toolID;
		private TypeOfTool toolType;
		private string toolName;
		private string toolTipText;
		private int toolImageIndex;
		private ToolClickEventHandler toolClickHandler;
		private ToolRightClickEventHandler toolRightClickHandler;
		private ToolsDataList subOrHowTools;
		private bool isChecked;
		private bool enabled;
		private bool visible;
		private bool documentRelated;

		public ToolsData(Guid toolID)
		{
			this.toolID = toolID;
			this.toolType = TypeOfTool.Tool;
			this.toolName = string.Empty;
			this.toolTipText = string.Empty;
			this.toolImageIndex = -1;
			this.enabled = true;
			this.visible = true;
			this.documentRelated = true;
			this.ToolBarSetting = eToolBarSetting.visible;
		}

		public Guid ToolID
		{
			get { return this.toolID; }
		}

		/// <summary>
		/// The key of the tool in the main window's tools (its ID as text).
		/// </summary>
		public string Key
		{
			get { return this.toolID.ToString(); }
		}

		public TypeOfTool ToolType
		{
			get { return this.toolType; }
			set { this.toolType = value; }
		}

		public string ToolName
		{
			get { return this.toolName; }
			set { this.toolName = value; }
		}

		public string ToolTipText
		{
			get { return this.toolTipText; }
			set { this.toolTipText = value; }
		}

		/// <summary>
		/// The image of the tool in its image list; -1 for none.
		/// </summary>
		public int ToolImageIndex
		{
			get { return this.toolImageIndex; }
			set { this.toolImageIndex = value; }
		}

		public ToolClickEventHandler ToolClickHandler
		{
			get { return this.toolClickHandler; }
			set { this.toolClickHandler = value; }
		}

		public ToolRightClickEventHandler ToolRightClickHandler
		{
			get { return this.toolRightClickHandler; }
			set { this.toolRightClickHandler = value; }
		}

		/// <summary>
		/// The sub tools of a popup or menu tool, or the how-buttons of a tool; null for none.
		/// </summary>
		public ToolsDataList SubOrHowTools
		{
			get { return this.subOrHowTools; }
			set { this.subOrHowTools = value; }
		}

		public bool Checked
		{
			get { return this.isChecked; }
			set { this.isChecked = value; }
		}

		public bool Enabled
		{
			get { return this.enabled; }
			set { this.enabled = value; }
		}

		public bool Visible
		{
			get { return this.visible; }
			set { this.visible = value; }
		}

		/// <summary>
		/// True (the default): the tool is enabled only while a document is open.
		/// </summary>
		public bool DocumentRelated
		{
			get { return this.documentRelated; }
			set { this.documentRelated = value; }
		}

		/// <summary>
		/// The text of the tool in menus and ribbon; the tool name when not set.
		/// </summary>
		public string Caption { get; set; }

		/// <summary>
		/// True: a separator stands before the tool.
		/// </summary>
		public bool FirstInGroup { get; set; }

		public bool IsHiddenByDefault { get; set; }

		public eToolBarSetting ToolBarSetting { get; set; }

		/// <summary>
		/// The kind of base object the tool makes (it is enabled when objects of that kind may be made).
		/// </summary>
		public Type AttachToBaseObjectType { get; set; }

		public object Tag { get; set; }
	}
}
