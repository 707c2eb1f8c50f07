/*
 * Maps object coordinates to device pixels with a separate scale and offset per axis: x and y in
 * pixels are the object coordinate times the scale, plus the offset. The y scale is kept negative,
 * so object y grows upward while pixel y grows downward. Construct fits an object-space rectangle
 * into a view, ZoomFactor zooms about the view centre, and the pan methods shift the offsets.
 * DCtoViewManC inverts ViewManCtoDC up to integer rounding.
 */
using System;
using Torvolio.CyMath;

namespace Torvolio.CyGUI.Sketches
{
	public class SketchTransformation
	{
		#region Declarations

		// scaling parameter
		double scaleX;
		/// <summary>
		/// Starts negative and keeps its sign through Construct and through zooming by positive
		/// factors.
		/// </summary>
		double scaleY;
		// offset parameter
		double offsetX;
		double offsetY;

		#endregion

		#region Constructor

		public SketchTransformation()
		{
			scaleX = 1.0;
			scaleY = -1.0;
			offsetX = 0.0;
			offsetY = 0.0;
		}

		#endregion
		#region AdvancedConstructor

		public SketchTransformation(
			System.Drawing.Rectangle viewRect,
			Vector2 ocMin,
			Vector2 ocMax,
			bool distorted)
		{
			scaleX = 1.0;
			scaleY = -1.0;
			offsetX = 0.0;
			offsetY = 0.0;
			Construct(
				viewRect,
				ocMin,
				ocMax,
				distorted );
		}

		#endregion

		#region AdvancedConstructor

		public SketchTransformation( SketchTransformation copy )
		{
			this.scaleX = copy.scaleX;
			this.scaleY = copy.scaleY;
			this.offsetX = copy.offsetX;
			this.offsetY = copy.offsetY;
		}

		#endregion

		#region Construct

		/// <summary>
		/// Uses one scale for both axes: the smaller of width/xExtent and height/yExtent. The
		/// offsets then put the rectangle's centre at the view centre. For example, in a 200x100
		/// view with a rectangle from (0,0) to (10,10), the scale is 10, offsetX is 50 and offsetY
		/// is 100; (0,0) maps to pixel (50,100) and (10,10) maps to pixel (150,0).
		/// </summary>
		public void Construct(
			System.Drawing.Rectangle viewRect,
			Vector2 ocMin,
			Vector2 ocMax,
			bool distorted )
		{
			double width = (double)viewRect.Width;
			double height = (double)viewRect.Height;

			double xExtent = Math.Abs( ocMax.x - ocMin.x );
			double yExtent = Math.Abs( ocMax.y - ocMin.y );
			double scale = width / xExtent;
			if( scale * yExtent > height )
			{
				scale = height / yExtent;
			}

			double ocCenterX = ocMin.x + 0.5 * ( ocMax.x - ocMin.x );
			double ocCenterY = ocMin.y + 0.5 * ( ocMax.y - ocMin.y );
			double dcCenterX = viewRect.Width / 2.0;
			double dcCenterY = viewRect.Height / 2.0;

			this.scaleX = scale;
			this.scaleY = -scale;
			this.offsetX = -ocCenterX * scale + dcCenterX;
			this.offsetY = +ocCenterY * scale + dcCenterY;
		}

		#endregion

		#region ZoomFactor

		public void ZoomFactor(
			double zoomFactor,
			System.Drawing.Rectangle viewRect )
		{
			// Finds the object point under the view centre before scaling; the new offsets put
			// that same point back at the centre.
			Vector2 refViewAreaOM = DCtoViewManC(
				new Vector2(
				viewRect.Width / 2.0,
				viewRect.Height / 2.0 ) );

			scaleX *= zoomFactor;
			scaleY *= zoomFactor;

			offsetX = -refViewAreaOM.x * scaleX + viewRect.Width / 2.0;
			offsetY = refViewAreaOM.y * -scaleY + viewRect.Height / 2.0;
		}

		#endregion

		#region SetZoomFactor

		/// <summary>
		/// Equivalent to setting each new offset to (old offset minus offset) times scaleFactor,
		/// while both scales are multiplied by scaleFactor.
		/// </summary>
		public void SetZoomFactor(
			Vector2 offset,
			double scaleFactor )
		{
			scaleX *= scaleFactor;
			scaleY *= scaleFactor;
			offsetX *= scaleFactor;
			offsetY *= scaleFactor;

			offsetX -= offset.x * scaleFactor;
			offsetY -= offset.y * scaleFactor;
		}

		#endregion

		#region PanStepX

		/// <summary>
		/// A positive step moves the drawn content left by that many pixels.
		/// </summary>
		public void PanStepX( int panStep )
		{
			this.offsetX -= panStep;
		}

		#endregion

		#region PanStepY

		public void PanStepY( int panStep )
		{
			this.offsetY -= panStep;
		}

		#endregion

		#region DCtoViewManC

		/// <summary>
		/// Solves the forward map for the object point: x = (pixelX − offsetX) / scaleX, and
		/// likewise for y.
		/// </summary>
		public Vector2 DCtoViewManC( System.Drawing.Point pixPoint )
		{
			double locScaleX = 1.0 / scaleX;
			double locScaleY = 1.0 / scaleY;
			double xOC = locScaleX * pixPoint.X + -locScaleX * offsetX;
			double yOC = locScaleY * pixPoint.Y + -locScaleY * offsetY;
			return new Vector2( xOC, yOC );
		}

		public Vector2 DCtoViewManC( Vector2 pixPoint )
		{
			double locScaleX = 1.0 / scaleX;
			double locScaleY = 1.0 / scaleY;
			return new Vector2(
				locScaleX * pixPoint.x + -locScaleX * offsetX,
				locScaleY * pixPoint.y + -locScaleY * offsetY );
		}

		#endregion

		#region ViewManCtoDC

		public System.Drawing.Point ViewManCtoDC( Vector2 ocPoint )
		{
			double xDC = ocPoint.x * scaleX + offsetX;
			double yDC = ocPoint.y * scaleY + offsetY;

			return new System.Drawing.Point(
				Util.RoundToInt( xDC ),
				Util.RoundToInt( yDC ) );
		}

		#endregion

		#region CopyValues

		public void CopyValues( SketchTransformation destination )
		{
			destination.scaleX = scaleX;
			destination.scaleY = scaleY;

			destination.offsetX = offsetX;
			destination.offsetY = offsetY;
		}

		#endregion

		#region ScaleX

		public double ScaleX
		{
			get{return scaleX;}
		}

		#endregion

		#region ScaleY

		public double ScaleY
		{
			get{return scaleY;}
		}

		#endregion

		#region OffsetX

		/// <summary>
		/// The getter rounds the offset, and the setter only accepts whole pixels, so writing the
		/// read value back drops any fractional offset.
		/// </summary>
		public int OffsetX
		{
			get
			{
				return Util.RoundToInt( offsetX );
			}
			set
			{
				offsetX = value;
			}
		}

		#endregion

		#region OffsetY

		public int OffsetY
		{
			get
			{
				return Util.RoundToInt( offsetY );
			}
			set
			{
				offsetY = value;
			}
		}

		#endregion
	}
}
