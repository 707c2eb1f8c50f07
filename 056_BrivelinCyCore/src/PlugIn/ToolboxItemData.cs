using System;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// A pane a plug-in adds to the toolbox (dock area) of the main window: its control, caption
	/// and image. The pane's key is the full name of the control's class.
	/// </summary>
	public class ToolboxItemData
	{
		private readonly Control control;
		private readonly string text;
		private readonly Image image;

		public ToolboxItemData(Control control, string text, Image image)
		{
			this.control = control;
			this.text = text;
			this.image = image;
			this.Visible = true;
		}

		/// <summary>
		/// The control shown in the pane.
		/// </summary>
		public Control Control
		{
			get { return this.control; }
		}

		/// <summary>
		/// The caption of the pane.
		/// </summary>
		public string Text
		{
			get { return this.text; }
		}

		/// <summary>
		/// The image of the pane.
		/// </summary>
		public Image Image
		{
			get { return this.image; }
		}

		/// <summary>
		/// The key of the pane.
		/// </summary>
		public string Key
		{
			get { return this.control != null ? this.control.GetType().FullName : this.text; }
		}

		/// <summary>
		/// The key of the pane's image in the window's image list.
		/// </summary>
		public string ImageKey
		{
			get { return this.Key; }
		}

		/// <summary>
		/// Whether the pane is shown at start (a hidden one is added closed).
		/// </summary>
		public bool Visible { get; set; }
	}
}
