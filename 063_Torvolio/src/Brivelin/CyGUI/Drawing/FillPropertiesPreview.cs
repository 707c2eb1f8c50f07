/*
 * Paints a swatch of the FillProperties held in the base PropertiesPreview's data field and lets
 * the user edit it by clicking. A click opens FillPropertiesDialog on that same data object. When
 * the user confirms with OK, it raises the base PropertiesChanged notification, and the swatch is
 * repainted either way.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Runtime.CompilerServices;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

namespace Torvolio.CyCore.Graphics2D
{
	public class FillPropertiesPreview : PropertiesPreview
	{
		public FillPropertiesPreview()
		{
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			SetStyle(ControlStyles.UserPaint,            true);
			SetStyle(ControlStyles.DoubleBuffer,         true);
			SetStyle(ControlStyles.ResizeRedraw,         true);

			Click += new EventHandler(OnPreviewClick);
		}
	
		#region Properties
        public FillProperties FillProperties
        {
            get { return data as FillProperties; }
            set 
			{
				if(value != data as FillProperties)
				{
                    data = value;
					// Repaints only when the assigned value differs from the current one;
					// assigning the same value causes no redraw.
					Invalidate();
				}
			}
        }
		#endregion //Properties

        protected override void OnPaint(PaintEventArgs e)
        {
            FillProperties props = data as FillProperties;

            if(props == null)
            {
                // With no FillProperties, a fixed diagonal gradient is painted as a placeholder.
                using (LinearGradientBrush fill = new LinearGradientBrush(ClientRectangle, Color.AliceBlue, Color.YellowGreen, LinearGradientMode.ForwardDiagonal))
                {
                    e.Graphics.FillRectangle(fill, e.ClipRectangle);
                }
            } 
            else 
            {
                using (Brush fill = props.CreateBrush(ClientRectangle))
                {
                    // The brush is sized to the whole client area, but only the clip rectangle is
                    // filled. A null brush leaves the area unpainted before base painting runs.
                    if(fill != null) e.Graphics.FillRectangle(fill, e.ClipRectangle);
                }
            }

            base.OnPaint (e);
        }

        private void OnPreviewClick(Object sender, EventArgs e)
		{
			using (FillPropertiesDialog dlg = new FillPropertiesDialog())
			{
				if(dlg.ShowDialog(this, data) == DialogResult.OK)
					base.OnPropertiesChanged(new PropertiesPreviewEventArgs(data));
			}

			Invalidate();
		}
	}
}
