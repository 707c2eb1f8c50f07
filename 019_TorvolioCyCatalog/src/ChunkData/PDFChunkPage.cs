/*
 * Edits a chunk that holds a PDF document as raw bytes. The user picks a file by clicking the path
 * label, and WriteChunk packs that file's bytes into the chunk. When the page was loaded from an
 * existing chunk, those bytes are kept until a readable file is picked. The show button writes
 * them to a temp file and opens it, and that file is deleted when the owning form closes.
 */
using System;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Windows.Forms;

using Torvolio.CyGUI.Controls;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

using Infragistics.Win.Misc;

namespace Torvolio.CyCatalog.ChunkData
{
	public class PDFChunkPage : ChunkDataPage
	{
		private PathLabel pathLabel;
		private Label lblDocument;
		private UltraButton btnShowPDF;

		private string tmpFile = string.Empty;
		/// <summary>
		/// True until ReadChunk runs; it decides whether the show button opens the picked file or
		/// the read bytes.
		/// </summary>
		private bool initNew = true;
		private FileChunk fileChunk = null;
        private readonly System.Windows.Forms.Form parent = null;


		public PDFChunkPage(System.Windows.Forms.Form parent) : base(TorvolioChunkIDs.CYG_CHUNK_ID_PDF, 
			ResourceHelper.GetString("strChunkPDFDescription"))
		{
			InitializeComponent();

            if (parent != null)
            {
                // Hooked so that the temp PDF written for viewing is removed when the form closes.
                parent.Closed += new System.EventHandler(this.formClosed);
            }
            this.parent = parent;
        }

		public override void Initialize()
		{
			
		}

		public override void ReadChunk(FileChunk fileChunk)
		{
			this.fileChunk = fileChunk;

			btnShowPDF.Enabled = true;
			// After a read the label holds a display string, not a path, so WriteChunk keeps the
			// read bytes until a file has been picked.
			pathLabel.Text = ResourceHelper.GetString("strEmbeddedFile");
			initNew = false;
		}

		public override FileChunk WriteChunk()
		{
			FileChunk pdfChunk = null;

			try
			{
				pdfChunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_PDF);

				if(initNew == false && !File.Exists(pathLabel.Text))
				{
					pdfChunk.ChunkData = this.fileChunk.ChunkData;
					return pdfChunk;
				}

				// When the label text names no existing file, Open throws and the method returns
				// null.
				FileInfo fileInfo = new FileInfo(pathLabel.Text);
				FileStream input  = fileInfo.Open(FileMode.Open);
				try
				{
					BinaryReader reader = new BinaryReader(input);

					pdfChunk.ChunkData = new byte[input.Length];
					reader.Read(pdfChunk.ChunkData, 0, (int)input.Length);
				}
				finally
				{
					input.Close();
				}
			}
			catch
			{
				// Any failure, from creating the chunk to reading the file, yields null instead of
				// a chunk.
				return null;
			}
			finally
			{
				if(pdfChunk != null)
					pdfChunk.Close();
			}

			return pdfChunk;
		}

        private void btnPDFOpen_Click(System.Object sender, System.EventArgs e)
        {
            OpenFileDialog fd = new OpenFileDialog();

            fd.Filter = ResourceHelper.GetString("strPDFFile");
           
            if(fd.ShowDialog(this) == DialogResult.OK)
            {
                pathLabel.Text = fd.FileName;
            }

            btnShowPDF.Enabled = true;
        }

