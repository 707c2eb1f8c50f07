using Torvolio.PrilaZo.Drawing;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;
using Infragistics.Win.UltraWinToolbars;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing.CustomHatches;
using Torvolio.CyGUI.Resources;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;
using Util = Torvolio.CyMath.Util;

namespace Torvolio.CyGUI.Drawing
{
	/// <summary>
	/// Diese Klasse lässt sich als Eigenschaft einem Objekt zuweisen,
	/// um die Füllung jenes zu definieren.
	/// </summary>
	[Serializable]
	[ClassVersion(31)]
	public class FillProperties: CyDialogData, ICyDialogPageProvider, ICyDialogPageCustomizer, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// A shared default fill (as LineProperties.Default).
		/// </summary>
		public static readonly FillProperties Default = new FillProperties();

		/// <summary>
		/// Initialisiert eine <see cref="FillProperties"/>-Klasse.
		/// </summary>
		public FillProperties ()
			: this (FillStyle.Empty, Color.Black)
		{
		}

		/// <summary>
		/// Initialisiert eine <see cref="FillProperties"/>-Klasse.
		/// </summary>
		public FillProperties (FillStyle fillStyle, Color fillColor)
			: this (fillStyle, fillColor, HatchStyle.BackwardDiagonal)
		{
		}

		/// <summary>
		/// Initialisiert eine <see cref="FillProperties"/>-Klasse.
		/// </summary>
		public FillProperties (FillStyle fillStyle, Color fillColor, HatchStyle hatchStyle)
		{
			this.fillingStyle = fillStyle;
			this.fillingColorStart = fillColor;
			this.fillingColorEnd = Color.White;
			this.hatchStyle = hatchStyle;
			this.storeImagePath = false;
			this.imagePath = null;
			this.image = null;
			this.cachedImage = null;
			this.transform = null;
			this.wrapMode = WrapMode.Tile;
			this.gradientMode = LinearGradientMode.Horizontal;
		}

		/// <summary>
		/// Initialisiert eine <see cref="FillProperties"/>-Klasse von einer bereits vorhandenen <see cref="FillProperties"/>-Klasse.
		/// </summary>
		/// <param name="fillProps">Die Referenz auf eine <see cref="FillProperties"/>-Klasse.</param>
		public FillProperties (FillProperties fillProps)
			: base (fillProps)
		{
			if (fillProps == null)
				throw new BaseArgumentNullException ("fillProps");

			fillProps.CopyProperties (this);
		}

