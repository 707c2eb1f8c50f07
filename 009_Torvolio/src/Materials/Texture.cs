/*
 * Stores a texture as a flat row-major array of 32-bit pixels, width times height entries, and
 * converts between that array and GDI+ bitmaps. When the alpha flag is set, the top byte holds
 * inverted alpha (255 minus the real value), so an opaque pixel has top byte 0; CreateFromImage
 * writes that form, and CreateBitmap and the filtered GetTexel undo it. Identity and lifetime
 * changes are reported to SceneManager: a GUID change triggers a notification, and a reference
 * count at or below zero removes the texture. Physical width and height are written and read as a
 * separate eight-byte chunk.
 */
namespace Materials
{
	using System;
	using System.Drawing;
	using System.Drawing.Imaging;

	using Torvolio.PrilaZo;
	using Torvolio.CyVisu;
	using Torvolio.CyVisu.Public;

	/// <summary>
	/// The base texture object. All GDI+ formats are internally stored as this object.
	/// </summary>
	[Serializable]
	class Texture : ITexture, ICloneable
	{
		string                          name = "";
		/// <summary>
		/// Each texture gets a fresh GUID; Clone and CopyFrom do not carry it over.
		/// </summary>
		Guid                            id = Guid.NewGuid();

		ITextureFactory                 factory;

		int                             textureWidth;
		int                             textureHeight;

		bool                            alphaChannel;

		/// <summary>
		/// Image data
		/// </summary>
		uint[]                          imgData;

		bool                            lockDispose = false;
        /// <summary>
        /// Physical size defaults to 1 by 1; the setters ignore values not above Double.Epsilon.
        /// </summary>
        double        _physicalWidth = 1.0;
        double        _physicalHeight = 1.0;


		int                             refCount;

		/// <summary>
		/// Initializes a new instance of the <see cref="Texture"/> class.
		/// </summary>
		/// <param name="factory">The factory.</param>
		public Texture(ITextureFactory factory)
        { this.factory = factory; }

		#region ICloneable Members

		public virtual object Clone()
		{
			// The copy is created through SceneManager by this factory's name, so it is the same
			// kind of texture, and is then filled by CopyFrom.
			ITexture t = SceneManager.CreateTexture(Factory.Name);
			t.CopyFrom(this);

			return t;
		}

		#endregion

		#region ITexture Members

		/// <summary>
		/// Factory this resource belongs to.
		/// </summary>
		public virtual ITextureFactory Factory
		{ get { return this.factory; } }
		/// <summary>
		/// Name of the resource.
		/// </summary>
		public virtual string Name
		{
			get { return this.name; }
			set { this.name = value; }
		}
		/// <summary>
		/// GUID of the resource.
		/// </summary>
		public virtual Guid GUID
		{
			get { return this.id; }
			set
			{
				// The old id is kept so SceneManager can be told both values.
				Guid old = this.id;
				this.id = value;
				// inform texture manager
				SceneManager.OnTextureGuidChanged(this, old, this.id);
			}
		}

		public virtual int Width
		{ get { return this.textureWidth; } }
		public virtual int Height
		{ get { return this.textureHeight; } }

		public virtual bool AlphaChannel
		{
			get { return this.alphaChannel; }
			set { this.alphaChannel = value; }
		}

		public virtual uint[] Pixels
		{ get { return this.imgData; } }

		/// <summary>
		/// Free for use for other objects.
		/// </summary>
		public virtual object Tag
		{ get; set; }

		public virtual int ReferenceCount
		{
			get { return this.refCount; }
			set
			{
				this.refCount = value;
				// Reaching zero or below removes the texture from SceneManager; the count itself
				// is still stored.
				if (this.refCount <= 0)
					SceneManager.RemoveTexture(this);
			}
		}

		public virtual bool LockDispose
		{
			get { return this.lockDispose; }
			set { this.lockDispose = value; }
		}

		public virtual void CreateNew(int newWidth, int newHeight)
		{
			if (newWidth <= 0)
				throw new BaseArgumentOutOfRangeException("newWidth");
			if (newHeight <= 0)
				throw new BaseArgumentOutOfRangeException("newHeight");

			// Same size keeps the existing buffer and its pixels; any other size allocates a new
			// zeroed array, discarding the old contents.
			if (this.textureWidth == newWidth && this.textureHeight == newHeight)
				return;

			this.imgData = new uint[newWidth * newHeight];
			this.textureWidth = newWidth;
			this.textureHeight = newHeight;
		}

