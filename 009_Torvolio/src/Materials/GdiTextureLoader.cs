/*
 * Loads textures from image files through GDI+ for the extensions listed in its single file-type
 * description, and builds file previews. The path-based Load reads either a network resource into
 * memory or a local file, then hands the stream to the stream-based Load. That overload decodes a
 * Bitmap and converts it with ITexture.CreateFromImage. Failures during loading come back as null
 * rather than exceptions.
 */
namespace Materials
{
	using System;
	using System.Drawing;
	using System.Text;
	using System.IO;
	using System.Net;

	using Torvolio.PrilaZo;
	using Torvolio.CyVisu;
	using Torvolio.CyVisu.Public;
	using Torvolio.PrilaZo.IO;
	using ResourceHelper = Torvolio.CyVisu.ResourceHelper;

	/// <summary>
	/// A texture loader which loads GDI+ bitmaps
	/// </summary>
	class GdiTextureLoader : ITextureLoader, ILoader, ILoaderPreviewProvider
	{
		FileTypeDescriptionList supportedTypes;

		public GdiTextureLoader()
		{
            // One description with five extension slots, filled in order below.
            supportedTypes = new FileTypeDescriptionList(1);
			supportedTypes.Add(new FileTypeDescription(
				ResourceHelper.GetString("strImageFileDescription"), 5));
			supportedTypes[0].Extensions[0] = ".bmp";
			supportedTypes[0].Extensions[1] = ".jpg";
			supportedTypes[0].Extensions[2] = ".jpeg";
			supportedTypes[0].Extensions[3] = ".png";
			supportedTypes[0].Extensions[4] = ".gif";
		}
		#region ITextureLoader Members

		public virtual string Name
		{ get { return "GDI+ Texture Loader"; } }

		public virtual FileTypeDescriptionList SupportedFileTypes
		{ get { return this.supportedTypes; } }

		public PreviewInfo CreatePreviewInfo(string file)
		{
			if(!File.Exists(file))
				return null;
			Bitmap bmp = null;
			// The decoded image is copied and the file-backed Bitmap disposed, so the preview
			// bitmap holds no handle on the file.
			Bitmap b = new Bitmap(file);
			if(b != null)
			{
				bmp = new Bitmap(b);
				b.Dispose();
			}
            string details = string.Empty;
            if (bmp != null)
            {
                // The detail text fills a registry format string with width, height and bits per
                // pixel, such as 32 for a 32bpp ARGB image.
                details = String.Format(
                    IOManager.IORegistry[CyFileType.Characteristical]
                    .FileDetailsFormat, bmp.Width, bmp.Height, 
                    Image.GetPixelFormatSize(bmp.PixelFormat)
                );
            }
			return new PreviewInfo(Path.GetFileName(file), details, bmp);
		}

		public virtual ITexture Load(string fileName)
		{			
			Stream fsi = null;
			try
			{

				if(PathListItem.IsNetworkPath(fileName))
				{

					WebRequest request =  System.Net.WebRequest.Create(fileName);
					// Timeout is in milliseconds.
					request.Timeout = 2000; // 2 sec
					using (WebResponse response = request.GetResponse())
					{
						// put the parts together
						fsi = new MemoryStream();
						using (Stream responseStream = response.GetResponseStream())
						{
							byte[] data = new byte[4096];
							int bytes = 0;
							do
							{
								// Copies until Read returns 0, which marks the end of the
								// response.
								bytes = responseStream.Read(data, 0, 4096);
								fsi.Write(data, 0, bytes);
							} while(bytes > 0);
						}
					}
					// Rewound so decoding starts at the first byte written.
					fsi.Seek(0, System.IO.SeekOrigin.Begin);
				}
				else if(File.Exists(fileName))
					fsi = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
				else
					return null;

				ITexture t = ((ITextureLoader)this).Load(fsi);

				fsi.Close();
				return t;
			}
			catch
			{ 
				if (fsi != null)
					fsi.Close();

				// Any failure, including a timeout, closes the stream and yields null.
				return null; 
			}
		}
		
		/// <summary>
		/// The stream stays open; the caller owns and closes it.
		/// </summary>
		public virtual ITexture Load(Stream inStream)
		{
			if(inStream == null)
				throw new BaseArgumentNullException("inStream");
			bool success = true;

			ITexture t = null;
			try
			{
				using (Bitmap img = new Bitmap(inStream))
				{
					if(success)
					{
						t = SceneManager.CreateBaseTexture();
						if(t == null || !success)
							return null;

						t.CreateFromImage(img);
						img.Dispose();
					}
				}
			}
			catch
			{
				success = false;
			}
			if(!success)
				return null;

			return t;
		}

		#endregion
	}
}