		/// <summary>
		/// Konstruktor für das Serialisieren über Remoting.
		/// </summary>
		/// <param name="info">Die Serialisierungsinformationen.</param>
		/// <param name="context">Der Kontext.</param>
		protected FillProperties (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base (info, context)
		{
			// Any failure while reading stops at the failing field and is swallowed, so the fields
			// after it keep their default values and the object is still built.
			try
			{
				this.fillingStyle = (FillStyle) info.GetValue ("FillStyle", typeof (FillStyle));
				this.fillingColorStart = (Color) info.GetValue ("FillColor", typeof (Color));
				this.fillingColorEnd = (Color) info.GetValue ("BackColor", typeof (Color));
				this.hatchStyle = (HatchStyle) info.GetValue ("HatchStyle", typeof (HatchStyle));
				this.storeImagePath = (bool) info.GetValue ("StoreImagePath", typeof (bool));
				// Only one of path or image was written, chosen by "StoreImagePath", so the read
				// must branch on that flag the same way GetObjectData does.
				if (storeImagePath)
					this.imagePath = (string) info.GetValue ("ImagePath", typeof (string));
				else
					this.image = (Image) info.GetValue ("Image", typeof (Image));

				float [] transform = (float []) info.GetValue ("Transform", typeof (float []));
				// The matrix is stored as its six elements; any other length, or null, loads as no
				// transform.
				if (transform != null && transform.Length == 6)
					this.transform = new Matrix (transform [0], transform [1], transform [2], transform [3], transform [4], transform [5]);
				else
					this.transform = null;
				this.wrapMode = (WrapMode) info.GetValue ("WrapMode", typeof (WrapMode));
				this.gradientMode = (LinearGradientMode) info.GetValue ("LinearGradientMode", typeof (LinearGradientMode));

				// Streams older than version 30 carry no "zoomImage" entry, so they are read as
				// zoomed; streams older than 31 carry no transparency and leave it at 0, which is
				// opaque.
				if (this.DataVersion >= 30)
					this.fillImage = (bool) info.GetValue("zoomImage", typeof (bool));
				else
					this.fillImage = true;

				if (this.DataVersion >= 31)
					this.transparency = info.GetDouble ("transparency");

				this.cHatch = info.GetValue ("cHatch", typeof (CustomHatch)) as CustomHatch;
			}
			catch
			{
			}
		}
		#region Properties

		/// <summary>
		/// Liest oder schreibt den Füllungsstil (solide, strukturiert, Textur) einer Zeichnungsstruktur.
		/// </summary>
		[AssignableProperty (typeof (ResourceHelper), "strFillStyle", AssignablePropertyType.Part)]
		public FillStyle FillStyle
		{
			get
			{
				return this.fillingStyle;
			}
			set
			{
				this.fillingStyle = value;
			}
		}

		/// <summary>
		/// Liest oder schreibt die Farbe einer Zeichnungsstruktur.
		/// </summary>
		[AssignableProperty (typeof (ResourceHelper), "strFillColor", AssignablePropertyType.Part)]
		public Color FillColor
		{
			get
			{
				return this.fillingColorStart;
			}
			set
			{
				this.fillingColorStart = value;
			}
		}

		/// <summary>
		/// Liest oder schreibt die Farbe des zweiten Farbverlaufs einer Zeichnungsstruktur.
		/// </summary>
		[AssignableProperty (typeof (ResourceHelper), "strBackColor", AssignablePropertyType.Part)]
		public Color BackColor
		{
			get
			{
				return this.fillingColorEnd;
			}
			set
			{
				this.fillingColorEnd = value;
			}
		}

		/// <summary>
		/// Liest oder schreibt die Hatchmuste einer Zeichnungsstruktur.
		/// </summary>
		[AssignableProperty (typeof (ResourceHelper), "strHatchStyle", AssignablePropertyType.Part)]
		public HatchStyle HatchStyle
		{
			get
			{
				return this.hatchStyle;
			}
			set
			{
				this.hatchStyle = value;
			}
		}

		/// <summary>
		/// Liest oder schreibt, ob im Falle von Texture der Pfad zur Bilddatei gespeichert werden soll.
		/// </summary>
		public bool StoreImagePath
		{
			get
			{
				return this.storeImagePath;
			}
			set
			{
				this.storeImagePath = value;
			}
		}

		/// <summary>
		/// Liest oder schreibt den Pfad zur Bilddatei im Falle von Texture einer Zeichnungsstruktur.
		/// </summary>
		public string ImagePath
		{
			get
			{
				return this.imagePath;
			}
			set
			{
				// The previous cache reference is released before the path changes, so each
				// instance holds at most one reference into the image cache.
				if (this.cachedImage != null)
				{
					Singleton<ImageCache>.Instance.ReleaseImageRef (this.cachedImage);
					this.cachedImage = null;
				}

				this.imagePath = value;
				if (!string.IsNullOrEmpty (value))
				{
					this.cachedImage = Singleton<ImageCache>.Instance.GetImageRef (this.imagePath);
					// The path counts as stored only when the cache returned an image for it. A
					// null or empty path drops the old image but leaves the flag unchanged.
					this.storeImagePath = this.cachedImage != null;
				}
			}
		}

		/// <summary>
		/// Liest oder schreibt das Bild im Falle von Texture einer Zeichnungsstruktur.
		/// </summary>
		public Image Image
		{
			get
			{
				if (this.cachedImage != null)
					return this.cachedImage.Image;
				else
					return this.image;
			}
			set
			{
				// A cached image is shared through the cache, so assigning a plain image is
				// refused while one is held; clearing the path first frees the slot.
				if (this.cachedImage != null)
					throw new BaseInvalidOperationException ("Never try to overwrite the instance of a cached image!");

				this.image = value;
			}
		}

		/// <summary>
		/// Liest oder schreibt die Transformationsmatrix im Falle von Texture einer Zeichnungsstruktur.
		/// </summary>
		public Matrix Transform
		{
			get
			{
				return this.transform;
			}
			set
			{
				this.transform = value;
			}
		}

		/// <summary>
		/// Liest oder schreibt den Wrapstil im Falle von Texture einer Zeichnungsstruktur.
		/// </summary>
		public WrapMode WrapMode
		{
			get
			{
				return this.wrapMode;
			}
			set
			{
				this.wrapMode = value;
			}
		}

		/// <summary>
		/// Liest oder schreibt die Transformation eines Farbverlaufs.
		/// </summary>
		[AssignableProperty (typeof (ResourceHelper), "strLinearGradientMode", AssignablePropertyType.Part)]
		public LinearGradientMode LinearGradientMode
		{
			get
			{
				return this.gradientMode;
			}
			set
			{
				this.gradientMode = value;
			}
		}

		/// <summary>
		/// Liest oder schreibt die benutzerdefinierte Schraffur (Füllungsstil CustomHatch).
		/// </summary>
		[AssignableProperty (typeof (ResourceHelper), "strCustomHatch", AssignablePropertyType.RelativeReplace)]
		public CustomHatch CHatch
		{
			get
			{
				if (this.cHatch == null)
				{
					this.cHatch = new CustomHatch ();
				}
				return this.cHatch;
			}
			set
			{
				this.cHatch = value;
			}
		}

		/// <summary>
		/// Turn of the fill pattern in radians (e.g. a wall's hatch follows the wall direction):
		/// custom hatches turn by it, a texture only when it is a symbol drawn as hatching
		/// (SymbolAsHatchure). Not saved: the owner sets it when it draws.
		/// </summary>
		public double Rotation
		{
			get { return this.rotation; }
			set { this.rotation = value; }
		}

		/// <summary>
		/// True when the texture image is a symbol used as hatching, which turns with Rotation.
		/// </summary>
		public bool SymbolAsHatchure
		{
			get { return this.symbolAsHatchure; }
			set { this.symbolAsHatchure = value; }
		}

		#endregion
		#region Methods

		/// <summary>
		/// Erzeugt einen <see cref="Brush"/> anhand der Eigenschaften.
		/// </summary>
		/// <returns>Die Referenz auf einen <see cref="Brush"/>.</returns>
		public virtual Brush CreateBrush ()
		{
			return CreateBrush (Rectangle.Empty, this.fillingColorStart);
		}

		/// <summary>
		/// Erzeugt einen <see cref="Brush"/> anhand der Eigenschaften.
		/// </summary>
		/// <param name="rect">Das Referenzrechteck. Parameter wird nur für den Verlauffüllstil benötigt.</param>
		/// <returns>Die Referenz auf einen <see cref="Brush"/>.</returns>
		public virtual Brush CreateBrush (Rectangle rect)
		{
			return CreateBrush (rect, this.fillingColorStart);
		}

		/// <summary>
		/// Returns null for an empty fill and for a texture fill without an image, so callers must
		/// check for null before drawing. Path gradient and custom hatch get the shared transparent
		/// brush, which must not be disposed; a style without a case gets a transparent brush of its own.
		/// </summary>
		public virtual Brush CreateBrush(Rectangle rect, Color curFillColor)
		{
			switch (FillStyle)
			{
				case FillStyle.Empty:
					return null;
				case FillStyle.Solid:
				case FillStyle.Color:
				case FillStyle.eSolid:
				case FillStyle.ByColor:
				case FillStyle.Fill:
				case FillStyle.FillWithSolidColor:
				case FillStyle.SolidFill:
				case FillStyle.WHHS:
					// The solid brush takes the colour as given; it does not apply Transparency
					// here.
					return new SolidBrush(curFillColor);
				case FillStyle.Texture:
					if (Image == null)
						return null;
					TextureBrush texBrush = new TextureBrush(Image, WrapMode);
					if (Transform != null)
						texBrush.Transform = Transform;
					if (this.symbolAsHatchure && this.rotation != 0.0)
						texBrush.RotateTransform ((float) (-this.rotation * 180.0 / Math.PI), MatrixOrder.Append);
					return texBrush;
				case FillStyle.Hatch:
				case FillStyle.Hatched:
					// The hatch background and the gradient end colour go through DrawBackColor,
					// so they follow Transparency while the foreground colour is used unchanged.
					return new HatchBrush(this.hatchStyle, curFillColor, DrawBackColor);
				case FillStyle.LinearGradient:
				case FillStyle.Gradient:
				case FillStyle.HatchedGradient:
					// With no reference rectangle the gradient spans a fixed 100 by 100 box, which
					// TransformBrush can later scale onto the real bounds.
					if (rect == Rectangle.Empty)
						return new LinearGradientBrush (new Rectangle (0, 0, 100, 100), curFillColor, DrawBackColor, this.gradientMode);
					return new LinearGradientBrush (rect, curFillColor, DrawBackColor, this.gradientMode);
				case FillStyle.PathGradient:
					return Brushes.Transparent;
				case FillStyle.CustomHatch:
					return Brushes.Transparent;
			}

			return new SolidBrush(Color.Transparent);
		}

		/// <summary>
		/// Gibt zurück, ob der Brush eine Transformation besitzt.
		/// </summary>
		/// <param name="brush">Die zu prüfende Brush.</param>
		/// <returns><b>true</b>, falls der Brush transformierbar ist, ansonsten <b>false</b>.</returns>
		public bool IsTransformableBrush (Brush brush)
		{
			if (brush is LinearGradientBrush)
				return true;
			if (brush is TextureBrush)
				return true;

			return false;
		}

		/// <summary>
		/// Erzeugt von einem angegebenen <paramref name="brush"/> die Tranformationsmatrix anhand des übergebenen <see cref="Rectangle"/>.
		/// </summary>
		/// <param name="brush">Der <see cref="Brush"/>, dem eine Tranformationsmatrix erstellt werden soll.</param>
		/// <param name="drawingRect">Das <see cref="Rectangle"/>, aufgrund dessen die Transformationsmatrix erstellt werden soll.</param>
		public void TransformBrush (Brush brush, Rectangle drawingRect)
		{
			// The gradient is scaled from its own rectangle to the drawing bounds, then placed.
			// Example: a brush rectangle of 100 wide and bounds 250 wide gives xScale 2.5.
			LinearGradientBrush linearBrush = brush as LinearGradientBrush;
			if (linearBrush != null)
			{
				Matrix m = new Matrix ();

				float xScale, yScale;
				// Diagonal gradients are stretched to the diagonal of the bounds on both axes.
				// Example: 300 by 400 gives a diagonal of 500, so a 100 by 100 brush gets scale 5
				// on each axis.
				if (this.gradientMode == LinearGradientMode.ForwardDiagonal || this.gradientMode == LinearGradientMode.BackwardDiagonal)
				{
						double tmpDiagonal = Util.Sqrt (Util.Round (drawingRect.Width * drawingRect.Width + drawingRect.Height * drawingRect.Height));
						// Max with 1 keeps the scale above zero for empty bounds, since a zero
						// scale would make the matrix singular.
						xScale = Util.Max (1f, (float) tmpDiagonal) / linearBrush.Rectangle.Width;
						yScale = Util.Max (1f, (float) tmpDiagonal) / linearBrush.Rectangle.Height;
				}
				else
				{
					xScale = Util.Max (1f, (float) drawingRect.Width) / linearBrush.Rectangle.Width;
					yScale = Util.Max (1f, (float) drawingRect.Height) / linearBrush.Rectangle.Height;
				}

				switch (this.gradientMode)
				{
					case LinearGradientMode.Horizontal:
						m.Scale (xScale, yScale, MatrixOrder.Append);
						m.Translate (drawingRect.Left, drawingRect.Bottom, MatrixOrder.Append);
						break;
					case LinearGradientMode.Vertical:
						m.Scale (xScale, yScale, MatrixOrder.Append);
						m.Rotate (90);
						m.Translate (drawingRect.Left, drawingRect.Bottom, MatrixOrder.Append);
						break;
					case LinearGradientMode.ForwardDiagonal:
						m.Scale (xScale, yScale, MatrixOrder.Append);
						// The angle is atan(height / width). Example: 100 by 100 gives 45 degrees.
						// A width of 0 gives 90 degrees instead of an exception, because the
						// division is in doubles.
						m.Rotate ((float) Util.RadiansToDegrees (Util.Atan ((double) drawingRect.Height / (double) drawingRect.Width)));
						m.Translate (drawingRect.Left, drawingRect.Top, MatrixOrder.Append);
						break;
					case LinearGradientMode.BackwardDiagonal:
						m.Scale (xScale, yScale, MatrixOrder.Append);
						// The backward diagonal mirrors that angle as 180 minus it and starts at
						// the top right corner.
						m.Rotate (180 - (float) Util.RadiansToDegrees (Util.Atan ((double) drawingRect.Height / (double) drawingRect.Width)));
						m.Translate (drawingRect.Right, drawingRect.Top, MatrixOrder.Append);
						break;
				}
				linearBrush.Transform = m;
			}

			TextureBrush texBrush = brush as TextureBrush;
			if (texBrush != null)
			{
				Matrix m = new Matrix ();
				// The texture is stretched so that a single copy of the image covers the bounds.
				// Example: a 50 pixel high image over 200 pixels gives yScale 4.
				float yScale = ((float) Util.Max (1, drawingRect.Height) / (float) texBrush.Image.Height);
				float xScale = ((float) Util.Max (1, drawingRect.Width) / (float) texBrush.Image.Width);
				m.Scale (xScale, yScale, MatrixOrder.Append);
				m.Translate (drawingRect.Left, drawingRect.Top, MatrixOrder.Append);
				texBrush.Transform = m;
			}
		}

		public double GetImageAspectRatio ()
		{
			double aspectRatio = 1;
			// A plain image takes precedence over a cached one. With no image the ratio is 1.
			if (this.image != null)
				aspectRatio = (double) this.image.Width / (double) this.image.Height;
			else if (this.cachedImage != null)
				aspectRatio = (double) cachedImage.Image.Width / (double) cachedImage.Image.Height;

			return aspectRatio;
		}

		/// <summary>
		/// Gibt die Ressourcen der Image-Instanz frei.
		/// </summary>
		public void DisposeImage ()
		{
			// Only the image owned by this instance is disposed; a cached image is left to the
			// image cache.
			if (this.image != null)
			{
				this.image.Dispose ();
				this.image = null;
			}
		}

		#endregion
		#region Overrides

		/// <summary>
		/// Vergleicht die Referenzen zweier <see cref="FillProperties"/>-Klassen.
		/// </summary>
		/// <param name="fillProps1">Die erste Referenz auf eine <see cref="FillProperties"/>-Klasse.</param>
		/// <param name="fillProps2">Die zweite Referenz auf eine <see cref="FillProperties"/>-Klasse.</param>
		/// <returns><b>true</b>, falls die Referenzen gleich sind, ansonsten <b>false</b>.</returns>
		public static bool operator == (FillProperties fillProps1, FillProperties fillProps2)
		{
			if (ReferenceEquals (fillProps1, fillProps2))
				return true;
			if (ReferenceEquals (fillProps1, null) || ReferenceEquals (fillProps2, null))
				return false;
			return fillProps1.Equals (fillProps2);
		}

		/// <summary>
		/// Vergleicht die Referenzen zweier <see cref="FillProperties"/>-Klassen.
		/// </summary>
		/// <param name="fillProps1">Die erste Referenz auf eine <see cref="FillProperties"/>-Klasse.</param>
		/// <param name="fillProps2">Die zweite Referenz auf eine <see cref="FillProperties"/>-Klasse.</param>
		/// <returns><b>true</b>, falls die Referenzen ungleich sind, ansonsten <b>false</b>.</returns>
		public static bool operator != (FillProperties fillProps1, FillProperties fillProps2)
		{
			return !(fillProps1 == fillProps2);
		}

		/// <summary>
		/// Der Vergleich mit dem übergebenen Objekt.
		/// </summary>
		/// <param name="obj">Das zu vergleichende Objekt.</param>
		/// <returns><b>true</b>, falls diese Instanz inhaltlich gleich mit dem übergebenen Objekt ist, ansonsten <b>false</b>.</returns>
		public override bool Equals (object obj)
		{
			if (obj == null)
				return false;
			FillProperties fillProps = obj as FillProperties;
			if (fillProps != null)
			{
				if (this.fillingStyle != fillProps.fillingStyle)
					return false;

				// Only the fields that the shared style uses are compared. Path and custom hatch
				// styles never compare equal, even to the same instance through Equals, though ==
				// still returns true for the same reference.
				switch (fillProps.fillingStyle)
				{
					case FillStyle.Empty:
						return true;
					case FillStyle.Solid:
						return this.fillingColorStart == fillProps.fillingColorStart;
					case FillStyle.Texture:
						bool fileNamesEqual;
						// The path comparison ignores case. Otherwise the images must be the same
						// instance, and so must the transforms, which means two clones of a
						// transform never compare equal.
						if (this.storeImagePath)
							fileNamesEqual = string.Compare (this.imagePath, fillProps.imagePath, true) == 0;
						else
							fileNamesEqual = ReferenceEquals (this.Image, fillProps.Image);

						return ReferenceEquals (this.Transform, fillProps.Transform)
							&& this.WrapMode == fillProps.WrapMode && fileNamesEqual;
					case FillStyle.Hatch:
						return this.fillingColorStart == fillProps.fillingColorStart
							&& this.hatchStyle == fillProps.hatchStyle
							&& this.fillingColorEnd == fillProps.fillingColorEnd;
					case FillStyle.LinearGradient:
						return this.fillingColorStart == fillProps.fillingColorStart
							&& this.gradientMode == fillProps.gradientMode
							&& this.fillingColorEnd == fillProps.fillingColorEnd;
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
		/// Gibt den Hashcode der Instanz zurück.
		/// </summary>
		/// <returns>Der Hashcode der Instanz.</returns>
		public override int GetHashCode ()
		{
			// Gradient and the other styles hash on the style alone, which stays consistent with
			// Equals because equal objects always share their style.
			switch (FillStyle)
			{
				case FillStyle.Empty:
					return FillStyle.GetHashCode ();
				case FillStyle.Solid:
					return FillStyle.GetHashCode () ^ FillColor.GetHashCode ();
				case FillStyle.Texture:
					return FillStyle.GetHashCode () ^ storeImagePath.GetHashCode ()
						^ (!storeImagePath && Image != null ? Image.GetHashCode() : 0)
						^ (storeImagePath && imagePath != null ? StringComparer.CurrentCultureIgnoreCase.GetHashCode (imagePath) : 0)
						^ (Transform != null ? Transform.GetHashCode () : 0)
						^ WrapMode.GetHashCode ();
				case FillStyle.Hatch:
					return FillStyle.GetHashCode () ^ FillColor.GetHashCode () ^ HatchStyle.GetHashCode () ^ BackColor.GetHashCode ();
				case FillStyle.LinearGradient:
					return FillStyle.GetHashCode ();
				case FillStyle.PathGradient:
					return FillStyle.GetHashCode ();
				case FillStyle.CustomHatch:
					return FillStyle.GetHashCode ();
				default:
					return FillStyle.GetHashCode ();
			}
		}

		/// <summary>
		/// Liest einen Titel, der beschreibt, was das Objekt in einem Grafikeditor beschreibt.
		/// Falls der Rückgabewert <b>null</b> ist, so wird kein Fenster vom Grafikeditor geöffnet,
		/// um die Eigenschaften zu verwalten. Dies kann zum Beispiel auch zu Laufzeit geändert werden.
		/// Beispiel: "Füllung", "Farbe", "Stil", ...
		/// </summary>
		public override string DialogTitle
		{
			get
			{
				return ResourceHelper.GetString ("strFillProperties");
			}
		}

		/// <summary>
		/// Kopiert die Werte dieser Referenz in eine andere Referenz vom selben Stil.
		/// </summary>
		/// <param name="destination">Die Referenz, in die die Werte geschrieben werden.</param>
		public override void CopyValuesTo (CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException ("destination");
			// Copying onto itself is skipped, because CopyProperties would dispose the
			// destination's image and then clone that same disposed image.
			if (ReferenceEquals (destination, this))
				return; // Kopieren, wenn die Referenzen ungleich sind

			FillProperties target = destination as FillProperties;
			if (target == null)
				throw new BaseArgumentException ("Parameter has not type 'FillProperties'.", "destination");

			CopyProperties (target);
		}

		/// <summary>
		/// Fügt dem Fenster des Grafikobjekteditors weitere Seiten hinzu.
		/// </summary>
		/// <param name="args">Eine Listereferenz zu den neuen Seitenobjekten.</param>
		public virtual bool AddDialogPages (CyDialogPageArgs args)
		{
			if (args == null)
				return false;

			// A new page is built on every call. The custom text and images take the place of the
			// resource defaults only when they have been set.
			CyUserDialogPage page = new Drawing.FillPropertiesPage ();
			page.SetDataReference (this);
			
			if (!string.IsNullOrEmpty (this.customText))
				page.Text = this.customText;
			if (this.customListImage != null)
				page.ListImage = this.customListImage;
			else
				page.ListImage = ResourceHelper.LoadBitmap("imgFillPropertiesPage32");
			if (this.customTreeImage != null)
				page.TreeImage = this.customTreeImage;
			else
				page.TreeImage = ResourceHelper.LoadBitmap("imgFillPropertiesPage16");

			args.AddDialogPage (page);
			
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
		/// Gets or sets the zoom setting.
		/// </summary>
		/// <value>If <c>true</c> the image is zoomed to the size of the hatch area,
		/// otherwise the image is just tiled.</value>
		public bool ZoomImage
		{
			get { return fillImage; }
			set { fillImage = value; }
		}

		/// <summary>
		/// Gets or sets the transparency of the fill color.
		/// </summary>
		/// <value>A value between 0.0 (opaque) and 0.9.</value>
		[AssignableProperty(typeof(ResourceHelper), "strTransparency", AssignablePropertyType.Part)]
		public double Transparency
		{
			get { return transparency; }
			// Values above 0.9 are clamped to 0.9, so a fill never becomes fully invisible. Lower
			// values, including negative ones, are kept as given.
			set { transparency = value > 0.9 ? 0.9 : value; }
		}

		/// <summary>
		/// Gets the draw fill color with alpha (transparency) value.
		/// </summary>
		public Color DrawFillColor
		{
			// The alpha is 255 minus transparency times 255, truncated. Example: 0.5 gives 127,
			// and the clamped maximum of 0.9 gives 25.
			get { return Color.FromArgb((int)(255 - Transparency * 255), FillColor); }
		}

		/// <summary>
		/// Gets the draw back color with alpha (transparency) value.
		/// </summary>
		public Color DrawBackColor
		{
			get { return Color.FromArgb((int)(255 - Transparency * 255), BackColor); }
		}

		protected string customText;
		protected Image customListImage;
		protected Image customTreeImage;
		public void CustomizeText(int pageIndex, string text)
		{
			// Only page 0 exists, matching PageCount, so every other index is ignored.
			if (pageIndex == 0)
				this.customText = text;
		}

		public void CustomizeImage(int pageIndex, Image listImage, Image treeImage)
		{
			if (pageIndex == 0)
			{
				// The instance owns the custom images: the previous ones are disposed when they
				// are replaced.
				if (this.customListImage != null)
					this.customListImage.Dispose ();
				this.customListImage = listImage;

				if (this.customTreeImage != null)
					this.customTreeImage.Dispose ();
				this.customTreeImage = treeImage;
			}
		}

		/// <summary>
		/// Reads the default settings from the specified category.
		/// </summary>
		public virtual bool ReadDefaults (CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			// An embedded category is redirected to a sub-category keyed by the prefix index, so
			// several fills can share one parent category.
			if (GlobalConfig.IsEmbeddedCategory (category, this))
				category = GlobalConfig.CreateSubCategory (category, this, eventArgs.PrefixIndex);
			if (category == null)
				return false;

			// Any missing option is reset to a fixed default. These defaults are Cross and
			// Vertical here, whereas the constructor uses BackwardDiagonal and Horizontal.
			CyConfigOption option = category.Options ["FillStyle"];
			if (option != null && option.Value != null)
				this.fillingStyle = (FillStyle) option.Value;
			else
				this.fillingStyle = FillStyle.Empty;

			option = category.Options ["FillColor"];
			if (option != null && option.Value != null)
				this.fillingColorStart = (Color) option.Value;
			else
				this.fillingColorStart = Color.Black;

			option = category.Options ["BackColor"];
			if (option != null && option.Value != null)
				this.fillingColorEnd = (Color) option.Value;
			else
				this.fillingColorEnd = Color.White;

			option = category.Options ["HatchStyle"];
			if (option != null && option.Value != null)
				this.hatchStyle = (HatchStyle) option.Value;
			else
				this.hatchStyle = HatchStyle.Cross;

			// A missing image path option leaves the current path as it is. Transparency and the
			// zoom flag are neither read nor written here.
			option = category.Options ["ImagePath"];
			if (option != null && option.Value != null)
				this.imagePath = (string) option.Value;
			if (!string.IsNullOrEmpty (this.imagePath))
			{
				try
				{
					// The path is marked as stored before the lookup, so it stays set even if the
					// lookup fails. Any cache reference held before is released first.
					storeImagePath = true;
					if (this.cachedImage != null)
					{
						Singleton<ImageCache>.Instance.ReleaseImageRef (this.cachedImage);
						this.cachedImage = null;
					}
					this.cachedImage = Singleton<ImageCache>.Instance.GetImageRef (this.imagePath);
				}
				catch (Exception exc)
				{
					Logging.Log (this, exc);
				}
			}

			option = category.Options ["Transform"];
			if (option != null && option.Value != null)
				this.transform = (Matrix) option.Value;
			else
				this.transform = null;

			option = category.Options ["WrapMode"];
			if (option != null && option.Value != null)
				this.wrapMode = (WrapMode) option.Value;
			else
				this.wrapMode = WrapMode.Tile;

			option = category.Options ["LinearGradientMode"];
			if (option != null && option.Value != null)
				this.gradientMode = (LinearGradientMode) option.Value;
			else
				this.gradientMode = LinearGradientMode.Vertical;

			return true;
		}

		/// <summary>
		/// Writes the default settings to the specified category.
		/// </summary>
		public virtual bool WriteDefaults (CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (GlobalConfig.IsEmbeddedCategory (category, this))
				category = GlobalConfig.CreateSubCategory (category, this, eventArgs.PrefixIndex);
			if (category == null)
				return false;

			CyConfigOption option = category.Options ["FillStyle", true];
			if (option != null)
				option.Value = this.fillingStyle;

			option = category.Options ["FillColor", true];
			if (option != null)
				option.Value = this.fillingColorStart;

			option = category.Options ["BackColor", true];
			if (option != null)
				option.Value = this.fillingColorEnd;

			option = category.Options ["HatchStyle", true];
			if (option != null)
				option.Value = this.hatchStyle;

			option = category.Options ["ImagePath", true];
			if (option != null)
				option.Value = this.imagePath;

			option = category.Options ["Transform", true];
			if (option != null)
				option.Value = this.transform;

			option = category.Options ["WrapMode", true];
			if (option != null)
				option.Value = this.wrapMode;

			option = category.Options ["LinearGradientMode", true];
			if (option != null)
				option.Value = this.gradientMode;

			// The result is whatever persisting the configuration reports, so a write counts as
			// successful only once it has been saved.
			return category.Configuration.PersistChanges ();
		}

		/// <summary>
		/// Erzeugt ein Kopie der Instanz.
		/// </summary>
		/// <returns>Die Referenz auf eine Kopie.</returns>
		public override object Clone ()
		{
			return new FillProperties (this); // Der Kopierkonstruktor übernimmt das Kopieren
		}

		/// <summary>
		/// Gibt die Ressourcen der Instanz frei.
		/// </summary>
		/// <param name="disposing">Gibt an, ob die nicht verwalteten Ressourcen einer Instanz mit freigegeben werden sollen.</param>
		protected override void Dispose (bool disposing)
		{
			try
			{
				if (!this.disposed)
				{
					if (disposing)
					{
						// The cache reference is returned before the image that this instance owns
						// is disposed. The object is marked disposed even on the finalizer path.
						if (this.cachedImage != null)
						{
							Singleton<ImageCache>.Instance.ReleaseImageRef (this.cachedImage);
							this.cachedImage = null;
						}

						DisposeImage ();
					}
				}
				this.disposed = true;
			}
			finally
			{
				base.Dispose (disposing);
			}
		}

		/// <summary>
		/// Fügt der <see cref="SerializationInfo"/> weitere Informationen hinzu.
		/// </summary>
		/// <param name="info">Die Serialisierungsinformationen.</param>
		/// <param name="context">Der Kontext.</param>
		public override void GetObjectData (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			// The version is stamped before the base writes its data, so the reading constructor
			// can gate the "zoomImage" and "transparency" entries on it.
			this.DataVersion = FillProperties.CurrentVersion;

			base.GetObjectData (info, context);

			info.AddValue ("FillStyle", this.fillingStyle);
			info.AddValue ("FillColor", this.fillingColorStart);
			info.AddValue ("BackColor", this.fillingColorEnd);
			info.AddValue ("HatchStyle", this.hatchStyle);
			info.AddValue ("StoreImagePath", this.storeImagePath);
			if (this.storeImagePath)
				info.AddValue ("ImagePath", this.imagePath);
			else
				info.AddValue ("Image", this.image);

			// Cached images referenced by path are also registered once in the serialization
			// context, so a shared image is listed a single time however many fills use it.
			if (this.storeImagePath && this.cachedImage != null)
			{
				SerializationContext ctx = context.Context as SerializationContext;
				if (ctx != null && !ctx.CachedImages.Contains (this.cachedImage))
					ctx.CachedImages.Add(this.cachedImage);
			}

			// A Matrix is written as its element array, which the reading constructor turns back
			// into a Matrix only when it finds six values.
			info.AddValue ("Transform", this.transform != null ? this.transform.Elements : null);
			info.AddValue ("WrapMode", this.wrapMode);
			info.AddValue ("LinearGradientMode", this.gradientMode);
			info.AddValue ("zoomImage", this.fillImage);
			info.AddValue ("transparency", this.transparency);
			info.AddValue ("cHatch", this.cHatch);
		}

		/// <summary>
		/// Wird nach der Deserialisierung des gesammten Objekt-Graphen aufgerufen.
		/// </summary>
		/// <param name="sender">Das Ereignisargument.</param>
		public override void OnDeserialization (object sender)
		{
			base.OnDeserialization (sender);
			// Only texture fills that store a path reload their image, and that happens once the
			// whole graph has been restored; a failed load is logged and leaves the fill without
			// an image.
			if (this.fillingStyle == FillStyle.Texture && this.storeImagePath)
			{
				if (!string.IsNullOrEmpty (this.imagePath))
				{
					try
					{
						// At this point the constructor has set at most the path, so finding an
						// image here is treated as an error and logged.
						if (this.image != null || this.cachedImage != null)
							throw new BaseInvalidOperationException ("There shouldn't be any image data at this point!");
						this.cachedImage = Singleton<ImageCache>.Instance.GetImageRef (this.imagePath);
					}
					catch (Exception exc)
					{
						Logging.Log (this, exc);
					}
				}
			}
		}

		#endregion
		#region Private

		private void CopyProperties (FillProperties dest)
		{
			dest.fillingStyle = this.fillingStyle;
			dest.fillingColorStart = this.fillingColorStart;
			dest.fillingColorEnd = this.fillingColorEnd;
			dest.hatchStyle = this.hatchStyle;
			dest.storeImagePath = this.storeImagePath;
			dest.imagePath = this.imagePath;

			// A cached image is shared by taking a new cache reference, while a plain image is
			// cloned, so each copy releases or disposes only what it holds itself.
			if (this.cachedImage != null)
			{
				if (dest.cachedImage != null)
					Singleton<ImageCache>.Instance.ReleaseImageRef (dest.cachedImage);

				dest.cachedImage = Singleton<ImageCache>.Instance.CopyImageRef (this.cachedImage);
			}
			else
			{
				// The destination's own image is disposed unless it is the very instance being
				// copied. The copy is then always a fresh clone, never a shared reference.
				if (dest.cachedImage != null)
				{
					Singleton<ImageCache>.Instance.ReleaseImageRef (dest.cachedImage);
					dest.cachedImage = null;
				}
				if (this.image == null || !ReferenceEquals (dest.image, this.image))
					dest.DisposeImage ();
				if (this.image != null)
					dest.image = (Image) this.image.Clone ();
			}

			// The matrix is cloned so that changing one transform never affects the copy.
			if (this.Transform == null)
				dest.transform = null;
			else
				dest.transform = this.transform.Clone ();
			dest.wrapMode = this.wrapMode;
			dest.gradientMode = this.gradientMode;
			dest.fillImage = this.fillImage;
			dest.transparency = this.transparency;
			dest.rotation = this.rotation;
			dest.symbolAsHatchure = this.symbolAsHatchure;
			if (this.cHatch == null)
				dest.cHatch = null;
			else if (dest.cHatch == null)
				dest.cHatch = new CustomHatch (this.cHatch);
			else
				dest.cHatch.CopyValuesFrom (this.cHatch);
		}

		#endregion
		#region Variables

		/// <summary>
		/// <b>FillProperties.Empty</b> ist ein leeres Feld, das auf eine leere <see cref="FillProperties"/> verweist.
		/// </summary>
		public readonly static FillProperties Empty = new FillProperties ();

		/// <summary>
		/// Die aktuelle Versionsnummer dieser Klasse.
		/// </summary>
		private const int CurrentVersion = 31;

		private bool disposed;
		private FillStyle fillingStyle;
		private Color fillingColorStart;
		private Color fillingColorEnd;
		private HatchStyle hatchStyle;
		private bool storeImagePath;
		private string imagePath;
		private Image image;
		private ICachedImage cachedImage;
		private Matrix transform;
		private double rotation;
		private bool symbolAsHatchure;
		private WrapMode wrapMode;
		private LinearGradientMode gradientMode;
		private bool fillImage;
		private double transparency;
		private CustomHatch cHatch;

		private const double TransparencyThreshold = 0.9;

		#endregion
	}
}