		bool ITexture.CreateFromImage(Bitmap image)
		{
			if (image == null)
				throw new BaseArgumentNullException("image");

			int width = image.Width, height = image.Height;
			// Resizes the pixel array first; every branch below fills all width times height
			// entries.
			this.CreateNew(width, height);

			// Only these formats set the alpha flag; 24-bit, indexed and other formats leave it
			// false.
			this.alphaChannel = image.PixelFormat == PixelFormat.Alpha ||
				image.PixelFormat == PixelFormat.Format16bppArgb1555 ||
				image.PixelFormat == PixelFormat.Format32bppArgb ||
				image.PixelFormat == PixelFormat.Format64bppArgb ||
				image.PixelFormat == PixelFormat.Format32bppPArgb ||
				image.PixelFormat == PixelFormat.Format64bppPArgb ||
				image.PixelFormat == PixelFormat.PAlpha;
			// 24-bit rows are padded to the stride, so offset bytes are skipped after each row;
			// for example width 5 uses 15 bytes of a 16-byte stride and skips 1.
			if (image.PixelFormat == PixelFormat.Format24bppRgb)
			{
				BitmapData data = image.LockBits(
					new Rectangle(0, 0, width, height),
					ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb);
				int imageStride = data.Stride;
				unsafe
                {
					byte* bmW = (byte*)data.Scan0.ToPointer();

					int offset = imageStride - width * 3;
					int p = 0;
					for (int y = 0; y < height; y++)
					{
						for (int x = 0; x < width; x++)
						{
							// GDI+ keeps these pixels in memory as blue, green, red, so byte 2 is
							// red and lands in bits 16-23 while byte 0 lands in bits 0-7, giving
							// 0x00RRGGBB.
							uint b = bmW[2];
							uint g = bmW[1];
							uint r = bmW[0];
							// to internal format AARRGGBB
							this.imgData[p] = (b << 16) | (g << 8) | (r << 0);

							bmW += 3;
							p++;
						}
						bmW += offset;
					}
					image.UnlockBits(data);
				}
			}
			else if (image.PixelFormat == PixelFormat.Format32bppArgb)
			{
				BitmapData data = image.LockBits(
					new Rectangle(0, 0, width, height),
					ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
				// 32-bit rows need no padding, so the locked data is walked as one run of width
				// times height values.
				int length = (data.Height * data.Width);
				unsafe
                {
					uint* bmpArgb = (uint*)data.Scan0.ToPointer();
					if (this.AlphaChannel)
					{
						for (int i = 0; i < length; i++)
						{
							// to internal format AARRGGBB, inverse alpha
							// 255 << 24 == 0xFF000000; a - 0xFF = 0x00; 0xFF - f(a) = r
							this.imgData[i] = (uint)((255 << 24) ^ *bmpArgb);

							bmpArgb++;
						}
					}
					else
					{
						for (int i = 0; i < length; i++)
						{
							// to internal format AARRGGBB
							this.imgData[i] = *bmpArgb;

							bmpArgb++;
						}
					}
					image.UnlockBits(data);
				}
			}
			else if (image.PixelFormat == PixelFormat.Format8bppIndexed)
			{
				// At most 256 palette entries are turned into ready ARGB values, so each index
				// becomes one array lookup.
				int maxE = Math.Min(256, image.Palette.Entries.Length);

				Color[] color = new Color[maxE];
				image.Palette.Entries.CopyTo(color, 0);

				uint[] map = new uint[maxE];
				for (int e = 0; e < maxE; e++)
					map[e] = (uint)color[e].ToArgb();

				BitmapData data = image.LockBits(
					new Rectangle(0, 0, width, height),
					ImageLockMode.ReadWrite, PixelFormat.Format8bppIndexed);
				// Rows are padded to a multiple of four bytes, so the padding is skipped at the end
				// of each row.
				int length = (data.Height * data.Width);
				unsafe
				{
					byte* bmpIdx = (byte*)data.Scan0.ToPointer();
					for (int i = 0; i < length; i++)
					{
						// to internal format AARRGGBB
						this.imgData[i] = (uint)map[*bmpIdx];
						bmpIdx++;
						// For example width 6 with stride 8 skips 2 bytes after every sixth pixel.
						if ((i + 1) % width == 0)
							bmpIdx += data.Stride - width;
					}
					image.UnlockBits(data);
				}
			}
			else
			{
				// -------------------------------------------------------------------------
				// 1 Pixel at a time - Slow method
				// -------------------------------------------------------------------------
				if (this.AlphaChannel)
				{
					// Covers the remaining formats through GetPixel, which returns straight ARGB;
					// with the alpha flag the alpha byte is inverted as in the 32-bit path.
					for (int y = 0, p = 0; y < height; y++)
						for (int x = 0; x < width; x++, p++)
						{
							Color C = image.GetPixel(x, y);
							uint hexValue = (uint)(unchecked((int)0xFF000000) ^ C.ToArgb());
							this.imgData[p] = hexValue;
						}
                }
				else
				{
					for (int y = 0, p = 0; y < height; y++)
						for (int x = 0; x < width; x++, p++)
							this.imgData[p] = (uint)image.GetPixel(x, y).ToArgb();
				}
			}
			return true;
		}

		Bitmap ITexture.CreateBitmap()
		{
			int width = this.textureWidth, height = this.textureHeight;
			try
			{
				// With the alpha flag the result is 32-bit ARGB with alpha flipped back; otherwise
				// it is 24-bit and alpha is dropped.
				if (this.alphaChannel)
				{
					Bitmap b = new Bitmap(width, height, PixelFormat.Format32bppArgb);
					if (b == null)
						return null;

					BitmapData data = b.LockBits(
						new Rectangle(0, 0, width, height),
						ImageLockMode.ReadWrite,
						PixelFormat.Format32bppArgb);
					int imageStride = data.Stride;
					unsafe
					{
						uint* bmpArgb = (uint*)data.Scan0.ToPointer();
						uint[] i = this.imgData;
						int maxV = width * height;
						// 32-bit rows have no padding, so pixel p maps straight to index p.
						for (int p = 0; p < maxV; p++)
						{
							// internal format AARRGGBB to bitmap format
							// 255 << 24 == 0xFF000000; a - 0xFF = 0x00; 0xFF - f(a) = r
							bmpArgb[p] = (uint)((255 << 24) ^ i[p]);
						}
						b.UnlockBits(data);
					}
					return b;
				}
				else
				{
					Bitmap b = new Bitmap(this.textureWidth, this.textureHeight, PixelFormat.Format24bppRgb);
					if (b == null)
						return null;

					BitmapData data = b.LockBits(
						new Rectangle(0, 0, width, height),
						ImageLockMode.ReadWrite,
						PixelFormat.Format24bppRgb);
					int imageStride = data.Stride;
					unsafe
					{
						byte* bmRgb = (byte*)data.Scan0.ToPointer();
						uint[] i = this.imgData;
						// Writes blue, green, red per pixel and skips the padding bytes at each
						// row end, mirroring the 24-bit read in CreateFromImage.
						int offset = imageStride - width * 3;
						int p = 0;
						for (int y = 0; y < height; y++)
						{
							for (int x = 0; x < width; x++)
							{
								// internal format AARRGGBB to bitmap format
								uint c = i[p];
								bmRgb[0] = (byte)(c & 0xFF); // Value for blue color.
								bmRgb[1] = (byte)((c >> 8) & 0xFF); // Value for green color.
								bmRgb[2] = (byte)((c >> 16) & 0xFF);    // Value for red color.

								bmRgb += 3; // go to next pixel
								p++;
							}
							bmRgb += offset;
						}
						b.UnlockBits(data);
					}
					return b;
				}
			}
			catch
			{
				// Any exception during creation or copying returns null instead of propagating.
				return null;
			}
		}

		void ITexture.Clear(uint value)
		{
			// Fills all width times height pixels with the raw value in the internal form, so with
			// the alpha flag a top byte of 0 means opaque.
			int i = this.textureWidth * this.textureHeight;
			for (int p = 0; p < i; p++)
				this.imgData[p] = value;
		}

		public virtual void GetTexel(double u, double v,
            bool filter, Color4 outColor)
		{
            if (Double.IsNaN(u)) u = 0.0;
            if (Double.IsNaN(v)) v = 0.0;
		    // Wraps u into [0, 1) by dropping the integer part and adding or subtracting 1 as
		    // needed: -1.25 becomes -0.25 and then 0.75, and 2.3 becomes 0.3. Infinite values and
		    // magnitudes beyond one million go to 0.
		    if (u < 0.0)
		    {
                if (Double.IsNegativeInfinity(u) || u < -1.0e6)
                    u = 0.0;
                else
                    u -= Math.Truncate(u);
		        // A tiny negative u can round to exactly 1.0 here; the index check below then maps
		        // that column to 0.
		        while (u < 0.0)
		            u++;
		    }
		    else if (u >= 1.0)
		    {
                if (Double.IsPositiveInfinity(u) || u > 1.0e6)
                    u = 0.0;
                else
                    u -= Math.Truncate(u);
                while (u >= 1.0)
		            u--;
		    }
		    // v is wrapped the same way.
		    if (v < 0.0)
		    {
                if (Double.IsNegativeInfinity(v) || v < -1.0e6)
                    v = 0.0;
                else
                    v -= Math.Truncate(v);
                while (v < 0.0)
		            v++;
		    }
		    else if (v >= 1.0)
		    {
                if (Double.IsPositiveInfinity(v) || v > 1.0e6)
                    v = 0.0;
                else
                    v -= Math.Truncate(v);
                while (v >= 1.0)
		            v--;
		    }

			// Texel index from the wrapped coordinate: u 0.3 on a width-4 texture gives 1.2, so
			// column 1.
			int x1 = (int)(u * this.textureWidth);
			int y1 = (int)(v * this.textureHeight);
			if (x1 >= this.textureWidth || x1 < 0)
				x1 = 0;
			if (y1 >= this.textureHeight || y1 < 0)
				y1 = 0;


			// Unfiltered sampling copies the texel at or below the coordinate.
			if (!filter)
			{
				Color meColor = Color.FromArgb((int)this.imgData[y1 * this.textureWidth + x1]);
                outColor.CopyValuesFrom(meColor); 
			}
			else
			{
				// The right and lower neighbours wrap to column or row 0 at the edge, so filtering
				// tiles across the border.
				int x2 = x1 + 1;
				int y2 = y1 + 1;
				if (x2 >= this.textureWidth || x2 < 0)
					x2 = 0;
				if (y2 >= this.textureHeight || y2 < 0)
					y2 = 0;


				// The fractional position inside the texel weights the four neighbours; with dx
				// 0.2 and dy 0, pix1 gets 0.8 and pix2 gets 0.2.
				double dx = (u * this.textureWidth) - x1;
				double dy = (v * this.textureHeight) - y1;

				double odx = 1.0 - dx;
				double ody = 1.0 - dy;

				Color pix1 = Color.FromArgb((int)this.imgData[y1 * this.textureWidth + x1]);
				Color pix2 = Color.FromArgb((int)this.imgData[y1 * this.textureWidth + x2]);
				Color pix3 = Color.FromArgb((int)this.imgData[y2 * this.textureWidth + x1]);
				Color pix4 = Color.FromArgb((int)this.imgData[y2 * this.textureWidth + x2]);
				outColor.r = (odx * ody * pix1.R + dx * ody * pix2.R + odx * dy * pix3.R + dx * dy * pix4.R) / 255.0;
				outColor.g = (odx * ody * pix1.G + dx * ody * pix2.G + odx * dy * pix3.G + dx * dy * pix4.G) / 255.0;
				outColor.b = (odx * ody * pix1.B + dx * ody * pix2.B + odx * dy * pix3.B + dx * dy * pix4.B) / 255.0;
				outColor.a = (odx * ody * pix1.A + dx * ody * pix2.A + odx * dy * pix3.A + dx * dy * pix4.A) / 255.0;
			}

			// Undoes the stored alpha inversion when the flag is set; without it every sample is
			// fully opaque.
			if (this.AlphaChannel)
				outColor.a = 1.0 - outColor.a;
			else
				outColor.a = 1.0;
		}

		/// <summary>
		/// Out-of-range positions are mapped to 0.
		/// </summary>
		/// <param name="xPos"></param>
		/// <param name="yPos"></param>
		/// <returns></returns>
		public Color GetTexel(int xPos, int yPos)
		{
			if (xPos >= this.textureWidth || xPos < 0)
				xPos = 0;
			if (yPos >= this.textureHeight || yPos < 0)
				yPos = 0;

			// Neighbours wrap to 0 at the right and bottom edges.
			int x2 = xPos + 1;
			int y2 = yPos + 1;
			if (x2 >= this.textureWidth)
				x2 = 0;
			if (y2 >= this.textureHeight)
				y2 = 0;

			double px = (double)xPos / this.textureWidth;
			double py = (double)yPos / this.textureHeight;

			// px times width gives back xPos apart from rounding, so dx and dy are zero or a tiny
			// residue and the result is essentially the texel at (xPos, yPos).
			double dx = (px * this.textureWidth) - xPos;
			double dy = (py * this.textureHeight) - yPos;

			double odx = 1.0 - dx;
			double ody = 1.0 - dy;
			if (dx < 0.0)
				dx = 0.0;
			if (dy < 0.0)
				dy = 0.0;

			Color pix1 = Color.FromArgb((int)this.imgData[yPos * this.textureWidth + xPos]);
			Color pix2 = Color.FromArgb((int)this.imgData[yPos * this.textureWidth + x2]);
			Color pix3 = Color.FromArgb((int)this.imgData[y2 * this.textureWidth + xPos]);
			Color pix4 = Color.FromArgb((int)this.imgData[y2 * this.textureWidth + x2]);
			Color4 outColor = new Color4();
			outColor.r = (odx * ody * pix1.R + dx * ody * pix2.R + odx * dy * pix3.R + dx * dy * pix4.R) / 255.0;
			outColor.g = (odx * ody * pix1.G + dx * ody * pix2.G + odx * dy * pix3.G + dx * dy * pix4.G) / 255.0;
			outColor.b = (odx * ody * pix1.B + dx * ody * pix2.B + odx * dy * pix3.B + dx * dy * pix4.B) / 255.0;
			outColor.a = (odx * ody * pix1.A + dx * ody * pix2.A + odx * dy * pix3.A + dx * dy * pix4.A) / 255.0;

			// Alpha is not returned; the colour is always fully opaque, and components are
			// truncated to integers.
			return Color.FromArgb(255, (int)(outColor.r * 255.0), (int)(outColor.g * 255.0), (int)(outColor.b * 255.0));
		}


		public virtual void CopyFrom(ITexture sourceTexture)
		{
			if (sourceTexture == null)
				throw new BaseArgumentNullException("sourceTexture");

			this.name = sourceTexture.Name;
            // A same-sized target keeps its array, which the copy then overwrites completely.
            this.CreateNew(sourceTexture.Width, sourceTexture.Height);
			sourceTexture.Pixels.CopyTo(this.imgData, 0);
			// GUID, tag, reference count and physical size are not copied.
			this.alphaChannel = sourceTexture.AlphaChannel;
		}

		public virtual void CopyTo(ITexture targetTexture)
		{
			if (targetTexture == null)
				throw new BaseArgumentNullException("targetTexture");

			// Delegates to the target so the target's own CopyFrom decides what is copied.
			targetTexture.CopyFrom(this);
		}		

		int ITexture.WriteChunk(System.IO.Stream inStream)
		{
            // see if we need the storage
            if (this._physicalWidth > 1.0 && this._physicalWidth < 1.0 &&
                this._physicalHeight > 1.0 && this._physicalHeight < 1.0)
                return 0;

            // Writes physical width then height as 32-bit floats, 8 bytes in all, which is the
            // returned length; precision drops from double to float.
            System.IO.BinaryWriter w = new System.IO.BinaryWriter(inStream);
            w.Write((float)this._physicalWidth);
            w.Write((float)this._physicalHeight);
            return 8;
		}
		bool ITexture.ReadChunk(System.IO.Stream inStream, int dataLen)
		{
            // With fewer than 8 bytes nothing is read and the current sizes stay.
            if(dataLen < 8)
                return true;
            // Reads width then height in the order WriteChunk writes them; a read error is
            // swallowed, and true is returned in every case.
            try
            {
                System.IO.BinaryReader reader = new 
                    System.IO.BinaryReader(inStream);
                this._physicalWidth = reader.ReadSingle();
                this._physicalHeight = reader.ReadSingle();
            }
            catch (System.Exception)
            {
                // for the moment just ignore it.
            }
			return true;
		}

        #region ITexture Members


        double ITexture.PhysicalWidth
        {
            get
            {
                return this._physicalWidth;
            }
            set
            {
                // Zero, negative and tiny values are ignored, and the previous size stays.
                if (value > System.Double.Epsilon)
                    this._physicalWidth = value;
            }
        }

        double ITexture.PhysicalHeight
        {
            get
            {
                return this._physicalHeight;
            }
            set
            {
                // Same rule as PhysicalWidth.
                if (value > System.Double.Epsilon)
                    this._physicalHeight = value;
            }
        }

        #endregion

		#endregion
    }
}
