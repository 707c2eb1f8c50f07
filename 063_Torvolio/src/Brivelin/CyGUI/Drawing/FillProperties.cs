/*
 * Holds the settings for filling a shape (style, two colours, hatch pattern, texture image or
 * path, transform, wrap mode, gradient direction, custom hatch) and turns them into a GDI+ brush.
 * CreateBrush builds the brush, and TransformBrush then maps gradient and texture brushes onto a
 * drawing rectangle. The same fields flow through binary serialization, the configuration defaults
 * in ReadDefaults and WriteDefaults, and the copy path of CloneDataTo, which the copy constructor,
 * Clone and CopyValuesTo all share. AddDialogPages exposes the instance to one editing page. The
 * schematic subclass limits that page to colours and uses its own icons.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Design;
using System.Runtime.Serialization;
using Infragistics.Win;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.Configuration;
using Brivelin.PrilaZo.IO;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing.CustomHatches;

namespace Brivelin.CyGUI.Drawing
{
	[Serializable]
	public class FillProperties: CyDialogData, ICyDialogPageProvider, ICyDialogPageCustomizer, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// Has FillStyle.Empty, so CreateBrush returns null for it.
		/// </summary>
		public static readonly FillProperties Empty =  new FillProperties();
		public static readonly FillProperties Default = new FillProperties(FillStyle.Solid, Color.White);
		public static readonly FillProperties DefaultHatch = new FillProperties(FillStyle.Hatch, Color.Black);

		protected FillStyle fillStyle;
		protected Color fillColor;
		protected Color backColor;
		protected HatchStyle hatchStyle;
		/// <summary>
		/// When true, the texture is persisted and compared by imagePath; when false, it is
		/// persisted and compared by the image object itself.
		/// </summary>
		protected bool storeImagePath;
		protected string imagePath;
		protected Image image;
		protected Matrix transform;
		protected WrapMode wrapMode;
		protected LinearGradientMode linearGradientMode;

		/// <summary>
		/// Page text and icons set through CustomizeText and CustomizeImage; AddDialogPages uses
		/// them in place of the built-in ones.
		/// </summary>
		protected string customText;
		protected Image customListImage;
		protected Image customTreeImage;

		protected bool disposed;

		/// <summary>
		/// Created lazily by the CHatch getter, so it may be null until first read.
		/// </summary>
		protected CustomHatch cHatch;

		public FillProperties(): this(FillStyle.Empty, Color.Black)
		{
		}
		
		public FillProperties(FillStyle fillStyle, Color fillColor): this(fillStyle, fillColor, HatchStyle.BackwardDiagonal)
		{
		}

		public FillProperties(FillStyle fillStyle, Color fillColor, HatchStyle hatchStyle)
		{
			// The deserialization constructor reads cHatch only when DataVersion is at least 3.
			this.DataVersion = 3;
			this.fillStyle = fillStyle;
			this.fillColor = fillColor;
			this.backColor = Color.White;
			this.hatchStyle = hatchStyle;
			this.storeImagePath = false;
			this.imagePath = null;
			this.image = null;
			this.transform = null;
			this.wrapMode = WrapMode.Tile;
			this.linearGradientMode = LinearGradientMode.Horizontal;
			this.cHatch = null;
		}

		/// <summary>
		/// Copies every field through CloneDataTo, so the image, transform and custom hatch become
		/// separate copies rather than shared references.
		/// </summary>
		public FillProperties(FillProperties fillProps): base(fillProps)
		{
			if (fillProps == null) throw new BaseArgumentNullException("fillProps");
			fillProps.CloneDataTo(this);
		}

		protected FillProperties(SerializationInfo info, StreamingContext context): base(info, context)
		{
			fillStyle = (FillStyle)info.GetValue("fillStyle", typeof(FillStyle));
			fillColor = (Color)info.GetValue("fillColor", typeof(Color));
			backColor = (Color)info.GetValue("backColor", typeof(Color));
			hatchStyle = (HatchStyle)info.GetValue("hatchStyle", typeof(HatchStyle));
			this.storeImagePath = (bool)info.GetValue("storeImagePath", typeof(bool));
			// The serialized data holds either the path or the image, depending on this flag,
			// matching what GetObjectData wrote. When only the path is stored, the image stays
			// null until OnDeserialization loads it.
			if (storeImagePath)
			{
				imagePath = (string)info.GetValue("imagePath", typeof(string));
			}
			else
			{
				image = (Image)info.GetValue("image", typeof(Image));
			}
			// The matrix is stored as its six Elements values (m11, m12, m21, m22, dx, dy). Any
			// other length or null leaves no transform.
			float[] transformElements = (float[])info.GetValue("transformElements", typeof(float[]));
			if (transformElements != null && transformElements.Length == 6)
			{
				transform = new Matrix(transformElements[0], transformElements[1], transformElements[2], 
					transformElements[3], transformElements[4], transformElements[5]);
			}
			else
			{
				transform = null;
			}
			wrapMode = (WrapMode)info.GetValue("wrapMode", typeof(WrapMode));
			linearGradientMode = (LinearGradientMode)info.GetValue("linearGradientMode", typeof(LinearGradientMode));
			if (DataVersion >= 3)
			{
				// SerializationInfo.GetValue throws when the entry is absent, so a stream without
				// "cHatch" ends with a null hatch instead of failing.
				try
				{
					cHatch = info.GetValue("cHatch", typeof(CustomHatch)) as CustomHatch;
				}
				catch
				{
					cHatch = null;
				}
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strFillStyle", AssignablePropertyType.RelativeReplace)]
		public FillStyle FillStyle
		{
			get
			{
				return fillStyle;
			}
			set
			{
				fillStyle = value;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strFillColor", AssignablePropertyType.RelativeReplace)]
		public Color FillColor
		{
			get
			{
				return fillColor;
			}
			set
			{
				fillColor = value;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strBackColor", AssignablePropertyType.RelativeReplace)]
		public Color BackColor
		{
			get
			{
				return backColor;
			}
			set
			{
				backColor = value;
			}
		}
		
		public bool StoreImagePath
		{
			get
			{
				return storeImagePath;
			}
			set
			{
				storeImagePath = value;
			}
		}

		public Image Image
		{
			get
			{
				return image;
			}
			set
			{
				image = value;
			}
		}

		public string ImagePath
		{
			get
			{
				return imagePath;
			}
			set
			{
				imagePath = value;
			}
		}

		public Matrix Transform
		{
			get
			{
				return transform;
			}
			set
			{
				transform = value;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strHatchStyle", AssignablePropertyType.RelativeReplace)]
		public HatchStyle HatchStyle
		{
			get
			{
				return hatchStyle;
			}
			set
			{
				hatchStyle = value;
			}
		}

		public WrapMode WrapMode
		{
			get
			{
				return wrapMode;
			}
			set
			{
				wrapMode = value;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strLinearGradientMode", AssignablePropertyType.RelativeReplace)]
		public LinearGradientMode LinearGradientMode
		{
			get
			{
				return linearGradientMode;
			}
			set
			{
				linearGradientMode = value;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strCustomHatch", AssignablePropertyType.RelativeReplace)]
		public CustomHatch CHatch
		{
			get
			{
				if (cHatch == null)
				{
					cHatch = new CustomHatch();
				}
				return cHatch;
			}
			set
			{
				cHatch = value;
			}
		}

		/// <summary>
		/// Without a rectangle, linear gradients use a 100×100 placeholder and custom hatches fall
		/// back to a solid brush.
		/// </summary>
		public Brush CreateBrush()
		{
			return CreateBrush(Rectangle.Empty);
		}

		/// <summary>
		/// Returns null for Empty fills and for texture fills without an image, so callers must
		/// check the result. Gradient and texture brushes can afterwards be fitted to a drawing
		/// area with TransformBrush.
		/// </summary>
		public Brush CreateBrush(Rectangle rect)
		{
			switch (FillStyle)
			{
				case FillStyle.Empty:
					return null;
				case FillStyle.Solid:
					return new SolidBrush(FillColor);
				case FillStyle.Texture:
					TextureBrush textureBrush = (Image == null)? null: new TextureBrush(Image, WrapMode);
					if (textureBrush != null)
					{
						if (Transform != null)
						{
							textureBrush.Transform = Transform;
						}
					}
					return textureBrush;
				case FillStyle.Hatch:
					return new HatchBrush(HatchStyle, FillColor, BackColor);
				case FillStyle.LinearGradient:
					if (rect == Rectangle.Empty)
					{
						// The placeholder size is what TransformBrush divides by later. For
						// example, a 300×50 horizontal area gives scale factors of 3 and 0.5.
						return new LinearGradientBrush(new Rectangle(0, 0, 100, 100), FillColor, BackColor, LinearGradientMode);
					}
					else
					{
						return new LinearGradientBrush(rect, FillColor, BackColor, LinearGradientMode);
					}
                case FillStyle.PathGradient:
					// Returns a shared stock brush instead of a new one, as the default case also
					// does.
					return Brushes.Transparent;
				case FillStyle.CustomHatch:
					// An empty rectangle cannot size the hatch bitmap, so the fill colour is used
					// alone.
					if (rect.IsEmpty)
						return new SolidBrush(FillColor);
					// The hatch is drawn into a temporary bitmap; any texture image held by this
					// instance is left untouched.
					using (Bitmap hatchImage = new Bitmap(rect.Width, rect.Height))
					{
						Bitmap bitmap = hatchImage;
						if (bitmap != null)
						{
							CHatch.DrawCustomHatch(bitmap, null);
						}
						TextureBrush hatchBrush = (hatchImage == null)? null: new TextureBrush(hatchImage, new Rectangle(0, 0, rect.Width, rect.Height));
						if (hatchBrush != null)
						{
							if (Transform != null)
							{
								hatchBrush.Transform = Transform;
							}
						}
						return hatchBrush;
					}
				default:
					return Brushes.Transparent;
			}
		}

		/// <summary>
		/// True exactly for the two brush types that TransformBrush adjusts; null gives false.
		/// </summary>
		public bool IsTransformableBrush(Brush brush)
		{
			if (brush is LinearGradientBrush)
				return true;
			if (brush is TextureBrush)
				return true;
			return false;
		}

		/// <summary>
		/// Replaces any transform already on the brush, including one set by CreateBrush, with a
		/// matrix that fits the brush to drawingRect. Other brush types are left unchanged.
		/// </summary>
		public void TransformBrush(Brush brush, Rectangle drawingRect)
		{
			LinearGradientBrush lgBrush = brush as LinearGradientBrush;
			if (lgBrush != null)
			{
				Matrix matrix = new Matrix();
				float scaleX, scaleY;
				// Diagonal gradients must span the rectangle's diagonal. For example, a 30×40 area
				// gives sqrt(900 + 1600) = 50, so against the 100×100 placeholder both scales are
				// 0.5.
				if (linearGradientMode == LinearGradientMode.ForwardDiagonal || linearGradientMode == LinearGradientMode.BackwardDiagonal)
				{
					double diagonalLength = Brivelin.CyMath.Util.Sqrt(Brivelin.CyMath.Util.Round(drawingRect.Width*drawingRect.Width + drawingRect.Height*drawingRect.Height));
					// Max with 1 keeps the scale positive when the rectangle has zero size.
					scaleX = Brivelin.CyMath.Util.Max(1f, (float)diagonalLength)/lgBrush.Rectangle.Width;
					scaleY = Brivelin.CyMath.Util.Max(1f, (float)diagonalLength)/lgBrush.Rectangle.Height;
				}
				else
				{
					scaleX = Brivelin.CyMath.Util.Max(1f, (float)drawingRect.Width)/lgBrush.Rectangle.Width;
					scaleY = Brivelin.CyMath.Util.Max(1f, (float)drawingRect.Height)/lgBrush.Rectangle.Height;
				}
				switch (linearGradientMode)
				{
					case LinearGradientMode.Horizontal:
						matrix.Scale(scaleX, scaleY, MatrixOrder.Append);
						matrix.Translate(drawingRect.Left, drawingRect.Bottom, MatrixOrder.Append);
						break;
					case LinearGradientMode.Vertical:
						matrix.Scale(scaleX, scaleY, MatrixOrder.Append);
						// Rotate uses the default prepend order, so the 90° turn applies to points
						// before the appended scale and translation.
						matrix.Rotate(90);
						matrix.Translate(drawingRect.Left, drawingRect.Bottom, MatrixOrder.Append);
						break;
					case LinearGradientMode.ForwardDiagonal:
						matrix.Scale(scaleX, scaleY, MatrixOrder.Append);
						// The angle follows the rectangle's own diagonal. For example, 30×40 gives
						// atan(40/30) ≈ 53.13°.
						matrix.Rotate((float)Brivelin.CyMath.Util.RadiansToDegrees(Brivelin.CyMath.Util.Atan(((double)drawingRect.Height)/((double)drawingRect.Width))));
						matrix.Translate(drawingRect.Left, drawingRect.Top, MatrixOrder.Append);
						break;
					case LinearGradientMode.BackwardDiagonal:
						matrix.Scale(scaleX, scaleY, MatrixOrder.Append);
						// Mirrors the forward case: with the same 30×40 area the angle is 180 −
						// 53.13 ≈ 126.87°, anchored at the top-right corner.
						matrix.Rotate(180f - (float)Brivelin.CyMath.Util.RadiansToDegrees(Brivelin.CyMath.Util.Atan(((double)drawingRect.Height)/((double)drawingRect.Width))));
						matrix.Translate(drawingRect.Right, drawingRect.Top, MatrixOrder.Append);
						break;
				}
				lgBrush.Transform = matrix;
			}
			TextureBrush textureBrush = brush as TextureBrush;
			if (textureBrush != null)
			{
				Matrix matrix = new Matrix();
				using (Image brushImage = textureBrush.Image)
				{
					// Stretches one image tile over the whole area. For example, a 50×25 image in
					// a 200×100 rectangle scales by 4 on both axes before moving to the
					// rectangle's top-left.
					float scaleY = (float)Brivelin.CyMath.Util.Max(1, drawingRect.Height)/brushImage.Height;
					float scaleX = (float)Brivelin.CyMath.Util.Max(1, drawingRect.Width)/brushImage.Width;
					matrix.Scale(scaleX, scaleY, MatrixOrder.Append);
				}
				matrix.Translate(drawingRect.Left, drawingRect.Top, MatrixOrder.Append);
				textureBrush.Transform = matrix;
			}
		}

		/// <summary>
		/// Width divided by height of the current image, for example 200×100 gives 2.0. Without an
		/// image the result is 1.0.
		/// </summary>
		public double GetImageAspectRatio()
		{
			double aspectRatio = 1.0;
			if (image != null)
			{
				aspectRatio = ((double)image.Width)/((double)image.Height);
			}
			return aspectRatio;
		}

        /// <summary>
        /// The casts to object compare references and avoid calling this operator again. Two nulls
        /// or the same instance are equal; exactly one null is not.
        /// </summary>
        public static bool operator ==(FillProperties fillProps1, FillProperties fillProps2)
		{
            if ((object)fillProps1 == (object)fillProps2)
			{
				return true;
			}
            if ((object)fillProps1 == null || (object)fillProps2 == null)
			{
				return false;
			}
			return fillProps1.Equals(fillProps2);
		}

		public static bool operator !=(FillProperties fillProps1, FillProperties fillProps2)
		{
			return !(fillProps1 == fillProps2);
		}

		/// <summary>
		/// Objects with different styles are never equal. For equal styles, only the fields that
		/// style uses are compared, so two Empty fills are equal whatever their colours.
		/// PathGradient and CustomHatch fills are equal only through the reference check in the ==
		/// operator.
		/// </summary>
		public override bool Equals(object obj)
		{
			if (obj == null)
			{
				return false;
			}
			FillProperties fillProps = obj as FillProperties;
			if (fillProps != null)
			{
				if (this.fillStyle != fillProps.fillStyle)
				{
					return false;
				}
				switch (fillProps.fillStyle)
				{
					case FillStyle.Empty:
						return true;
					case FillStyle.Solid:
						return this.fillColor == fillProps.fillColor;
					case FillStyle.Texture:
						return (this.Transform == fillProps.Transform) &&
							(this.WrapMode == fillProps.WrapMode) &&
							((storeImagePath)? (String.Compare(imagePath, fillProps.imagePath, true) == 0): (this.Image == fillProps.Image));
					case FillStyle.Hatch:
						return (this.fillColor == fillProps.fillColor) && 
							(this.hatchStyle == fillProps.hatchStyle) && 
							(this.backColor == fillProps.backColor);
					case FillStyle.LinearGradient:
						return (this.fillColor == fillProps.fillColor) && 
							(this.linearGradientMode == fillProps.linearGradientMode) && 
							(this.backColor == fillProps.backColor);
					case FillStyle.PathGradient:
						return false;
					case FillStyle.CustomHatch:
						return false;
					default:
						return false;
				}
			}
			return false;
		}

		/// <summary>
		/// Mixes only fields that Equals compares for the same style, so equal objects produce
		/// equal hashes. Styles that Equals compares more finely still hash by style alone.
		/// </summary>
		public override int GetHashCode()
		{
			switch (this.FillStyle)
			{
				case FillStyle.Empty:
					return this.FillStyle.GetHashCode();
				case FillStyle.Solid:
					return this.FillStyle.GetHashCode() ^ this.FillColor.GetHashCode();
				case FillStyle.Texture:
					// This hash covers the path or the image, whichever the flag makes Equals
					// compare.
					return this.FillStyle.GetHashCode() ^ this.storeImagePath.GetHashCode() ^ ((storeImagePath)? ((imagePath != null)? StringComparer.CurrentCultureIgnoreCase.GetHashCode(imagePath): 0): ((Image != null)? Image.GetHashCode(): 0)) ^ ((Transform != null)? Transform.GetHashCode(): 0) ^ this.WrapMode.GetHashCode();
				case FillStyle.Hatch:
					return this.FillStyle.GetHashCode() ^ this.FillColor.GetHashCode() ^ this.HatchStyle.GetHashCode() ^ this.BackColor.GetHashCode();
				case FillStyle.LinearGradient:
					return this.FillStyle.GetHashCode();
				case FillStyle.PathGradient:
					return this.FillStyle.GetHashCode();
				case FillStyle.CustomHatch:
					return this.FillStyle.GetHashCode();
			}
			return FillStyle.GetHashCode();
		}

		public override string DialogTitle
		{
			get
			{
				return ResourceHelper.GetString("strFillProperties");
			}
		}

		/// <summary>
		/// Copying onto itself returns early, because CloneDataTo would otherwise swap the image
		/// for its own clone. A destination that is not FillProperties throws.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null) throw new BaseArgumentNullException("destination");
			if (destination == this)
				return;
			FillProperties dest = destination as FillProperties;
			if (dest == null) throw new BaseArgumentException("destination has an invalid type.", "destination");
			this.CloneDataTo(dest);
		}

		/// <summary>
		/// A size of 32 gets the large resource; every other size gets the 16-pixel one. A missing
		/// resource gives a blank size×size bitmap. An exception is logged and gives a blank 16×16
		/// bitmap whatever size was asked for.
		/// </summary>
		protected virtual Bitmap GetListImage(int size)
		{
			try
			{
				Bitmap bitmap = null;
				if (size == 32)
				{
					bitmap = ResourceHelper.LoadBitmap("tree_32");
				}
				else
				{
					bitmap = ResourceHelper.LoadBitmap("tree_16");
				}
				if (bitmap == null)
				{
					bitmap = new Bitmap(size, size);
				}
				return bitmap;
			}
			catch (Exception e)
			{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return new Bitmap(16, 16);
			}
		}

		/// <summary>
		/// Adds one page bound to this instance. Custom text is used only when it is non-empty;
		/// custom icons replace the built-in ones from GetListImage.
		/// </summary>
		public virtual bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return false;
			}
			FillPropertiesPage page = new FillPropertiesPage();
			page.SetDataReference(this);
			if (customText != null)
			{
				if (customText.Length > 0)
				{
					page.Text = customText;
				}
			}
			if (customListImage != null)
			{
				page.ListImage = customListImage;
			}
			else
			{
				page.ListImage = this.GetListImage(32);
			}
			if (customTreeImage != null)
			{
				page.TreeImage = customTreeImage;
			}
			else
			{
				page.TreeImage = this.GetListImage(16);
			}
			args.AddDialogPage(page);
			return true;
		}

		public int PageCount
		{
			get
			{
				return 1;
			}
		}

		/// <summary>
		/// Only page index 0 exists (PageCount is 1), so other indices are ignored.
		/// </summary>
		public void CustomizeText(int pageIndex, string text)
		{
			if (pageIndex == 0)
			{
				customText = text;
			}
		}

		/// <summary>
		/// The instance takes ownership of the given images: previously stored custom images are
		/// disposed before the new ones are kept. Passing null brings back the built-in icons.
		/// </summary>
		public void CustomizeImage(int pageIndex, Image listImage, Image treeImage)
		{
			if (pageIndex == 0)
			{
				if (customListImage != null)
				{
					customListImage.Dispose();
				}
				customListImage = listImage;
				if (customTreeImage != null)
				{
					customTreeImage.Dispose();
				}
				customTreeImage = treeImage;
			}
		}

		/// <summary>
		/// Loads every field from the configuration category, or from a per-instance sub-category
		/// when the category is embedded. Each missing option resets to a fixed fallback, some of
		/// which differ from the constructor defaults (for example Vertical gradient, Cross hatch).
		/// Returns false only when no category is available.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory prefs = eventArgs.ConfigCategory;
			if (GlobalConfig.IsEmbeddedCategory(prefs, this))
			{
				prefs = GlobalConfig.CreateSubCategory(prefs, this, eventArgs.PrefixIndex);
			}
			if (prefs == null)
			{
				return false;
			}
			CyConfigOption option;
			option = prefs.Options["fillStyle"];
			if (option != null && option.Value != null)
			{
				this.fillStyle = (FillStyle)option.Value;
			}
			else
			{
				this.fillStyle = FillStyle.Empty;
			}
			option = prefs.Options["fillColor"];
			if (option != null && option.Value != null)
			{
				this.fillColor = (Color)option.Value;
			}
			else
			{
				this.fillColor = Color.Black;
			}
			option = prefs.Options["backColor"];
			if (option != null && option.Value != null)
			{
				this.backColor = (Color)option.Value;
			}
			else
			{
				this.backColor = Color.White;
			}
			option = prefs.Options["hatchStyle"];
			if (option != null && option.Value != null)
			{
				this.hatchStyle = (HatchStyle)option.Value;
			}
			else
			{
				this.hatchStyle = HatchStyle.Cross;
			}
			// Defaults always keep the texture by path, which is why imagePath is read and the
			// image is loaded from it below.
			this.storeImagePath = true;
			option = prefs.Options["imagePath"];
			// Without this option, imagePath keeps its current value and is still used to load the
			// image.
			if (option != null && option.Value != null)
			{
				imagePath = (string)option.Value;
			}
			if (imagePath != null)
			{
				if (imagePath.Length > 0)
				{
					try {
						// Relative paths are resolved against the default folders registered for
						// texture data. The old image is disposed only when the file exists, and
						// any failure leaves no image.
						string absolutePath = IOManager.IORegistry[CyFileType.TextureData].DefaultPaths.GetAbsolutePath(imagePath);
						if (System.IO.File.Exists(absolutePath))
						{
							if (image != null)
							{
								image.Dispose();
								image = null;
							}
							image = Image.FromFile(absolutePath);
						}
					}
					catch {
						image = null;
					}
				}
			}
			option = prefs.Options["transformElements"];
			if (option != null && option.Value != null)
			{
				this.transform = (Matrix)option.Value;
			}
			else
			{
				this.transform = null;
			}
			option = prefs.Options["wrapMode"];
			if (option != null && option.Value != null)
			{
				this.wrapMode = (WrapMode)option.Value;
			}
			else
			{
				this.wrapMode = WrapMode.Tile;
			}
			option = prefs.Options["linearGradientMode"];
			if (option != null && option.Value != null)
			{
				this.linearGradientMode = (LinearGradientMode)option.Value;
			}
			else
			{
				this.linearGradientMode = LinearGradientMode.Vertical;
			}
			option = prefs.Options["CustomHatch"];
			if (option != null && option.Value != null)
			{
				this.cHatch = (CustomHatch)option.Value;
			}
			else
			{
				this.cHatch = null;
			}
			return true;
		}

		/// <summary>
		/// Writes the same options that ReadDefaults reads, under the same names, and returns
		/// whether the configuration could persist them. Only the image path is written, never the
		/// image itself.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory prefs = eventArgs.ConfigCategory;
			if (GlobalConfig.IsEmbeddedCategory(prefs, this))
			{
				prefs = GlobalConfig.CreateSubCategory(prefs, this, eventArgs.PrefixIndex);
			}
			if (prefs == null)
			{
				return false;
			}
			CyConfigOption option;
			// Each option is requested with a second argument of true, and a value is written only
			// when an option comes back.
			option = prefs.Options["fillStyle", true];
			if (option != null)
			{
				option.Value = fillStyle;
			}
			option = prefs.Options["fillColor", true];
			if (option != null)
			{
				option.Value = fillColor;
			}
			option = prefs.Options["backColor", true];
			if (option != null)
			{
				option.Value = backColor;
			}
			option = prefs.Options["hatchStyle", true];
			if (option != null)
			{
				option.Value = hatchStyle;
			}
			option = prefs.Options["imagePath", true];
			if (option != null)
			{
				option.Value = imagePath;
			}
			option = prefs.Options["transformElements", true];
			if (option != null)
			{
				// Stored as the Matrix object itself under this name, which is how ReadDefaults
				// casts it back.
				option.Value = transform;
			}
			option = prefs.Options["wrapMode", true];
			if (option != null)
			{
				option.Value = wrapMode;
			}
			option = prefs.Options["linearGradientMode", true];
			if (option != null)
			{
				option.Value = linearGradientMode;
			}
			option = prefs.Options["CustomHatch", true];
			if (option != null)
			{
				option.Value = cHatch;
			}
			return prefs.Configuration.PersistChanges();
		}

		/// <summary>
		/// Going through the copy constructor gives a deep copy of the image, transform and custom
		/// hatch.
		/// </summary>
		public override object Clone()
		{
			return new FillProperties(this);
		}

		/// <summary>
		/// Releases only the texture image. The flag stops a second release, and the base class is
		/// disposed even if this step throws.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (!this.disposed)
				{
					if (disposing)
					{
						if (image != null)
						{
							image.Dispose();
							image = null;
						}
					}
				}
				disposed = true;
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// The layout must match the deserialization constructor: the path or the image according
		/// to storeImagePath, the transform as six floats or null, and the custom hatch always.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("fillStyle", fillStyle);
			info.AddValue("fillColor", fillColor);
			info.AddValue("backColor", backColor);
			info.AddValue("hatchStyle", hatchStyle);
			info.AddValue("storeImagePath", storeImagePath);
			if (storeImagePath)
			{
				info.AddValue("imagePath", imagePath);
			}
			else
			{
				info.AddValue("image", image);
			}
			info.AddValue("transformElements", ((transform != null)? transform.Elements: null));
			info.AddValue("wrapMode", wrapMode);
			info.AddValue("linearGradientMode", linearGradientMode);
			info.AddValue("cHatch", cHatch);
		}

        public override void OnDeserialization(object sender)
        {
			// Runs after the object graph is complete, when the constructor has set only the path
			// and the image is still null.
			base.OnDeserialization(sender);
			// Only texture fills reload their image from the stored path; a missing file leaves the
			// image empty.
			if (fillStyle == FillStyle.Texture)
			{
				if (storeImagePath)
				{
					if (image == null)
					{
						if (imagePath != null)
						{
							if (imagePath.Length > 0)
							{
								string absolutePath = IOManager.IORegistry[CyFileType.TextureData].DefaultPaths.GetAbsolutePath(imagePath);
								if (absolutePath != null && System.IO.File.Exists(absolutePath))
								{
									// Loaded as a Bitmap from the path resolved against the
									// texture-data default folders.
									image = new Bitmap(absolutePath);
								}
							}
						}
					}
				}
			}
        }

		/// <summary>
		/// Copies every setting into the target through its properties. Reference fields get their
		/// own copies: the image and transform are cloned, and the custom hatch is either
		/// constructed anew or copied into the target's existing hatch.
		/// </summary>
		private void CloneDataTo(FillProperties fillProps)
		{
			fillProps.FillStyle = this.FillStyle;
			fillProps.FillColor = this.FillColor;
			fillProps.BackColor = this.BackColor;
			fillProps.HatchStyle = this.HatchStyle;
			fillProps.StoreImagePath = this.StoreImagePath;
			fillProps.ImagePath = this.ImagePath;
			// The target's old image is disposed unless it is the very object being copied from,
			// since that one still belongs to this instance. When this instance has no image, the
			// target ends without one too.
			if (this.image == null || (this.image != null && fillProps.image != this.image))
			{
				if (fillProps.image != null)
				{
					fillProps.image.Dispose();
					fillProps.image = null;
				}
			}
			if (this.image != null)
			{
				fillProps.image = this.image.Clone() as Image;
			}
			if (this.Transform == null)
			{
				fillProps.Transform = null;
			}
			else
			{
				fillProps.Transform = this.Transform.Clone();
			}
			fillProps.WrapMode = this.WrapMode;
			fillProps.LinearGradientMode = this.LinearGradientMode;
			if (cHatch == null)
			{
				fillProps.cHatch = null;
			}
			else
			{
				if (fillProps.cHatch == null)
				{
					fillProps.cHatch = new CustomHatch(cHatch);
				}
				else
				{
					fillProps.CHatch.CopyValuesFrom(cHatch);
				}
			}
		}
	}

	/// <summary>
	/// Carries the same fill data but opens its page in colour-only mode and uses its own icons.
	/// Clone keeps the subclass type.
	/// </summary>
	[Serializable]
	public class FillPropertiesSchematicRep : FillProperties, ISerializable, ICloneable
	{
		public FillPropertiesSchematicRep()
			: base()
		{
		}
		
		public FillPropertiesSchematicRep(FillStyle fillStyle, Color fillColor)
			: base(fillStyle, fillColor)
		{
		}

		public FillPropertiesSchematicRep(FillStyle fillStyle, Color fillColor, HatchStyle hatchStyle)
			: base(fillStyle, fillColor, hatchStyle)
		{
		}

		public FillPropertiesSchematicRep(FillProperties fillProps): base(fillProps)
		{
		}

		public FillPropertiesSchematicRep(FillPropertiesSchematicRep fillProps): base((FillProperties)fillProps)
		{
		}

		protected FillPropertiesSchematicRep(SerializationInfo info, StreamingContext context): base(info, context)
		{
		}

		public override object Clone()
		{
			return new FillPropertiesSchematicRep(this);
		}

		/// <summary>
		/// The icons are loaded as embedded resources located by ResourceHelper's type. Errors are
		/// logged and give a blank 16×16 bitmap, as in the base method.
		/// </summary>
		protected override Bitmap GetListImage(int size)
		{
			try
			{
				Bitmap bitmap = null;
				if (size == 32)
				{
					bitmap = new Bitmap(typeof(ResourceHelper), "FillPropBmp_32.bmp");
				}
				else
				{
					bitmap = new Bitmap(typeof(ResourceHelper), "FillPropBmp_16.bmp");
				}
				if (bitmap == null)
				{
					bitmap = new Bitmap(size, size);
				}
				return bitmap;
			}
			catch (Exception e)
			{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return new Bitmap(16, 16);
			}
		}

		public override bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return false;
			}
			FillPropertiesPage page = new FillPropertiesPage();
			// Set before the data reference is attached, so the page is in colour-only mode when
			// it receives this instance.
			page.OnlyColor = true;
			page.SetDataReference(this);
			if (customText != null)
			{
				if (customText.Length > 0)
				{
					page.Text = customText;
				}
			}
			if (customListImage != null)
			{
				page.ListImage = customListImage;
			}
			else
			{
				page.ListImage = this.GetListImage(32);
			}
			if (customTreeImage != null)
			{
				page.TreeImage = customTreeImage;
			}
			else
			{
				page.TreeImage = this.GetListImage(16);
			}
			args.AddDialogPage(page);
			return true;
		}
	}
}
