using System;

namespace Torvolio.CyGUI
{
	/// <summary>
	/// The button is identified by its Guid, and the data is passed through untyped.
	/// </summary>
	public delegate void ButtonClickHandler(Guid buttonGuid, object data);
	public delegate void ButtonRightClickHandler(Guid buttonGuid, object data);

	public enum ButtonType
	{
		PopupButton,
		PushButton,
		CheckButton,
		// the kinds that the window's temporary how-buttons are made for (003_TorvolioZenlaFen/src/MDIParent.CategoryToolsAndHowButtons.cs), each its own
		StateButton,
		Button,
		PopupMenu
	}

}
