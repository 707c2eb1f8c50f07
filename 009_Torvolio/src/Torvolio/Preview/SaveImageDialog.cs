/*
 * Builds a fixed-size WinForms dialog whose controls hold the image settings. Callers set the
 * properties before ShowDialog and read them back after OK. Width and height take 1 to 16384
 * pixels, and the antialiasing list is enabled only while the ray-trace box is checked. Preview
 * and Filename are only stored here; nothing in the dialog reads them.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyVisu;

namespace Torvolio.Preview
{
    /// <summary>
    /// Asks how the view is saved as an image: size in pixels, ray traced or not, and the
    /// antialiasing of a ray-traced image.
    /// </summary>
    public class SaveImageDialog : Form
    {
        private readonly NumericUpDown widthBox = new NumericUpDown();
        private readonly NumericUpDown heightBox = new NumericUpDown();
        private readonly CheckBox raytraceBox = new CheckBox();
        private readonly ComboBox aaBox = new ComboBox();
        /// <summary>
        /// The order must match the four captions added to aaBox, because AAMode maps a list index
        /// to the mode at that position.
        /// </summary>
        private static readonly AntialiasMode[] aaModes = { AntialiasMode.None, AntialiasMode.Light, AntialiasMode.Middle, AntialiasMode.Strong };

        public SaveImageDialog()
        {
            Text = ResourceHelper.GetString("strMenuItemSaveImage");
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = false;
            MaximizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(300, 160);

            AddRow(ResourceHelper.GetString("strImageWidth"), widthBox, 10);
            AddRow(ResourceHelper.GetString("strImageHeight"), heightBox, 40);
            widthBox.Minimum = heightBox.Minimum = 1;
            widthBox.Maximum = heightBox.Maximum = 16384;

            raytraceBox.Text = ResourceHelper.GetString("strMenuItemRaytrace");
            raytraceBox.SetBounds(10, 70, 280, 22);
            // Setting Raytrace from code also raises CheckedChanged, so the list's enabled state
            // follows that setter too.
            raytraceBox.CheckedChanged += (s, e) => aaBox.Enabled = raytraceBox.Checked;
            Controls.Add(raytraceBox);

            aaBox.DropDownStyle = ComboBoxStyle.DropDownList;
            aaBox.Items.AddRange(new object[] {
                ResourceHelper.GetString("strMenuItemAntialiasNone"), ResourceHelper.GetString("strMenuItemAntialiasLight"),
                ResourceHelper.GetString("strMenuItemAntialiasMiddle"), ResourceHelper.GetString("strMenuItemAntialiasStrong") });
            aaBox.SelectedIndex = 0;
            // The list starts disabled because raytraceBox starts unchecked, and CheckedChanged
            // has not fired yet to set the list's state.
            aaBox.Enabled = false;
            aaBox.SetBounds(10, 95, 280, 22);
            Controls.Add(aaBox);

            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = ResourceHelper.GetString("strCancel"), DialogResult = DialogResult.Cancel };
            ok.SetBounds(130, 128, 75, 24);
            cancel.SetBounds(215, 128, 75, 24);
            Controls.Add(ok);
            Controls.Add(cancel);
            // Enter and Escape close the dialog with the DialogResult of these two buttons.
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>The view whose image is saved.</summary>
        public TorvolioPreview Preview { get; set; }

        /// <summary>The file the image goes to.</summary>
        public string Filename { get; set; }

        public bool Raytrace
        {
            get { return raytraceBox.Checked; }
            set { raytraceBox.Checked = value; }
        }

        public int ImageWidth
        {
            get { return (int)widthBox.Value; }
            // Clamping keeps NumericUpDown from throwing on values out of range. For example,
            // 20000 becomes 16384 and 0 becomes 1.
            set { widthBox.Value = Math.Max(widthBox.Minimum, Math.Min(widthBox.Maximum, value)); }
        }

        public int ImageHeight
        {
            get { return (int)heightBox.Value; }
            set { heightBox.Value = Math.Max(heightBox.Minimum, Math.Min(heightBox.Maximum, value)); }
        }

        public AntialiasMode AAMode
        {
            // With no selection, SelectedIndex is -1, so Math.Max turns it into 0 and the getter
            // returns None.
            get { return aaModes[Math.Max(0, aaBox.SelectedIndex)]; }
            // A mode missing from aaModes gives IndexOf -1, so index 0 (None) is selected.
            set { aaBox.SelectedIndex = Math.Max(0, Array.IndexOf(aaModes, value)); }
        }

        /// <summary>
        /// The label sits 3 pixels lower than its 22-pixel box so the two line up. Labels take the
        /// left column, boxes the right one.
        /// </summary>
        private void AddRow(string caption, Control box, int top)
        {
            Label label = new Label { Text = caption, AutoSize = false };
            label.SetBounds(10, top + 3, 120, 20);
            box.SetBounds(140, top, 150, 22);
            Controls.Add(label);
            Controls.Add(box);
        }
    }
}
