/*
 * Shows a button that opens the PDF bytes of a FileChunk. The control starts disabled and is
 * enabled once PdfChunk gets a non-null chunk. A click then writes the chunk's bytes to a new file
 * in the temp folder and starts a process with that file's path. Failures to write the file or to
 * start the process are shown in a message box rather than thrown.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

using Infragistics.Win;
using Infragistics.Win.Misc;

using Brivelin.PrilaZo.IO;
using Brivelin.CyGUI.Controls.Design;

namespace Brivelin.CyGUI.Controls
{
    /// <summary>
    /// Button that opens the PDF document held by a file chunk.
    /// </summary>
    public class PdfChunkButton : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.IContainer components;
        private FileChunk fileChunk;
        private UltraButton buttonOpen;
        private ToolTip toolTip;

        /// <summary>
        /// Constructs a new <see cref="PdfChunkButton"/>.
        /// </summary>
        public PdfChunkButton()
        {
            InitializeComponent();

            // Disabled until a chunk is assigned, so the button cannot be used while there is
            // nothing to open.
            Enabled = false;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region public properties

        [DefaultValue(null)]
        public FileChunk PdfChunk
        {
            get
            {
                return  fileChunk;
            }
            set
            {
                fileChunk = value;
                // Only a non-null chunk changes Enabled; assigning null leaves the current state
                // as it is.
                if (fileChunk != null)
                    Enabled = true;
            }
        }

        #endregion
        #region EventHandler

        private void OnOpenFileChunk(object sender, EventArgs e)
        {
            if (fileChunk != null)
            {
                byte[] chunkData = fileChunk.ChunkData;

                // Every click writes to a new file in the temp folder, so a previous report that
                // is still open does not block it.
                FileInfo fileInfo = new FileInfo(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Report_" + Guid.NewGuid().ToString("N") + ".pdf"));

                try
                {
                    // FileMode.Create creates the file or truncates an existing one. The using
                    // block closes the stream before the process starts, so all bytes are written
                    // when the file is opened.
                    using (FileStream chunkFileStream = fileInfo.Open(FileMode.Create))
                    {
                        chunkFileStream.Write(fileChunk.ChunkData, 0, fileChunk.ChunkData.Length);
                    }

                    Process process = new Process();

                    // This is the same temp-folder path as fileInfo, rebuilt from its name.
                    process.StartInfo.FileName = System.IO.Path.Combine(System.IO.Path.GetTempPath(),
                        fileInfo.Name);
                    try
                    {
                        process.Start();
                    }
                    catch (Exception e2)
                    {
                        // A failed start is only reported here, and the process object is still
                        // disposed below.
                        DialogResult result = MessageBox.Show(e2.Message);
                    }
                    process.Dispose();
                }
                catch (Exception ee)
                {
                    // This catches errors from creating or writing the temp file.
                    DialogResult result = MessageBox.Show(ee.Message);
                }
            }
        }
        #endregion
        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(PdfChunkButton));
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			this.buttonOpen = new Infragistics.Win.Misc.UltraButton();
			this.toolTip = new System.Windows.Forms.ToolTip(this.components);
			this.SuspendLayout();
			// 
			// buttonOpen
			// 
			this.buttonOpen.AccessibleDescription = resources.GetString("buttonOpen.AccessibleDescription");
            this.buttonOpen.AccessibleName = resources.GetString("buttonOpen.AccessibleName");
            this.buttonOpen.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("buttonOpen.Anchor")));
            appearance1.Image = ((object)(resources.GetObject("buttonOpen.Appearance.Image")));
			this.buttonOpen.Appearance = appearance1;
			this.buttonOpen.AutoSize = ((bool)(resources.GetObject("buttonOpen.AutoSize")));
			this.buttonOpen.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("buttonOpen.BackgroundImage")));
			this.buttonOpen.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton;
			this.buttonOpen.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("buttonOpen.Dock")));
            this.buttonOpen.Enabled = ((bool)(resources.GetObject("buttonOpen.Enabled")));
            this.buttonOpen.Font = ((System.Drawing.Font)(resources.GetObject("buttonOpen.Font")));
			this.buttonOpen.ImageSize = new System.Drawing.Size(32, 32);
			this.buttonOpen.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.buttonOpen.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("buttonOpen.ImeMode")));
			this.buttonOpen.Location = ((System.Drawing.Point)(resources.GetObject("buttonOpen.Location")));
			this.buttonOpen.Name = "buttonOpen";
			this.buttonOpen.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("buttonOpen.RightToLeft")));
			this.buttonOpen.Size = ((System.Drawing.Size)(resources.GetObject("buttonOpen.Size")));
			this.buttonOpen.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
			this.buttonOpen.TabIndex = ((int)(resources.GetObject("buttonOpen.TabIndex")));
			this.buttonOpen.Text = resources.GetString("buttonOpen.Text");
			this.toolTip.SetToolTip(this.buttonOpen, resources.GetString("buttonOpen.ToolTip"));
			this.buttonOpen.Visible = ((bool)(resources.GetObject("buttonOpen.Visible")));
			this.buttonOpen.Click += new System.EventHandler(this.OnOpenFileChunk);
			// 
			// PdfChunkButton
			// 
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
            this.AccessibleName = resources.GetString("$this.AccessibleName");
            this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
            this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
            this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
            this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.Controls.Add(this.buttonOpen);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.Name = "PdfChunkButton";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
			this.toolTip.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.ResumeLayout(false);

		}
		#endregion
	}
}
