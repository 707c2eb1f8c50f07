using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyGUI.Sketches
{
	/// <summary>
	/// Circular magnifier shape stored in device pixels; x and y are the top-left of its bounding
	/// square.
	/// </summary>
	public class SketchZoom : SketchPrimitive
	{
		private readonly int x;
		private readonly int y;
		private readonly int radius;

		private bool disposed = false;
		// The filling properties of this sketch primitive.
		private readonly FillProperties filling =
			new FillProperties( FillStyle.Hatch, Color.Black, HatchStyle.Percent30 );

		#region Constructor

		public SketchZoom(
			ISketchDynamic parentSketch,
			double xPos, double yPos, double radius )
			: base( parentSketch )
		{
			// Half the given size is subtracted, so for the ellipse drawn with width and height
			// "radius" the position becomes the centre.
			xPos -= ( 0.5 * radius );
			yPos -= ( 0.5 * radius );

			this.x = (int)Util.Round(xPos *
				parentSketch.BaseSketch.Transformation.ScaleX, 0);
			// Negating ScaleY keeps the screen y positive; no offset is applied, so only scale is
			// mapped.
			this.y = (int)Util.Round(yPos *
				-parentSketch.BaseSketch.Transformation.ScaleY, 0);

			this.radius = Util.RoundToInt(radius *
				parentSketch.BaseSketch.Transformation.ScaleX);
		}

		public SketchZoom(
			ISketchDynamic parentSketch,
			int xPos, int yPos, int radius)
			: base(parentSketch)
		{
			// This overload subtracts the whole radius, unlike the double overload, which
			// subtracts half.
			x = xPos - radius;
			y = yPos - radius;
			this.radius = radius;
		}

		#endregion

		#region Clone

		/// <summary>
		/// See <see cref="SketchPrimitive.Clone"/>.
		/// </summary>
		public override object Clone()
		{
			// The int constructor subtracts radius from x and y, so it is added back here to
			// keep the clone at the original's position.
			SketchZoom clone =
				new SketchZoom(
					this.parent,
					this.x + this.radius,
                    this.y + this.radius,
					this.radius
				);
			CopyValues( clone );

			return clone;
		}

		#endregion

		#region Dispose

		/// <summary>
		/// See <see cref="System.IDisposable"/>.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			try
			{
				if(!disposed)
				{
					if(disposing)
					{
						if(filling != null)
						{
							filling.Dispose();
						}
					}
				}
				disposed = true;
			}
			finally
			{
				base.Dispose(disposing); // Call Dispose of base class.
			}
		}

		#endregion

		#region Draw

		/// <summary>
		/// See <see cref="SketchPrimitive.Draw"/>.
		/// </summary>
		public override void Draw(Graphics g, SketchTransformation trans)
		{
			Pen p = new Pen( lineProps.LineColor );
			lineProps.SetPenStyle( p );
			Brush b = filling.CreateBrush();

			// Draw the primitive.
			g.DrawEllipse( p, x, y, radius, radius );
			// The hatch is filled after the outline and so covers its inner half.
			g.FillEllipse( b, x, y, radius, radius);

			p.Dispose();
			if( b != null )
				b.Dispose();
		}

		#endregion

		#region CopyValues

		/// <summary>
		/// See <see cref="SketchPrimitive.CopyValues"/>.
		/// </summary>
		protected override void CopyValues( SketchPrimitive clone )
		{
			base.CopyValues( clone );

			SketchZoom clonePoly = clone as SketchZoom;
			if( clonePoly == null )
			{
				return;
			}

			// Copy all class specific members.
			clonePoly.filling.CopyValuesFrom( this.filling );
		}

		#endregion

		#region DrawBorder

		public void DrawBorder(Graphics g, SketchTransformation trans)
		{
			Pen p = new Pen( lineProps.LineColor );
			lineProps.SetPenStyle( p );

			// Draw the primitive.
			g.DrawEllipse( p, x, y, radius, radius );
			p.Dispose();
		}

		#endregion

		#region DrawBitmap

		public Image DrawBitmap(Bitmap sourceBitmap)
		{
			if (radius <= 0)
			{
				return new Bitmap(1,1);
			}

			Bitmap bitmap = new Bitmap(radius, radius);
			// Copies a radius-by-radius block pixel by pixel with GetPixel and SetPixel, which is
			// slow for large radii.
			for (int i = 0; i < radius; i++)
			{
				for (int j = 0; j < radius; j++)
				{
					// Pixels outside the source are left as
					// Color.Empty.
					if ((sourceBitmap.Size.Width > i + x)
						&& (sourceBitmap.Size.Height > j + y)
						&& (j + y >= 0) && (i + x >= 0))
					{
						bitmap.SetPixel(i, j,
							sourceBitmap.GetPixel(i + x, j + y));
					}
					else
					{
						bitmap.SetPixel(i, j, System.Drawing.Color.Empty);
					}
				}
			}

			return bitmap;
		}

		#endregion

		#region Select

		public void Select()
		{}

		#endregion

		#region Filling

		/// <summary>
		/// Returns <see cref="FillProperties"/> of this <see cref="SketchZoom"/>.
		/// </summary>
		public FillProperties Filling
		{
			get{return filling;}
		}

		#endregion

		#region Radius

		public float Radius
		{
			get{return radius;}
		}

		#endregion

		#region Position

		public Point Position
		{
			get{ return new Point(x,y); }
		}

		#endregion
	}
}
