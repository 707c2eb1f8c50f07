/*
 * A picture box that keeps a preview image apart from the image it displays. PreviewImage stores
 * the preview, and ShowPreview decides whether it is put into Image or Image is cleared. Between
 * BeginInit and EndInit both setters only record their values; EndInit loads the default image,
 * clears Image and ends that phase. A context menu toggles image scaling and aspect ratio, with
 * its checkmarks kept in step with those properties.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Picture box that shows a preview image.
	/// </summary>
	[ToolboxItem(true)]
	[ToolboxBitmap(typeof(PreviewPictureBox), "Torvolio.CyGUI.Controls.PreviewPictureBox.bmp")]
	public class PreviewPictureBox : UltraPictureBox, ISupportInitialize
	{
		private bool _isInitializing = false;
		private bool _showPreview = true;

		private System.Drawing.Image _previewImage = null;
		private string _previewName = string.Empty;
		private string _previewDescription = string.Empty;

		/// <summary>
		/// PreviewPictureBox ctor.
		/// </summary>
		public PreviewPictureBox()
		{
			// Handlers and checkmarks refer to the menu items by index, so item 0 must stay the
			// scaling entry and item 1 the aspect-ratio entry.
			ContextMenu				= new ContextMenu();

			ContextMenu.MenuItems.Add(ResourceHelper.GetString("mnuScaleImage"), new System.EventHandler(this.ScaleImageMenu));
			ContextMenu.MenuItems.Add(ResourceHelper.GetString("mnuMaintainAspectRatio"), new System.EventHandler(this.MaintainAspectRatioMenu));
			ContextMenu.MenuItems[0].Checked = this.ScaleImage == Infragistics.Win.ScaleImage.OnlyWhenNeeded;
			ContextMenu.MenuItems[1].Checked = MaintainAspectRatio;
		}

		/// <summary>
		/// Sets the property which states if the image should be displayed or not..
		/// </summary>
		[Browsable(false)]
		public bool ShowPreview
		{
			get { return _showPreview; }
			set 
			{
				// Returns early on an unchanged value, so setting the same flag again does not
				// refresh Image.
				if (_showPreview == value)
					return;

				_showPreview = value;

				if (!_isInitializing)
				{
					if (_showPreview)
						this.Image = _previewImage;
					else 
						this.Image = null;
				}
			}
		}

		/// <summary>
		/// Gets or stes the current chosen preview image.
		/// </summary>
		[Browsable(false)]
		public System.Drawing.Image PreviewImage
		{
			get { return _previewImage; }
			set
			{
				_previewImage = value;
				
				//force redraw 
				if (_showPreview && !_isInitializing)
					this.Image = _previewImage;
			} 
		}

		[Browsable(false)]
		public string PreviewName
		{
			get { return _previewName; }
			set { _previewName = value; }
		}

		[Browsable(false)]
		public string PreviewDescription
		{
			get { return _previewDescription; }
			set { _previewDescription = value; }
		}

		/// <summary>
		/// Here initialization properties should be handledd.
		/// </summary>
		public void BeginInit()
		{
			_isInitializing = true;
		}

		/// <summary>
		/// Handling the default image.
		/// </summary>
		public void EndInit()
		{
			// Image is cleared here, so a preview assigned during initialization is displayed only
			// after PreviewImage is set again.
			this.DefaultImage = (Image) ResourceHelper.LoadBitmap("imgNoPreview");
			this.Image = null;
			this.ImageTransparentColor = Color.Transparent;

			_isInitializing = false;
		}

    private void ScaleImageMenu(object sender, System.EventArgs e)
		{
    // Always switches to OnlyWhenNeeded; any other mode switches to Always.
    if (this.ScaleImage == Infragistics.Win.ScaleImage.Always)
    {
		this.ScaleImage = Infragistics.Win.ScaleImage.OnlyWhenNeeded;
    }
    else
    {
		this.ScaleImage = Infragistics.Win.ScaleImage.Always;
    }
      
		this.ContextMenu.MenuItems[0].Checked = this.ScaleImage == Infragistics.Win.ScaleImage.OnlyWhenNeeded;
		}

    private void MaintainAspectRatioMenu(object sender, System.EventArgs e)
		{
			this.MaintainAspectRatio = !this.MaintainAspectRatio;
			this.ContextMenu.MenuItems[1].Checked = MaintainAspectRatio;		}
	}
}
