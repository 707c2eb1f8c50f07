using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms.Design;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// The dialog data of saving a picture of a view (<see cref="RenderHandler"/>,
	/// <see cref="Torvolio.CyCore.Graphics2D.SaveBitmapHandler"/>): the size of the picture in
	/// pixels and the file it is saved to; the file's extension gives the image format.
	/// </summary>
	public class SavePictureData : CyDialogData, ICyDialogPageProvider
	{
		/// <summary>
		/// The category of the properties the dialog page shows.
		/// </summary>
		public const string PropertyCategory = "Picture";

		private int width;
		private int height;
		private string fileName = string.Empty;

		public SavePictureData(int width, int height)
		{
			this.width = width;
			this.height = height;
		}

		public SavePictureData(SavePictureData source)
			: base(source)
		{
			source.CopyValuesTo(this);
		}

		[Category(PropertyCategory), DisplayName("Width (pixels)")]
		public int Width
		{
			get { return this.width; }
			set { this.width = Math.Max(1, value); }
		}

		[Category(PropertyCategory), DisplayName("Height (pixels)")]
		public int Height
		{
			get { return this.height; }
			set { this.height = Math.Max(1, value); }
		}

		[Category(PropertyCategory), DisplayName("File")]
		[Editor(typeof(FileNameEditor), typeof(UITypeEditor))]
		public string FileName
		{
			get { return this.fileName; }
			set { this.fileName = value ?? string.Empty; }
		}

		/// <summary>
		/// The image format the file's extension names (PNG when the extension names none).
		/// </summary>
		[Browsable(false)]
		public ImageFormat ImageFormat
		{
			get
			{
				switch (Path.GetExtension(this.fileName).ToLowerInvariant())
				{
					case ".bmp": return ImageFormat.Bmp;
					case ".jpg":
					case ".jpeg": return ImageFormat.Jpeg;
					case ".gif": return ImageFormat.Gif;
					case ".tif":
					case ".tiff": return ImageFormat.Tiff;
					default: return ImageFormat.Png;
				}
			}
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			SavePictureData target = destination as SavePictureData;
			if (target == null || target == this)
			{
				return;
			}
			target.width = this.width;
			target.height = this.height;
			target.fileName = this.fileName;
		}

		public override object Clone()
		{
			return new SavePictureData(this);
		}

		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return false;
			}

			SavePictureDataPage page = new SavePictureDataPage();
			page.SetDataReference(this);
			args.AddDialogPage(page);
			return true;
		}
	}
}
