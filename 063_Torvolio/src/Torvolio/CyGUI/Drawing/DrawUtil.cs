using System;
using System.Drawing;
using Torvolio.CyMath;

namespace Torvolio.CyGUI.Drawing
{
	/// <summary>
	/// This static class contains several static functions and properties useful for coding graphics.
	/// </summary>
	public sealed class DrawUtil
	{
		/// <summary>
		/// The lowest z-order priority is 0 (see Draw()).
		/// </summary>
		public const int MinDrawingPriority = 0;
		/// <summary>
		/// The highest z-order priority is 20 (see Draw()).
		/// </summary>
		public const int MaxDrawingPriority = 20;
		/// <summary>
		/// The initial z-order priority is 10 (see Draw()).
		/// </summary>
		public const int InitialDrawingPriority = 10;
		/// <summary>
		/// This highlight color is used to indicate selected items.
		/// </summary>
		public static readonly Color HighlightColor = Color.Green;

		// Document global text variables.
		static readonly TextVariableList globalTextVariables = new TextVariableList();
		/// <summary>
		/// Contains global text varibles available to all parts of this document (application).
		/// </summary>
		public static TextVariableList GlobalTextVariables
		{
			get{ return globalTextVariables; }
		}

		// The DIN line styles of the pen styles, which the 2D views clone.
		static readonly DINLineStyleTable lineStyleTable = CreateLineStyleTable();
		/// <summary>
		/// The DIN line styles of the pen styles (lines of style DinLineStyle).
		/// </summary>
		public static DINLineStyleTable LineStyleTable
		{
			get{ return lineStyleTable; }
		}

		static readonly GDIDeviationLineStyleList gdiDeviationLineStyleList = new GDIDeviationLineStyleList();
		/// <summary>
		/// The deviation line styles of the pen styles (lines of style Deviation); clone an entry
		/// before scaling it.
		/// </summary>
		public static GDIDeviationLineStyleList GdiDeviationLineStyleList
		{
			get{ return gdiDeviationLineStyleList; }
		}

		static readonly CustomHatches.UsedCustomHatches usedCustomHatches = new CustomHatches.UsedCustomHatches();
		/// <summary>
		/// The custom hatches in use in the application.
		/// </summary>
		public static CustomHatches.UsedCustomHatches UsedCustomHatches
		{
			get{ return usedCustomHatches; }
		}

		private static DINLineStyleTable CreateLineStyleTable()
		{
			DINLineStyleTable table = new DINLineStyleTable();
			table.CreatePens();
			return table;
		}

		#region Constructor

		private DrawUtil()
		{}

		#endregion
		#region PaleColorFrom

		/// <summary>
		/// Computes pale variant of intense color. The returned pale color still maintains its predominant RGB component, but the intensity of the other components is diminished improving legibililty of black foreground text.
		/// </summary>
		public static Color PaleColorFrom( Color intenseColor )
		{
			// Lightens each colour channel by two thirds of its distance to 255. Example: red 30
			// becomes 30 + (225*2)/3 = 180. Alpha is kept.
			int intenseArgb = intenseColor.ToArgb();
			byte blue = (byte)intenseArgb;
			byte green = (byte)( intenseArgb >> 8 );
			byte red = (byte)( intenseArgb >> 16 );
			byte alpha = (byte)( intenseArgb >> 24 );

			blue = (byte)( blue + ( ( 255 - blue ) * 2 ) / 3 );
			green = (byte)( green + ( ( 255 - green ) * 2 ) / 3 );
			red = (byte)( red + ( ( 255 - red ) * 2 ) / 3 );

			// The channels are rebuilt as an int; an alpha of 128 or more shifts past bit 31 and
			// gives a negative value, which FromArgb still reads as the same ARGB bits.
			return Color.FromArgb( blue | ( green << 8 ) | ( red << 16 ) | ( alpha << 24 ) );
		}

		#endregion
		#region ComputeAktivViewScaleValue

		/// <summary>
		/// The screen resolution the zoom-scaled widths are given for.
		/// </summary>
		private const double ScreenDpi = 96.0;

		/// <summary>
		/// The width (in millimetres, as line widths are kept) that shows a line of the given
		/// plotted width at its true size in the active view: on paper at 1:viewScale the width
		/// stands for width * viewScale / 1000 world units, which the view shows at
		/// worldCoordScaleFactor pixels a unit; the pixels are given back as millimetres at 96
		/// dpi. For example 0.5 mm at 1:50 is 0.025 world units; at 400 pixels a unit that is 10
		/// pixels, or 2.646 mm.
		/// </summary>
		public static float ComputeAktivViewScaleValue( double viewScale, double worldCoordScaleFactor, float width )
		{
			double worldWidth = width * viewScale / 1000.0;
			double pixels = worldWidth * worldCoordScaleFactor;
			return (float)( pixels * 25.4 / ScreenDpi );
		}

		#endregion
		#region ComputeBounds

		/// <summary>
		/// An empty array returns a rectangle at Int32.MaxValue whose width and height overflow to
		/// a small negative number. Width and height are the max-min difference, not counting the
		/// last pixel.
		/// </summary>
		public static Rectangle ComputeBounds( System.Drawing.Point[] points )
		{
			int minX = Int32.MaxValue;
			int minY = Int32.MaxValue;
			int maxX = Int32.MinValue;
			int maxY = Int32.MinValue;

			foreach( System.Drawing.Point point in points )
			{
				if( point.X < minX )
					minX = point.X;
				if( point.X > maxX )
					maxX = point.X;
				if( point.Y < minY )
					minY = point.Y;
				if( point.Y > maxY )
					maxY = point.Y;
			}

			return new System.Drawing.Rectangle( minX, minY, maxX - minX, maxY - minY );
		}