		private void btnShowPDF_Click(object sender, EventArgs e)
		{
			// Once a chunk has been read, the button shows the stored bytes, even if another file
			// has since been picked in the label.
			if(initNew == false)
			{
				int idx = 1;

                bool nameOK = false;
				// Starts from a fixed name and appends 1, 2, ... while the write to an existing file
				// fails, so a copy still open in a viewer makes the next click use a new name.
				tmpFile = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "CygObj.pdf");

				// open it
				while(nameOK == false)
				{
					bool existed = System.IO.File.Exists(tmpFile);
					try
					{	
						// write contents to file located in AppData\Local\Temp
						FileInfo fi = new FileInfo(tmpFile);
						// Create truncates, so no trailing bytes of a longer older file remain
						// after this write.
						System.IO.FileStream fileStream = fi.Open(FileMode.Create);
						
						try
						{
							fileStream.Write(this.fileChunk.ChunkData, 0, this.fileChunk.ChunkData.Length);
						}
						finally
						{
							fileStream.Close();
						}

						nameOK = true;
						tmpFile = fileStream.Name;
					}
					catch(System.Exception ex)
					{
						// A failure on a name that did not exist cannot come from a file held
						// open, so it is reported instead of retried.
						if(existed == false)
						{
							MessageBox.Show(ex.Message);
							return;
						}
						// try another name
						string name = System.IO.Path.GetFileNameWithoutExtension(tmpFile);
						// The suffix is appended to the current name, so names grow as CygObj.pdf,
						// CygObj1.pdf, CygObj12.pdf. The loop ends on a successful write or on a
						// failure for a name that did not exist.
						name += (idx++).ToString();
						tmpFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(tmpFile),
							name + System.IO.Path.GetExtension(tmpFile));
					}
				}
			}
		
			// fileStream.Name is a full path, so Path.Combine below returns tmpFile unchanged when
			// bytes were written.
			System.Diagnostics.Process p = new System.Diagnostics.Process();

			// set file
			p.StartInfo.FileName = initNew ? pathLabel.Text : System.IO.Path.Combine(System.IO.Path.GetTempPath(), tmpFile);
			
			try
			{
				// start default application with file
				p.Start();
			}
			catch(System.Exception ex)
			{
				MessageBox.Show(ex.Message);
			}
		}

        private void formClosed(object sender, System.EventArgs e)
        {
            if (tmpFile != string.Empty)
            {
                try
                {
                    if (System.IO.File.Exists(tmpFile))
                        System.IO.File.Delete(tmpFile);
                }
                catch (System.Exception ex)
                {
                    Logging.Log(this, "ReadChunk", ex.Message, LoggingType.Error);
                }
            }
            if (this.parent != null)
            {
                // A new delegate with the same target and method equals the one added in the
                // constructor, so this line unsubscribes it.
                this.parent.Closed -= new System.EventHandler(this.formClosed);
            }
        }

        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(PDFChunkPage));
            this.pathLabel = new Torvolio.CyGUI.Controls.PathLabel();
            this.lblDocument = new System.Windows.Forms.Label();
            this.btnShowPDF = new Infragistics.Win.Misc.UltraButton();
            this.SuspendLayout();
            // 
            // pathLabel
            // 
            this.pathLabel.AccessibleDescription = resources.GetString("pathLabel.AccessibleDescription");
            this.pathLabel.AccessibleName = resources.GetString("pathLabel.AccessibleName");
            this.pathLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("pathLabel.Anchor")));
            this.pathLabel.AutoSize = ((bool)(resources.GetObject("pathLabel.AutoSize")));
            this.pathLabel.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.pathLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.pathLabel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("pathLabel.Dock")));
            this.pathLabel.Enabled = ((bool)(resources.GetObject("pathLabel.Enabled")));
            this.pathLabel.Font = ((System.Drawing.Font)(resources.GetObject("pathLabel.Font")));
            this.pathLabel.Image = ((System.Drawing.Image)(resources.GetObject("pathLabel.Image")));
            this.pathLabel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("pathLabel.ImageAlign")));
            this.pathLabel.ImageIndex = ((int)(resources.GetObject("pathLabel.ImageIndex")));
            this.pathLabel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("pathLabel.ImeMode")));
            this.pathLabel.Location = ((System.Drawing.Point)(resources.GetObject("pathLabel.Location")));
            this.pathLabel.Name = "pathLabel";
            this.pathLabel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("pathLabel.RightToLeft")));
            this.pathLabel.Size = ((System.Drawing.Size)(resources.GetObject("pathLabel.Size")));
            this.pathLabel.TabIndex = ((int)(resources.GetObject("pathLabel.TabIndex")));
            this.pathLabel.Text = resources.GetString("pathLabel.Text");
            this.pathLabel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("pathLabel.TextAlign")));
            this.pathLabel.Visible = ((bool)(resources.GetObject("pathLabel.Visible")));
            this.pathLabel.Click += new System.EventHandler(this.btnPDFOpen_Click);
            // 
            // lblDocument
            // 
            this.lblDocument.AccessibleDescription = resources.GetString("lblDocument.AccessibleDescription");
            this.lblDocument.AccessibleName = resources.GetString("lblDocument.AccessibleName");
            this.lblDocument.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblDocument.Anchor")));
            this.lblDocument.AutoSize = ((bool)(resources.GetObject("lblDocument.AutoSize")));
            this.lblDocument.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblDocument.Dock")));
            this.lblDocument.Enabled = ((bool)(resources.GetObject("lblDocument.Enabled")));
            this.lblDocument.Font = ((System.Drawing.Font)(resources.GetObject("lblDocument.Font")));
            this.lblDocument.Image = ((System.Drawing.Image)(resources.GetObject("lblDocument.Image")));
            this.lblDocument.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblDocument.ImageAlign")));
            this.lblDocument.ImageIndex = ((int)(resources.GetObject("lblDocument.ImageIndex")));
            this.lblDocument.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblDocument.ImeMode")));
            this.lblDocument.Location = ((System.Drawing.Point)(resources.GetObject("lblDocument.Location")));
            this.lblDocument.Name = "lblDocument";
            this.lblDocument.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblDocument.RightToLeft")));
            this.lblDocument.Size = ((System.Drawing.Size)(resources.GetObject("lblDocument.Size")));
            this.lblDocument.TabIndex = ((int)(resources.GetObject("lblDocument.TabIndex")));
            this.lblDocument.Text = resources.GetString("lblDocument.Text");
            this.lblDocument.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblDocument.TextAlign")));
            this.lblDocument.Visible = ((bool)(resources.GetObject("lblDocument.Visible")));
            // 
            // btnShowPDF
            // 
            this.btnShowPDF.AccessibleDescription = resources.GetString("btnShowPDF.AccessibleDescription");
            this.btnShowPDF.AccessibleName = resources.GetString("btnShowPDF.AccessibleName");
            this.btnShowPDF.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnShowPDF.Anchor")));
            this.btnShowPDF.AutoSize = ((bool)(resources.GetObject("btnShowPDF.AutoSize")));
            this.btnShowPDF.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnShowPDF.BackgroundImage")));
            this.btnShowPDF.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat;
            this.btnShowPDF.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnShowPDF.Dock")));
            this.btnShowPDF.Enabled = ((bool)(resources.GetObject("btnShowPDF.Enabled")));
            this.btnShowPDF.Font = ((System.Drawing.Font)(resources.GetObject("btnShowPDF.Font")));
            this.btnShowPDF.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnShowPDF.ImeMode")));
            this.btnShowPDF.Location = ((System.Drawing.Point)(resources.GetObject("btnShowPDF.Location")));
            this.btnShowPDF.Name = "btnShowPDF";
            this.btnShowPDF.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnShowPDF.RightToLeft")));
            this.btnShowPDF.Size = ((System.Drawing.Size)(resources.GetObject("btnShowPDF.Size")));
            this.btnShowPDF.TabIndex = ((int)(resources.GetObject("btnShowPDF.TabIndex")));
            this.btnShowPDF.Text = resources.GetString("btnShowPDF.Text");
            this.btnShowPDF.Visible = ((bool)(resources.GetObject("btnShowPDF.Visible")));
            this.btnShowPDF.Click += new System.EventHandler(this.btnShowPDF_Click);
            // 
            // PDFChunkPage
            // 
            this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
            this.AccessibleName = resources.GetString("$this.AccessibleName");
            this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
            this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
            this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
            this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
            this.Controls.Add(this.btnShowPDF);
            this.Controls.Add(this.pathLabel);
            this.Controls.Add(this.lblDocument);
            this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
            this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
            this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
            this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
            this.Name = "PDFChunkPage";
            this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
            this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
            this.ResumeLayout(false);
        }
    }
}
