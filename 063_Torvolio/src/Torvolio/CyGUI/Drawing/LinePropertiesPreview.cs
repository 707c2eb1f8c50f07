/*
 * Shows a sample line drawn with the pen of the held LineProperties, and opens a
 * LinePropertiesDialog for it on a click. The LineProperties property reads and writes the base
 * class's data field. OnPaint fills a gradient background, switches the Graphics to millimetres,
 * draws one line across the vertical middle and restores the Graphics state before the base paint
 * runs. A click hands data to the dialog and raises OnPropertiesChanged only when the dialog
 * returns OK, then repaints in every case.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Drawing
{
    /// <summary>
    /// Displays a sample of a LineProperties data.
    /// </summary>
    public class LinePropertiesPreview : PropertiesPreview
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public LinePropertiesPreview() : base()
        {
            // Together these styles make OnPaint do all drawing into a buffer, and ResizeRedraw
            // repaints after a resize so the line spans the new width.
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.ResizeRedraw, true);

            Click += new EventHandler(OnClick);
        }
        #region LineProperties



        /// <summary>
        /// The LineProperties this control represents.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue(null)]
        [Description("The LineProperties this control represents.")]
        public LineProperties LineProperties
        {
            get
            {
                // Gives null both when data is null and when it holds another type, instead of
                // throwing on the cast.
                if (data is LineProperties)
                    return (LineProperties)data;
                else
                    return null;
            }
            set
            {

                // There is no equality check, so every assignment repaints, including assigning
                // null or the same object.
                data = value;
                Invalidate();
            }
        }
        #endregion
        #region OnPaint
        /// <summary>
        /// Paint background and call base
        /// </summary>
        /// <param name="e">paint arguments</param>
        protected override void OnPaint(PaintEventArgs e)
        {
            // Background
            using (LinearGradientBrush txtBrush = new LinearGradientBrush(
                    ClientRectangle,
                    SystemColors.ControlLightLight,
                    SystemColors.Control,
                    System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal))
                e.Graphics.FillRectangle(txtBrush, e.ClipRectangle);

            // The state is saved before PageUnit changes so that Restore can return the Graphics
            // to its original units before base.OnPaint.
            var state = e.Graphics.Save();
            e.Graphics.PageUnit = GraphicsUnit.Millimeter;
            e.Graphics.PageScale = 1;

            // Calc page dimensions
            var width = ClientRectangle.Width / e.Graphics.DpiX * 25.4F;
            // Pixels divided by DPI give inches, and inches times 25.4 give millimetres; for
            // example, 192 px at 96 DPI is 2 in, or 50.8 mm.
            var height = ClientRectangle.Height / e.Graphics.DpiY * 25.4F;

            // With millimetre page units, the fallback pen is 1 mm wide. Any non-null data must be
            // a LineProperties for the cast to work.
            using (var pen = data == null ?
                new Pen(Color.Black, 1) : ((LineProperties)data).CreatePen(e.Graphics))
            {
                // CreatePen may give null, and then nothing is drawn; disposing a null pen in
                // using is allowed.
                if (pen != null)
                    e.Graphics.DrawLine(pen, 0, height * 0.5f, width, height * 0.5f);
            }

            e.Graphics.Restore(state);
            base.OnPaint(e);
        }
        #endregion
        #region OnClick
        private void OnClick(object sender, EventArgs e)
        {
            LinePropertiesDialog linePropertiesDialog = new LinePropertiesDialog();
            // The dialog and the event both get the same data reference.
            if (linePropertiesDialog.ShowDialog(this, data) == DialogResult.OK)
            {
                OnPropertiesChanged(new PropertiesPreviewEventArgs(data));
            }
            // The dialog is disposed by hand here, so an exception from ShowDialog would skip this
            // call.
            linePropertiesDialog.Dispose();
            Invalidate();
        }
        #endregion
    }
}
