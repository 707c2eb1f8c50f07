using System;
using System.Windows.Forms;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Tools;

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
			Button = 1,
			// the core's push button (its select, delete, close-views and new-view tools)
			PushButton = 2,
			StateButton = 3,
			// the thermal bridge plug-in's tools
			CommandButton = 4,
			// the same kinds under other names: AddPlugInTool of 075_TorvolioZenlaFen/src/MDIParent.RibbonToolsAndSettings.cs:35-43 makes a
			// state button of ButtonWithState, a push button of ButtonWithoutState and a popup of Menu where its copy,
			// AddRibbonTool of 003_TorvolioZenlaFen/src/MDIParent.RibbonToolsAndSettings.cs:24-28, names StateButton, Button and PopUpMenu
			ButtonWithState = StateButton,
			ButtonWithoutState = Button,
			// a toggle of a toolbar (on/off): the Brivelin window makes a state button of it
			ToggleSingle = 5,
			Popup = 9,
			// one kind under two spellings: InsertPlugInTools of 002_BrivelinZenlaFen/src/MDIParent.ViewsAndUndoLists.cs:436 makes a
			// popup of PopupMenu where its copy, 003's AddRibbonTool (MDIParent.RibbonToolsAndSettings.cs:28), names PopUpMenu
			PopupMenu = PopUpMenu,
			PopUpMenu = 11,
			Menu = PopUpMenu,
			MenuWithSubTools = 13,
			Submenu,
			// a tool holding sub tools (the surface editor's and the Brivelin constructional parts' tools)
			SubTool = 15,
			DropDown = 16,
			// the converter plug-in's items of a category tool
			DropDownItem = 17,
			HowButton = 18,
			CustomContainer,
			AssignedToMenu,
			// a category tool of the Brivelin constructional parts
			CategoryTool = 21,
			// a tool placing an object of a base object type, or one of its kinds or how tools (the constructional
			// parts' tools, SubTool in its Brivelin twin)
			SpecializedTool = 22,
			// the roof plug-in's object and how tools
			BaseObject = 23,
			// the plan composition plug-in's tools that act at once when clicked
			Immediate = 24,
			Locking = 25,
			NonLocking,
			// the 2D graphics plug-in's tools that wait for clicks in the view
			MouseClick = 27,
			// a category tool whose kinds are chosen in its popup (the constructional parts' wall, ceiling,
			// window... tools, CategoryTool in its Brivelin twin)
			SimpleToolObject = 28,
			// the terrain plug-in's object and how tools (they start drawing tools)
			TYPE_2 = 29,
			/// <summary>A tool that starts tools only (it takes its right click itself).</summary>
			ToolsOnly = 30,
			/// <summary>A tool that opens a form only (it takes its right click itself).</summary>
			FormOnly,
			/// <summary>The plain tool (the ToolsData default): a push button that takes its right click itself, as
			/// the Brivelin window treats it with Command.</summary>
			Tool,
			/// <summary>A push button of the Brivelin window.</summary>
			Simple,
			/// <summary>The C1 assistant's project tools: a push button.</summary>
			SimpleTool,
			/// <summary>The solar plug-in's ribbon menu of hole tools (handed to RibbonToolAddPopupMenu).</summary>
			Exclusive,
			/// <summary>The terrain plug-in's menus of forming and element tools.</summary>
			TYPE_0,
			/// <summary>The terrain plug-in's north arrow and excavation tools.</summary>
			TYPE_1,
			/// <summary>The stair plug-in's object tool and its how tools.</summary>
			SubAndHowTools,
			/// <summary>The roof plug-in's toggle tool.</summary>
			ToggleButton,
			/// <summary>The constructional parts' state tool.</summary>
			StateObject,
			/// <summary>The roof plug-in's menus of roof and dormer tools.</summary>
			Sub,
			/// <summary>The plan composition plug-in's tool of fused plans.</summary>
			PostFused,
			/// <summary>A popup holding a control: AddPopupSubTools of 003_TorvolioZenlaFen/src/MDIParent.ToolbarTools.cs:429 makes a
			/// PopupControlContainerTool of it where its copy, ToolbarAddPopupToolSubTools of
			/// 075_TorvolioZenlaFen/src/MDIParent.ToolbarTools.cs:362, names CustomContainer.</summary>
			PopupControlContainerTool = CustomContainer,
			/// <summary>A category tool whose checked state button is its selected sub tool (003 MDIParent.CategoryToolClick.cs).</summary>
			Category = 45,
			/// <summary>The converter plug-in's category tools.</summary>
			CategoryRelated,
			/// <summary>The converter plug-in's ribbon kind of its category tools.</summary>
			RibbonGroupRelated
		}

		/// <summary>
		/// How the main window shows the tool's button.
		/// </summary>
		public enum ToolStyle
		{
			/// <summary>The window's usual style.</summary>
			None,
			ImageOnly,
			ImageAndText,
			CheckButton,
			// named by the roof construction plug-in
			TticImageOnly,
			// 002_BrivelinZenlaFen/src/MDIParent.ToolbarTools.cs shows a tool's text beside its image for IconAndText where its
			// twin 003_TorvolioZenlaFen/src/MDIParent.ToolbarTools.cs does it for ImageAndText.
			IconAndText = ImageAndText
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
		private TypeOfTool? ribbonToolType;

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

		private Type attachedBaseObjectType;
		private int attachedBaseObjectSubType;

		/// <summary>
		/// Sets the kind (type and sub type) of base object the tool makes (it is enabled when objects
		/// of that kind may be made).
		/// </summary>
		public void AttachToBaseObjectType(Type type, int subType = 0)
		{
			this.attachedBaseObjectType = type;
			this.attachedBaseObjectSubType = subType;
		}

		public object Tag { get; set; }

		/// <summary>
		/// The kind of the tool's button on the ribbon; the kind of the tool when not set.
		/// </summary>
		public TypeOfTool RibbonToolType
		{
			get { return this.ribbonToolType ?? this.toolType; }
			set { this.ribbonToolType = value; }
		}

		/// <summary>
		/// The ribbon group the tool goes into (its text is the group's key); null: the group the
		/// tool is added with.
		/// </summary>
		public object RibbonGroup { get; set; }

		public ToolStyle DisplayStyle { get; set; }

		/// <summary>
		/// True: the tool goes onto the main toolbar only, not onto the ribbon.
		/// </summary>
		public bool IgnoreRibbonOnAddingTool { get; set; }

		/// <summary>
		/// True: the click handler gets the tool's own ID instead of the ID of the button clicked.
		/// </summary>
		public bool UseIdAsParentId { get; set; }

		/// <summary>
		/// The control a container tool (<see cref="TypeOfTool.CustomContainer"/>) drops down.
		/// </summary>
		public Control ContainerControl { get; set; }

		/// <summary>
		/// Makes the kind of base object the tool makes (<see cref="AttachToBaseObjectType"/>)
		/// visible in the view, so that what the tool makes can be seen.
		/// </summary>
		public void EnsureObjectVisibility(IView view)
		{
			if (this.attachedBaseObjectType != null)
			{
				Tool.EnsureVisibiliy(view, this.attachedBaseObjectType);
			}
		}

		/// <summary>
		/// The right click of a tool without a right click handler: the dialog of the default
		/// properties of the kind of base object the tool makes (nothing when it makes none).
		/// </summary>
		public void DefaultRightClickHandler()
		{
			if (this.attachedBaseObjectType == null)
			{
				return;
			}
			foreach (BaseProperties properties in Application.BaseProps)
			{
				if (properties.BaseObjectType == this.attachedBaseObjectType && properties.BaseObjectSubType == this.attachedBaseObjectSubType)
				{
					properties.ShowDialog();
					return;
				}
			}
		}

		/// <summary>
		/// Takes all values of the other description of the same tool (all but its ID).
		/// </summary>
		public void UpdateToolsData(ToolsData source)
		{
			if (source == null || source == this)
			{
				return;
			}
			this.toolType = source.toolType;
			this.ribbonToolType = source.ribbonToolType;
			this.toolName = source.toolName;
			this.toolTipText = source.toolTipText;
			this.toolImageIndex = source.toolImageIndex;
			this.toolClickHandler = source.toolClickHandler;
			this.toolRightClickHandler = source.toolRightClickHandler;
			this.subOrHowTools = source.subOrHowTools;
			this.isChecked = source.isChecked;
			this.enabled = source.enabled;
			this.visible = source.visible;
			this.documentRelated = source.documentRelated;
			this.Caption = source.Caption;
			this.FirstInGroup = source.FirstInGroup;
			this.IsHiddenByDefault = source.IsHiddenByDefault;
			this.ToolBarSetting = source.ToolBarSetting;
			this.attachedBaseObjectType = source.attachedBaseObjectType;
			this.attachedBaseObjectSubType = source.attachedBaseObjectSubType;
			this.Tag = source.Tag;
			this.RibbonGroup = source.RibbonGroup;
			this.DisplayStyle = source.DisplayStyle;
			this.IgnoreRibbonOnAddingTool = source.IgnoreRibbonOnAddingTool;
			this.UseIdAsParentId = source.UseIdAsParentId;
			this.ContainerControl = source.ContainerControl;
		}
	}
}
