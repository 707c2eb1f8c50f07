/*
 * Adapts the generic 2D map to a preview shown in an existing control. ViewControl reports the
 * hosting control. ZoomRect zooms and then repaints the host at once when it is a
 * View2DPreviewCrtl. UpdateDrawing clears the inherited back buffer to white and redraws
 * everything for the host's client area. The remaining overrides only forward to ViewMap2D.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;


namespace FenviVan.MelvaTix.DortaRo.V2D
{
    public class ViewMap2DPreview : ViewMap2D
    {
        Control hostingControl;

        public ViewMap2DPreview(IView view, ViewMan2D viewMan, Control hostingControl) : base(view, viewMan) 
        {
            this.hostingControl = hostingControl;
		}

		public override void UpdateView(ViewUpdateReason reason, IViewMap viewMap, Graphics graphics)
		{
			base.UpdateView(reason, viewMap, graphics);
		}

		public override void ZoomRect(BBox2 zoomBox)
		{
			base.ZoomRect(zoomBox);
            View2DPreviewCrtl crtl = hostingControl as View2DPreviewCrtl;
            // Hosts of other types are not refreshed here.
            if (crtl != null)
                crtl.Refresh();
		}

		public override Control ViewControl
		{
			get{return hostingControl;}
		}

		public override void OnSizeChanged(object sender, EventArgs e)
		{
			base.OnSizeChanged (sender, e);
		}

		public override void OnPaint(object sender, PaintEventArgs e)
		{
			base.OnPaint (sender, e);
		}

		public override void OnMouseUp(object sender, MouseEventArgs e, ContextMenu contextMenu)
		{
			base.OnMouseUp (sender, e, contextMenu);
		}

        public void UpdateDrawing()
        {
            // Does nothing while the inherited backGraphics is null.
            if (backGraphics != null)
            {
                backGraphics.Clear(System.Drawing.Color.White);

                DrawAll(backGraphics, hostingControl.ClientRectangle);
            }
        }
	}
}
