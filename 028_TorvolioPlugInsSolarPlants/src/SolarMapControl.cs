/*
 * Shows a map image for the current locale stretched over the control, lets the user pan by
 * left-dragging and zoom with the wheel, and turns the screen color under the cursor into a yield
 * range through a color table read from configuration. Setting Locale loads the image, fills that
 * table and fits the view. Later zoom changes recompute viewRect, the part of the image that
 * OnPaint scales onto the whole client area. Hovering shows a tool hint or the yield under the
 * cursor. Double-clicking a colored spot raises SolarYieldPicked, and double-clicking anywhere
 * else resets the zoom.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Collections.Generic;
using System.ComponentModel;
using Torvolio.PlugIns.SolarPlants.Resources;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Win32;

namespace Torvolio.PlugIns.SolarPlants
{
	internal class SolarMapControl : Control
	{
		public SolarMapControl()
		{
			// turn on double buffering
			SetStyle( ControlStyles.UserPaint | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true );
			toolTip = new ToolTip();
			toolTip.InitialDelay = 0;
			toolTip.ShowAlways = true;
			viewRect = ClientRectangle;
			imageSelect = Images.imgSelect;
			imagePan = Images.imgPan;
			imageZoom = Images.imgZoom;
			// Tool icons are stacked down the left edge with 4-pixel gaps: with 24-pixel icons,
			// select sits at y 4, pan at y 32 and zoom at y 60.
			Int32 p = 4;
			if ( imageSelect != null )
			{
				selectRect = new Rectangle( 4, p, imageSelect.Width, imageSelect.Height );
				p += imageSelect.Height + 4;
			}
			if ( imagePan != null )
			{
				panRect = new Rectangle( 4, p, imagePan.Width, imagePan.Height );
				p += imagePan.Height + 4;
			}
			if ( imageZoom != null )
			{
				zoomRect = new Rectangle( 4, p, imageZoom.Width, imageZoom.Height );
			}
			DoubleClick += OnMapDoubleClick;
			MouseDown += OnMapMouseDown;
			MouseMove += OnMapMouseMove;
			MouseUp += OnMapMouseUp;
			MouseWheel += OnMapMouseWheel;
			Resize += OnMapResize;
		}

		[Description( "Occurs when the user double-clicks at a valid position on the map." )]
		public event SolarYieldHandler SolarYieldPicked;
		private String locale = "DE";
		private Image mapImage = null;
		/// <summary>
		/// Source rectangle in image pixels; it may start at negative offsets or reach past the
		/// image, which shows the map centered with a margin.
		/// </summary>
		private Rectangle viewRect;
		private readonly ToolTip toolTip;
		private String toolTipText = null;
		private Point lastMouseLocation = new Point( -1, -1 );
		private readonly Image imageSelect;
		private readonly Image imagePan;
		private readonly Image imageZoom;
		private readonly Rectangle selectRect;
		private readonly Rectangle panRect;
		private readonly Rectangle zoomRect;
		private Boolean panning = false;
		private Point panOrigin;
		/// <summary>
		/// Side of the square view as a multiple of the map height, so a larger value shows more of
		/// the map; kept between 0.1 and maxZoom.
		/// </summary>
		private Single zoom = 1.0f;
		private Single maxZoom = 3.0f;
		private Single aspectRatio = 1.0f;
		private readonly Dictionary<Color, SolarYield> yieldColors = new Dictionary<Color, SolarYield>();
		private Boolean disposed = false;
		private const Int32 ToolMargin = 4;
		private const Single ZoomStep = 0.1f;
		private const Single MinZoom = 0.1f;

		protected override void OnPaint(PaintEventArgs e)
		{
			if (mapImage != null)
			{
				e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
				e.Graphics.SmoothingMode = SmoothingMode.HighQuality;
				// draw map
				e.Graphics.DrawImage( mapImage, ClientRectangle, viewRect, GraphicsUnit.Pixel );
				// draw tools
				e.Graphics.DrawImage( imageSelect, selectRect );
				e.Graphics.DrawImage( imagePan, panRect );
				e.Graphics.DrawImage( imageZoom, zoomRect );
				// draw border
				ControlPaint.DrawBorder(e.Graphics, ClientRectangle, Color.Black, ButtonBorderStyle.Solid);
			}
			base.OnPaint( e );
		}

		protected override void Dispose(Boolean disposing)
		{
			try
			{
				// not yet disposed?
				if ( !disposed )
				{
					// Images and the tooltip are released only when disposing is true, handlers
					// are detached in both cases, the flag stops a second pass, and base disposal
					// always runs.
					if ( disposing )
					{
						// detach managed resources
						imageSelect?.Dispose();
						imagePan?.Dispose();
						imageZoom?.Dispose();
						mapImage?.Dispose();
						toolTip?.Dispose();
					}
					// others
					DoubleClick -= OnMapDoubleClick;
					MouseDown -= OnMapMouseDown;
					MouseMove -= OnMapMouseMove;
					MouseUp -= OnMapMouseUp;
					MouseWheel -= OnMapMouseWheel;
					Resize -= OnMapResize;
				}
				disposed = true;
			}
			finally
			{
				base.Dispose( disposing );
			}
		}

		public void ClosingControl()
		{
			if (toolTip.Active)
			{
				toolTip.Hide( this );
			}
		}

		public String Locale
		{
			get
			{
				return locale;
			}
			set
			{
				// Reloads when the locale changes or no map is loaded yet, so setting the same
				// locale again retries a failed load; ReadMapValues needs the new locale and
				// FitMap the new image.
				if ( !locale.Equals( value ) || mapImage == null )
				{
					locale = value;
					if (mapImage != null)
					{
						mapImage.Dispose();
					}
					mapImage = SolarResources.ReadMap(locale);
					ReadMapValues();
					FitMap();
				}
			}
		}

		private void OnMapDoubleClick(Object a, EventArgs b)
		{
			SolarYield result = GetSolarYield(lastMouseLocation.X, lastMouseLocation.Y);
			// With no matching color the midpoint is near zero, and the view returns to maxZoom,
			// the fitted whole map, instead of raising the event.
			if (Util.NearZero(result.Mid()))
			{
				zoom = maxZoom;
				OnMapResize( this, EventArgs.Empty );
				return;
			}
			OnSolarYieldPicked( new SolarYieldEventArgs( result ) );
		}

		private void OnMapMouseDown(Object a, MouseEventArgs b)
		{
			if ( b.Button == MouseButtons.Left )
			{
				panning = true;
				// The anchor is mouse position plus view offset, so later panOrigin minus the
				// mouse gives the old offset minus the drag distance, one image pixel per client
				// pixel.
				panOrigin = new Point( b.Location.X + viewRect.Location.X, b.Location.Y + viewRect.Location.Y );
				Cursor = Cursors.SizeAll;
			}
		}

		private void OnMapMouseMove( Object a, MouseEventArgs b )
		{
			if ( mapImage is Bitmap == false )
			{
				return;
			}
			if ( panning )
			{
				if ( toolTip.Active )
				{
					toolTip.Hide( this );
				}
				// An axis pans only while the image is at least as large as the view along it;
				// otherwise its offset stays.
				Int32 x = mapImage.Width >= viewRect.Width ? panOrigin.X - b.Location.X : viewRect.Location.X;
				Int32 y = mapImage.Height >= viewRect.Height ? panOrigin.Y - b.Location.Y : viewRect.Location.Y;
				if ( x == viewRect.Location.X && y == viewRect.Location.Y )
				{
					return;
				}
				viewRect.Location = new Point( x, y );
				// Clamp into the image: an 800-pixel-wide image with a 600-pixel view keeps X
				// between 0 and 200, and a view wider than the image is centered at a negative
				// offset.
				if ( viewRect.Location.X < 0 )
				{
					viewRect.Location = new Point( 0, viewRect.Location.Y );
				}
				if ( viewRect.Location.Y < 0 )
				{
					viewRect.Location = new Point( viewRect.Location.X, 0 );
				}
				if ( viewRect.Location.X > mapImage.Width - viewRect.Width )
				{
					if ( mapImage.Width < viewRect.Width )
					{
						viewRect.Location = new Point( ( mapImage.Width - viewRect.Width ) / 2, viewRect.Location.Y );
					}
					else
					{
						viewRect.Location = new Point( mapImage.Width - viewRect.Width, viewRect.Location.Y );
					}
				}
				if ( viewRect.Location.Y > mapImage.Height - viewRect.Height )
				{
					if ( mapImage.Height < viewRect.Height )
					{
						viewRect.Location = new Point( viewRect.Location.X, ( mapImage.Height - viewRect.Height ) / 2 );
					}
					else
					{
						viewRect.Location = new Point( viewRect.Location.X, mapImage.Height - viewRect.Height );
					}
				}
				Refresh();
			}
			else
			{
				if ( b.Location == lastMouseLocation )
				{
					return;
				}
				lastMouseLocation = b.Location;
				String text = null;
				if ( selectRect.Contains( b.Location ) )
				{
					text = Strings.msgTipSelect;
				}
				else if ( panRect.Contains( b.Location ) )
				{
					text = Strings.msgTipPan;
				}
				else if ( zoomRect.Contains( b.Location ) )
				{
					text = Strings.msgTipZoom;
				}
				else
				{
					SolarYield result = GetSolarYield( b.X, b.Y );
					if ( !Util.NearZero( result.Mid() ) )
					{
						text = result.ToolTipText();
					}
				}
				// The tooltip changes only when its text appears, disappears or differs, so it is
				// not shown again on every move within one color area.
				if ( String.IsNullOrEmpty( toolTipText ) && String.IsNullOrEmpty( text ) )
				{
					return;
				}
				if ( !String.IsNullOrEmpty( toolTipText ) && !String.IsNullOrEmpty( text ) && toolTipText.Equals( text ) )
				{
					return;
				}
				toolTipText = text;
				if ( String.IsNullOrEmpty( text ) )
				{
					toolTip.Hide( this );
				}
				else
				{
					toolTip.Show( text, this, b.X + 16, b.Y + 4 );
				}
			}
		}

		private void OnMapMouseUp(Object a, MouseEventArgs b)
		{
			panning = false;
			Cursor = Cursors.Default;
		}

		private void OnMapMouseWheel(Object a, MouseEventArgs b)
		{
			if ( b.Delta == 0 )
			{
				return;
			}
			// A negative delta enlarges the view and so zooms out, and a positive one zooms in, in
			// steps of 0.1.
			if ( b.Delta < 0 )
			{
				zoom = Util.Min( zoom + 0.1f, maxZoom );
			}
			if ( b.Delta > 0 )
			{
				zoom = Util.Max( zoom - 0.1f, 0.1f );
			}
			OnMapResize( null, EventArgs.Empty );
		}

		private void OnMapResize(Object a, EventArgs b)
		{
			if ( mapImage == null )
			{
				return;
			}
			// Width reduces to zoom times the map height, so the view is square and centered; a
			// 1000x500 map at zoom 2 gives a 1000x1000 view at (0, -250). The control size is not
			// used.
			Single width = zoom * mapImage.Width / aspectRatio;
			Single height = zoom * mapImage.Height;
			viewRect = new Rectangle( (Int32) ( 0.5f * ( mapImage.Width - width ) ), (Int32) ( 0.5f * ( mapImage.Height - height ) ), (Int32) width, (Int32) height );
			Refresh();
		}

		private void FitMap()
		{
			if (mapImage == null)
			{
				return;
			}
			aspectRatio = (Single) mapImage.Width / (Single) mapImage.Height;
			// The largest zoom just covers the longer side: the aspect ratio for wide maps and 1
			// otherwise.
			maxZoom = aspectRatio > 1.0f ? aspectRatio : 1.0f;
			zoom = maxZoom;
			OnMapResize(this, EventArgs.Empty);
		}

		private SolarYield GetSolarYield( Int32 a, Int32 b )
		{
			// The color is read from the screen at client coordinates, so the scaled drawing needs
			// no inverse mapping.
			Color pixel = GetPixelColor( a, b );
			if ( pixel == Color.Empty )
			{
				return SolarYield.Empty;
			}
			foreach ( var i in yieldColors )
			{
				if ( ColorsMatch( pixel, i.Key ) )
				{
					return i.Value;
				}
			}
			return SolarYield.Empty;
		}

		private Color GetPixelColor( Int32 a, Int32 b )
		{
			Color result = Color.Empty;
			try
			{
				IntPtr handle = Handle;
				IntPtr dc = User32Api.GetDC( handle );
				result = ColorTranslator.FromWin32( Gdi32Api.GetPixel( dc, a, b ) );
				User32Api.ReleaseDC( handle, dc );
			}
			catch ( Exception ex )
			{
				Logging.Log( this, ex );
			}
			return result;
		}

		private void OnSolarYieldPicked( SolarYieldEventArgs a )
		{
			SolarYieldPicked?.Invoke( this, a );
		}

		private static Boolean ColorsMatch( Color a, Color b )
		{
			return ComponentsMatch( a.R, b.R ) && ComponentsMatch( a.G, b.G ) && ComponentsMatch( a.B, b.B );
		}

		private static Boolean ComponentsMatch( Int32 a, Int32 b )
		{
			// Red, green and blue each match when they differ by at most 11: 200 against 211
			// matches, but 212 does not. The first matching entry wins.
			return Util.Abs( a - b ) < 12;
		}

		private void ReadMapValues()
		{
			try
			{
				// Without configuration this returns before clearing, so the previous table stays.
				if (GlobalConfig.SolarConfig == null)
				{
					return;
				}
				yieldColors.Clear();
				// get category of locale
				CyConfigCategory categoryLocale = GlobalConfig.SolarConfig.Categories[locale];
				if (categoryLocale == null)
				{
					Logging.Log( null, String.Format( "No category found in 'solarConfig' for locale '{0}'", locale ) );
					return;
				}
				// get map values
				CyConfigCategory categoryMapValues = categoryLocale.Categories["MapValues"];
				if (categoryMapValues == null || categoryMapValues.Categories.Count == 0)
				{
					Logging.Log(null, String.Format("No map values found in 'solarConfig' for locale '{0}'", locale));
					return;
				}
				// read map categories
				foreach (CyConfigCategory i in categoryMapValues.Categories)
				{
					// Each child of MapValues gives one entry, defaulting to an empty color and 0.
					// A repeated color makes Add throw, which is logged and leaves later entries
					// unread.
					Color c = i.GetValue<Color>( "Color", Color.Empty );
					Double ss = i.GetValue<Double>( "Min", 0.0 );
					Double se = i.GetValue<Double>( "Max", 0.0 );
					yieldColors.Add( c, new SolarYield( (Single) ss, (Single) se ) );
				}
			}
			catch ( Exception ex )
			{
				Logging.Log( null, ex );
			}
		}

		public delegate void SolarYieldHandler( Object sender, SolarYieldEventArgs eventArgs );
	}
}
