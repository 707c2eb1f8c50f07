/*
 * Draws a sample line for the LineProperties stored in the base preview's data, and opens
 * LinePropertiesDialog when clicked. Painting fills a gradient, switches the Graphics to
 * millimetres, then takes one of three paths. DIN_128_21 uses a computed dash pattern,
 * CustomTemplate uses a point list in pixels, and every other style uses the pen from CreatePen.
 * Errors raised while painting are logged, not thrown.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using Brivelin.CyGUI.Drawing;
using Brivelin.PrilaZo.Collections;
using Brivelin.PrilaZo;
using Brivelin.CyMath;


namespace Brivelin.CyGUI.Drawing
{
	public class LinePropertiesPreview : PropertiesPreview
	{
		/// <summary>
		/// Defaults to true; while it is set, each click enables free samples on the dialog before
		/// it opens.
		/// </summary>
		private bool enableFreeSamples = true;
		
		public LinePropertiesPreview() 
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			SetStyle(ControlStyles.UserPaint,            true);
			SetStyle(ControlStyles.DoubleBuffer,         true);
			SetStyle(ControlStyles.ResizeRedraw,         true);

			Click += new EventHandler(OnPreviewClick);
		}

		#region Properties
        [Description("The LineProperties this control represents.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[DefaultValue(null)]
		public LineProperties LineProperties
		{
            get { return data as LineProperties; }
            set 
			{
				if(value != data as LineProperties)
				{
                    data = value;
					Invalidate();
				}
			}
		}

		public bool EnableFreeSamples
		{
			get {return enableFreeSamples;}
			set {enableFreeSamples = value;}
		}
		#endregion //Properties
		
		protected override void OnPaint(PaintEventArgs e)
		{	
			try
			{

				//Draw background
				using (LinearGradientBrush gradientBrush=new LinearGradientBrush(
					   ClientRectangle, 
					   SystemColors.ControlLightLight, 
					   SystemColors.Control,
					   LinearGradientMode.ForwardDiagonal))
				{
					e.Graphics.FillRectangle(gradientBrush, e.ClipRectangle);
				}
							
				GraphicsState state = e.Graphics.Save();
				
				e.Graphics.PageUnit = GraphicsUnit.Millimeter;
				e.Graphics.PageScale = 1;
				
				// Converts the control size from pixels to millimetres; for example 96 px at 96 dpi
				// gives about 25.4 mm.
				float width  = ClientRectangle.Width  / (float)e.Graphics.DpiX * 25.3998f;
				float height = ClientRectangle.Height / (float)e.Graphics.DpiY * 25.3998f;

				LineProperties props = data as LineProperties;
				
				// Without LineProperties, only the background is painted.
				if(props == null)
				    return;

				if(props.LineStyle == LineStyle.DIN_128_21)
				{
					GDILineStyle gdiStyle = DrawUtil.LineStyleTable.GetGDILineStyle(props.PenStyle);
				
					if(gdiStyle != null)
					{
						using (Pen pen = new Pen(props.LineColor))
						{
							pen.DashStyle = DashStyle.Custom;
							// PageUnit is Millimeter here, so SetGraphicsUnitWidth takes its
							// default case and the pen width is Width unchanged, in millimetres.
							pen.Width = props.SetGraphicsUnitWidth(e.Graphics);
							double w = width;
							pen.DashPattern = gdiStyle.LineElement.ComputeDINLinePattern((float) w, props.Width);
							Point orig = new Point(0, (int)(height*.5));
							// The end point is truncated to whole millimetres; for example, a
							// control 25.9 mm wide draws to 25.
							Point final = new Point(orig.X + (int)w,orig.Y);
							e.Graphics.DrawLine(pen, orig, final);
						}
					}
				}
				else if(props.LineStyle == LineStyle.CustomTemplate)
				{
					// This path works in pixels, so the pen width is converted using DpiX: 0.5 mm
					// at 96 dpi is about 1.89 px.
					e.Graphics.PageUnit = GraphicsUnit.Pixel;
					GDIDeviationLineStyle gdiStyle = DrawUtil.GdiDeviationLineStyleList.GetGDIDeviationStyle(props.PenStyle).Clone() as GDIDeviationLineStyle;
					if(gdiStyle != null)
					{
						using (Pen pen = new Pen(props.LineColor))
						{
							pen.DashStyle = DashStyle.Solid;
							pen.Width = props.SetGraphicsUnitWidth(e.Graphics);
							// The control width is scaled down by 100 here, and the returned
							// points are scaled back up by 100 below. A 200 px wide control gives
							// w = 2, so a point at x = 2 lands at 200 px.
							double w = Size.Width*.01;
							double h  = e.ClipRectangle.Height * 0.5;
							// Deviation_9 scales to 0.7 of the clip height and, below, uses a
							// fixed 3 px vertical offset instead of half the clip height.
							if(props.PenStyle == PenStyle.Deviation_9) 
							{
								h = e.ClipRectangle.Height * 0.7;
							}

							gdiStyle.CalculateScale(h*.01);
							List<PointF> points = gdiStyle.CreateLinePoints(w);
							
							PointF [] realScreenPoints = new PointF[points.Count];
							float yAdj = e.ClipRectangle.Height*.5f;
							if(props.PenStyle == PenStyle.Deviation_9) 
							{
								yAdj = 3;
							}

							for(int ji=0; ji<points.Count; ji++ )
							{
								realScreenPoints[ji].X = points[ji].X * 100;
								realScreenPoints[ji].Y = points[ji].Y * 100 + yAdj;
							}

							e.Graphics.DrawLines(pen, realScreenPoints);
						}
					}
				}
				else
				{
					// Other styles take their pen from CreatePen in millimetres; for
					// LineStyle.Empty it is null and nothing is drawn.
					using (Pen pen = (data == null) ? new Pen(Color.Black,1) : ((LineProperties)(object)data).CreatePen(e.Graphics))
					{
						if(pen != null)
							e.Graphics.DrawLine(pen, 0, .5f*height, width, .5f*height);
					}
				}

				// Restores the page unit and scale that were changed above, before base painting
				// runs.
				e.Graphics.Restore(state);

				base.OnPaint(e);
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
		/// Opens the line dialog on the same data object. OK raises PropertiesChanged with that
		/// object, and the preview repaints whether or not the dialog was confirmed.
		/// </summary>
		private void OnPreviewClick(Object sender, EventArgs e)
		{
			using (LinePropertiesDialog linePropDlg = new LinePropertiesDialog())
			{
				if(enableFreeSamples)
					linePropDlg.EnableFreeSamples();
				
				if(linePropDlg.ShowDialog(this, data) == DialogResult.OK)
					OnPropertiesChanged(new PropertiesPreviewEventArgs(data));
			}

			Invalidate();
		}
	}
}
