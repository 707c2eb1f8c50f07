/*
 * Paints a rectangle with the brush of the held FillProperties, or with a fixed
 * AliceBlue-to-YellowGreen gradient when there is none, and opens a FillPropertiesDialog on a
 * click. The FillProperties property stores the object in the base class's data field. The control
 * repaints only when a different reference is assigned. After the dialog closes with OK,
 * OnPropertiesChanged is raised with the same data object, and the control repaints whatever the
 * result.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Drawing
{
    /// <summary>
    /// Displays a sample of a SimpleFillProperties data.
    /// </summary>
    public class SimpleFillPropertiesPreview : PropertiesPreview
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public SimpleFillPropertiesPreview()
        {
            // AllPaintingInWmPaint, UserPaint and DoubleBuffer leave all drawing to OnPaint
            // without flicker, and ResizeRedraw refills the area after a resize.
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.ResizeRedraw, true);

            // The control handles its own Click event, so any click on the preview opens the
            // editor.
            this.Click += new EventHandler(OnClick);
        }

        #region FillProperties


        /// <summary>
        /// The FillProperties this control represents.
        /// </summary>
        public FillProperties FillProperties
        {
            get
            {
                if (data is FillProperties)
                    return (FillProperties)data;
                else
                    return null;
            }
            set
            {
                // This compares references, so changing the contents of the same object and
                // assigning it again does not repaint.
                if (value != (FillProperties)data)
                {
                    data = value;
                    Invalidate();
                }
            }
        }
        #endregion
        #region OnPaint
        /// <summary>
        /// OnPaint
        /// </summary>
        /// <param name="e">event arg</param>
        protected override void OnPaint(PaintEventArgs e)
        {
            // FillProperties data
            FillProperties props = data as FillProperties;

            // Hintergrund
            if (props == null)
            {
                // The gradient fills the whole client area, and painting is limited to the clip
                // rectangle.
                using (LinearGradientBrush txtBrush = new LinearGradientBrush(
                        ClientRectangle,
                        Color.AliceBlue,
                        Color.YellowGreen,
                        System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal))
                    e.Graphics.FillRectangle(txtBrush, e.ClipRectangle);
            }
            else
            {
                // The brush is sized to the client area so that gradients or patterns line up with
                // the control and not with the clip region.
                using (Brush txtBrush = props.CreateBrush(ClientRectangle))
                {
                    // A null brush leaves the background unpainted before base.OnPaint.
                    if (txtBrush != null)
                        e.Graphics.FillRectangle(txtBrush, e.ClipRectangle);
                }
            }

            base.OnPaint(e);
        }
        #endregion

        private void OnClick(object sender, EventArgs e)
        {
            // AutoSize is switched on at each click, before the dialog opens.
            AutoSize = true;
            // The using block disposes the dialog even when ShowDialog throws.
            using (FillPropertiesDialog fillPropertiesDialog = new FillPropertiesDialog())
            {
                if (fillPropertiesDialog.ShowDialog(this, data) == DialogResult.OK)
                {
                    OnPropertiesChanged(new PropertiesPreviewEventArgs(data));
                }
            }
            // Repaints even after Cancel, because the dialog got the data reference and its edits
            // are not shown here.
            Invalidate();
        }
    }
}
