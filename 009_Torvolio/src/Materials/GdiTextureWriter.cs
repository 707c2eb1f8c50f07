/*
 * Saves textures as BMP, JPEG, PNG or GIF through GDI+. The path overload checks the name,
 * lowercases its extension, creates or truncates the file and passes the open stream to the stream
 * overload. That overload asks the texture for a Bitmap and picks the image format by extension.
 * Errors are reported as false instead of exceptions, apart from a null texture or stream.
 */
namespace Materials
{
	using System;
	using System.Drawing.Imaging;
	using System.IO;
	using System.Drawing;

	using Torvolio.PrilaZo;
	using Torvolio.CyVisu;
	using Torvolio.CyVisu.Public;

	using Torvolio.PrilaZo.IO;
	using ResourceHelper = Torvolio.CyVisu.ResourceHelper;

	/// <summary>
	/// A texture writer which writes GDI+ bitmaps
	/// </summary>
	class GdiTextureWriter : ITextureWriter, IWriter
	{
        FileTypeDescriptionList supportedTypes;
        WriterOptions writerOptions;

        public GdiTextureWriter()
        {
            // Four descriptions; JPEG reserves two extension slots for its two spellings.
            supportedTypes = new FileTypeDescriptionList(4);
            supportedTypes.Add(new FileTypeDescription(
                ResourceHelper.GetString("strBmp"), 1));
            supportedTypes[0].Extensions[0] = ".bmp";
            supportedTypes.Add(new FileTypeDescription(
                ResourceHelper.GetString("strJpeg"), 2));
            supportedTypes[1].Extensions[0] = ".jpg";
            supportedTypes[1].Extensions[1] = ".jpeg";
            supportedTypes.Add(new FileTypeDescription(ResourceHelper.GetString(
                "strPng"), 1));
            supportedTypes[2].Extensions[0] = ".png";
            supportedTypes.Add(new FileTypeDescription(ResourceHelper.GetString(
                "strGif"), 1));
            supportedTypes[3].Extensions[0] = ".gif";
        }

        #region ITextureWriter Members

        public virtual string Name
        { get { return "GDI+ Texture Writer"; } }

        public virtual FileTypeDescriptionList SupportedFileTypes
        { get { return this.supportedTypes; } }

        WriterOptions IWriter.WriterOptions
        {
            get { return this.writerOptions; }
        }

        public virtual bool Write(ITexture tex, string fileName)
		{
			if(tex == null)
				throw new BaseArgumentNullException("tex");
			if(fileName == null || fileName == String.Empty)
				return false;

			// Lowercased so "Image.PNG" yields ".png" and matches the comparisons in the stream
			// overload.
			string ext = Path.GetExtension(fileName.ToLower());
			if(ext == null || ext == String.Empty)
				return false;

			Stream fsi = null;
			try
			{
				// FileMode.Create overwrites an existing file of the same name.
				fsi = new FileStream(fileName, FileMode.Create);
				bool ret = ((ITextureWriter)this).Write(tex, fsi, ext);
				fsi.Close();
				return ret;
			}
			catch
			{ 
				if (fsi != null)
					fsi.Close();

				return false; 
			}
		}
		
		public virtual bool Write(ITexture tex, Stream inStream, string ext)
		{
			// ext must be lowercase with its leading dot, as Path.GetExtension returns it.
			if(inStream == null)
				throw new BaseArgumentNullException("inStream");
			bool success = true;
			Bitmap b = null;

			try
			{
				// A null Bitmap from CreateBitmap is treated like an unknown extension.
				b = tex.CreateBitmap();
				if(b == null)
					success = false;
				else
				{
					if(ext == ".bmp")
						b.Save(inStream, ImageFormat.Bmp);
					else if(ext == ".jpg" || ext == ".jpeg")
						b.Save(inStream, ImageFormat.Jpeg);
					else if(ext == ".png")
						b.Save(inStream, ImageFormat.Png);
					else if(ext == ".gif")
						b.Save(inStream, ImageFormat.Gif);
					else
						success = false;

					// The Bitmap is disposed here and in the catch, so it is released whichever
					// way the save ends.
					b.Dispose();
				}
			}
			catch
			{
				if(b != null)
					b.Dispose();
				success = false;
			}
			if(!success)
				return false;

			return true;
		}

		#endregion
	}
}
