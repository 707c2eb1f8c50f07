using System;
using System.Drawing;

namespace Torvolio.CyGUI
{
	/// <summary>
	/// Describes a button that a tool shows in the how-bar of the main window: the button is
	/// identified by its Guid, which is also the key of the toolbar tool made for it.
	/// </summary>
	public class ButtonDescriptor
	{
		private Guid buttonGuid = Guid.Empty;
		private ButtonType buttonType = ButtonType.Button;
		private Image buttonImage;
		private string toolTip = string.Empty;
		private ButtonClickHandler clickHandler;

		public Guid ButtonGuid
		{
			get { return buttonGuid; }
			set { buttonGuid = value; }
		}

		public ButtonType ButtonType
		{
			get { return buttonType; }
			set { buttonType = value; }
		}

		public Image ButtonImage
		{
			get { return buttonImage; }
			set { buttonImage = value; }
		}

		public string ToolTip
		{
			get { return toolTip; }
			set { toolTip = value; }
		}

		/// <summary>
		/// Runs when the button is clicked, with the button's Guid; may be null.
		/// </summary>
		public ButtonClickHandler ClickHandler
		{
			get { return clickHandler; }
			set { clickHandler = value; }
		}
	}
}
