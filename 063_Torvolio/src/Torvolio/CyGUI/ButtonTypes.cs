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
		CheckButton
	}

}
