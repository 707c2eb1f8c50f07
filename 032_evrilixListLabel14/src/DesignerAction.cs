using System;
using System.ComponentModel;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// A menu item the component adds to the designer. Before the designer starts every action
	/// gets its menu id and is registered with the core; a selection of that id raises
	/// ExecuteAction, and the designer asks GetActionState whether the item is enabled.
	/// </summary>
	[ToolboxItem(false)]
	public class DesignerAction : System.ComponentModel.Component
	{
		private int m_MenuId;
		private string m_MenuText = string.Empty;
		private string m_MenuHierarchy = string.Empty;
		private string m_TooltipText = string.Empty;
		private int m_IconId;

		public event EventHandler ExecuteAction;
		public event GetActionStateHandler GetActionState;

		/// <summary>
		/// Menu id assigned by the core before the designer starts.
		/// </summary>
		[Browsable(false)]
		public int MenuId
		{
			get { return m_MenuId; }
			set { m_MenuId = value; }
		}

		public string MenuText
		{
			get { return m_MenuText; }
			set { m_MenuText = value; }
		}

		public string MenuHierarchy
		{
			get { return m_MenuHierarchy; }
			set { m_MenuHierarchy = value; }
		}

		public string TooltipText
		{
			get { return m_TooltipText; }
			set { m_TooltipText = value; }
		}

		public int IconId
		{
			get { return m_IconId; }
			set { m_IconId = value; }
		}

		/// <summary>
		/// Registers the action under its menu id with the component's core.
		/// </summary>
		internal void AddAction(ListLabel parent)
		{
			parent.Core.LlDesignerAddAction(m_MenuId, 0, m_MenuText, m_MenuHierarchy, m_TooltipText, m_IconId, 0);
		}

		internal void OnExecuteAction(EventArgs e)
		{
			if (ExecuteAction != null)
				ExecuteAction(this, e);
		}

		internal void OnGetActionState(GetActionStateEventArgs e)
		{
			if (GetActionState != null)
				GetActionState(this, e);
		}
	}
}
