using System;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// The saved placement of a window: its bounds in the normal state, its window state (as int),
	/// its place when iconized and whether it was visible.
	/// </summary>
	[Serializable]
	public class CyFormProps : ICyFormProps
	{
		private int normalLeft;
		private int normalTop;
		private int normalWidth;
		private int normalHeight;
		private int windowState;
		private int iconizedLeft;
		private int iconizedTop;
		private bool visible = true;

		public int NormalLeft { get { return normalLeft; } set { normalLeft = value; } }
		public int NormalTop { get { return normalTop; } set { normalTop = value; } }
		public int NormalWidth { get { return normalWidth; } set { normalWidth = value; } }
		public int NormalHeight { get { return normalHeight; } set { normalHeight = value; } }
		public int WindowState { get { return windowState; } set { windowState = value; } }
		public int IconizedLeft { get { return iconizedLeft; } set { iconizedLeft = value; } }
		public int IconizedTop { get { return iconizedTop; } set { iconizedTop = value; } }
		public bool Visible { get { return visible; } set { visible = value; } }
	}
}
