using System;
using System.ComponentModel;
using System.Drawing;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// One entry of a CyListBar: a caption with an image for the normal, focused and selected state.
	/// </summary>
	[ToolboxItem(false)]
	[DesignTimeVisible(false)]
	public class CyListBarItem : Component
	{
		/// <summary>
		/// The images of an item: each state has an index into the bar's ImageList or an image of
		/// its own (the image wins when both are set).
		/// </summary>
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public class ItemImages
		{
			private readonly CyListBarItem item;
			private int normal = -1, focus = -1, selected = -1;
			private Image normalImage, focusImage, selectedImage;

			internal ItemImages(CyListBarItem item)
			{
				this.item = item;
			}

			public int Normal { get { return normal; } set { normal = value; item.Invalidate(); } }
			public int Focus { get { return focus; } set { focus = value; item.Invalidate(); } }
			public int Selected { get { return selected; } set { selected = value; item.Invalidate(); } }
			public Image NormalImage { get { return normalImage; } set { normalImage = value; item.Invalidate(); } }
			public Image FocusImage { get { return focusImage; } set { focusImage = value; item.Invalidate(); } }
			public Image SelectedImage { get { return selectedImage; } set { selectedImage = value; item.Invalidate(); } }

			/// <summary>
			/// The image for a state; a state without an image of its own shows the normal one.
			/// </summary>
			public Image GetImage(ListBarItemState state, System.Windows.Forms.ImageList imageList)
			{
				Image image = null;
				switch (state)
				{
					case ListBarItemState.Selected: image = Resolve(selectedImage, selected, imageList); break;
					case ListBarItemState.Focus: image = Resolve(focusImage, focus, imageList); break;
				}
				return image ?? Resolve(normalImage, normal, imageList);
			}

			private static Image Resolve(Image image, int index, System.Windows.Forms.ImageList imageList)
			{
				if (image != null)
					return image;
				if (imageList != null && index >= 0 && index < imageList.Images.Count)
					return imageList.Images[index];
				return null;
			}
		}

		private string caption = string.Empty;
		private string name = string.Empty;
		private object tag;
		private readonly ItemImages images;
		private ListBarItemState state = ListBarItemState.Normal;
		private ListBarItemStyle style = ListBarItemStyle.TextAndPicture;
		internal CyListBar listBar;

		public CyListBarItem()
		{
			images = new ItemImages(this);
		}

		public CyListBarItem(string caption, Image image) : this()
		{
			this.caption = caption ?? string.Empty;
			images.NormalImage = image;
		}

		public CyListBarItem(string caption, Image image, Image selectedImage) : this(caption, image)
		{
			images.SelectedImage = selectedImage;
		}

		[Localizable(true)]
		public string Caption
		{
			get { return caption; }
			set { caption = value ?? string.Empty; Invalidate(); }
		}

		/// <summary>
		/// Same as Caption.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string Text
		{
			get { return Caption; }
			set { Caption = value; }
		}

		public string Name
		{
			get { return name; }
			set { name = value ?? string.Empty; }
		}

		public object Tag
		{
			get { return tag; }
			set { tag = value; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ItemImages Images
		{
			get { return images; }
		}

		public ListBarItemStyle Style
		{
			get { return style; }
			set { style = value; Invalidate(); }
		}

		[Browsable(false)]
		public ListBarItemState State
		{
			get { return state; }
		}

		[Browsable(false)]
		public CyListBar ListBar
		{
			get { return listBar; }
		}

		public event EventHandler Click;

		/// <summary>
		/// Selects this item in its bar.
		/// </summary>
		public void SelectItem()
		{
			if (listBar != null)
				listBar.SelectItem(this);
		}

		internal void SetState(ListBarItemState newState)
		{
			if (state != newState)
			{
				state = newState;
				Invalidate();
			}
		}

		internal void PerformClick()
		{
			if (Click != null)
				Click(this, EventArgs.Empty);
		}

		private void Invalidate()
		{
			if (listBar != null)
				listBar.Invalidate();
		}

		public override string ToString()
		{
			return caption;
		}
	}
}