		#endregion
		#region ApplyDrawingProps

		public const ApplyDrawingPropsFlags ApplyAllLineProps
			= ApplyDrawingPropsFlags.ApplyLineColor
			| ApplyDrawingPropsFlags.ApplyLineWidth
			| ApplyDrawingPropsFlags.ApplyLinePenStyle
			| ApplyDrawingPropsFlags.ApplyLineOther;

		public const ApplyDrawingPropsFlags ApplyAllFillProps
			= ApplyDrawingPropsFlags.ApplyFillColor
			| ApplyDrawingPropsFlags.ApplyFillBackColor
			| ApplyDrawingPropsFlags.ApplyFillStyle
			| ApplyDrawingPropsFlags.ApplyFillOther;

		public const ApplyDrawingPropsFlags ApplyAllProps
			= ApplyDrawingPropsFlags.ApplyLineColor
			| ApplyDrawingPropsFlags.ApplyLineWidth
			| ApplyDrawingPropsFlags.ApplyLinePenStyle
			| ApplyDrawingPropsFlags.ApplyLineOther
			| ApplyDrawingPropsFlags.ApplyFillColor
			| ApplyDrawingPropsFlags.ApplyFillBackColor
			| ApplyDrawingPropsFlags.ApplyFillStyle
			| ApplyDrawingPropsFlags.ApplyFillOther;

		public static void ApplyDrawingProps(
			ApplyDrawingPropsFlags flags,
			LineProperties srcLineProps,
			FillProperties srcFillProps,
			LineProperties dstLineProps,
			FillProperties dstFillProps )
		{
			#region Apply src to dst line props.

			// Skips when either side is null or both are the same object, so an object is never
			// copied onto itself.
			if( srcLineProps != null && dstLineProps != null && srcLineProps != dstLineProps )
			{
				if( ( flags & ApplyDrawingPropsFlags.ApplyLineColor ) == ApplyDrawingPropsFlags.ApplyLineColor )
				{
					dstLineProps.LineColor = srcLineProps.LineColor;
				}

				if( ( flags
					& ApplyDrawingPropsFlags.ApplyLineWidth ) == ApplyDrawingPropsFlags.ApplyLineWidth )
				{
					dstLineProps.Width = srcLineProps.Width;
				}

				if( ( flags
					& ApplyDrawingPropsFlags.ApplyLinePenStyle ) == ApplyDrawingPropsFlags.ApplyLinePenStyle )
				{
					dstLineProps.PenStyle = srcLineProps.PenStyle;
				}

				if( ( flags & ApplyDrawingPropsFlags.ApplyLineOther ) == ApplyDrawingPropsFlags.ApplyLineOther )
				{
					dstLineProps.LineStyle = srcLineProps.LineStyle;

					// The destination's fill is disposed or reused so its fill object can be
					// shared by nothing else: it is cloned when missing and copied in place when
					// present.
					if( srcLineProps.FillProperties == null )
					{
						if( dstLineProps.FillProperties != null )
						{
							dstLineProps.FillProperties.Dispose();
							dstLineProps.FillProperties = null;
						}
					}
					else
					{
						if( dstLineProps.FillProperties == null )
						{
							dstLineProps.FillProperties = (FillProperties) srcLineProps.FillProperties.Clone();
						}
						else
						{
							dstLineProps.FillProperties.CopyValuesFrom( srcLineProps.FillProperties );
						}
					}
				}
			}

			#endregion
			#region Apply src to dst fill props.

			if( srcFillProps != null && dstFillProps != null && srcFillProps != dstFillProps )
			{
				if( ( flags & ApplyDrawingPropsFlags.ApplyFillColor ) == ApplyDrawingPropsFlags.ApplyFillColor )
				{
					dstFillProps.FillColor = srcFillProps.FillColor;
				}

				if( ( flags & ApplyDrawingPropsFlags.ApplyFillBackColor ) == ApplyDrawingPropsFlags.ApplyFillBackColor )
				{
					dstFillProps.BackColor = srcFillProps.BackColor;
				}

				if( ( flags & ApplyDrawingPropsFlags.ApplyFillStyle ) == ApplyDrawingPropsFlags.ApplyFillStyle )
				{
					dstFillProps.FillStyle = srcFillProps.FillStyle;
				}

				if( ( flags & ApplyDrawingPropsFlags.ApplyFillOther ) == ApplyDrawingPropsFlags.ApplyFillOther )
				{
					dstFillProps.HatchStyle = srcFillProps.HatchStyle;

					dstFillProps.StoreImagePath = srcFillProps.StoreImagePath;
					dstFillProps.ImagePath = srcFillProps.ImagePath;
					// The old destination image is released unless it is already the very same
					// object as the source image; a clone replaces it either way.
					if( srcFillProps.Image == null || srcFillProps.Image != null && dstFillProps.Image !=srcFillProps.Image )
					{
						dstFillProps.DisposeImage();
					}
					if( srcFillProps.Image != null )
					{
						dstFillProps.Image = (Image) srcFillProps.Image.Clone();
					}
					if( srcFillProps.Transform == null )
					{
						dstFillProps.Transform = null;
					}
					else
					{
						// The transform is cloned so both sides do not share one matrix.
						dstFillProps.Transform = srcFillProps.Transform.Clone();
					}

					dstFillProps.WrapMode = srcFillProps.WrapMode;
					dstFillProps.LinearGradientMode = srcFillProps.LinearGradientMode;
				}
			}

			#endregion
		}

		#endregion
    }
}
