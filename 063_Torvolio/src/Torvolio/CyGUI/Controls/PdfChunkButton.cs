/*
 * Writes the bytes of a file chunk to a temporary .pdf file and opens it with the system's viewer
 * when the inner button is clicked. The control starts disabled and is enabled only while PdfChunk
 * holds a non-null chunk. Errors while writing the file are only logged; errors while launching
 * the viewer are logged and also shown in a message box.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.IO;
using System.ComponentModel;
using System.Drawing;
using Torvolio.CyGUI;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;


namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// A button that displays a given <see cref="FileChunk">PDF-FileChunk</see> in an external viewer.
	/// </summary>
	/// <remarks>
	/// No export function is provided.
	/// </remarks>
	public class PdfChunkButton : System.Windows.Forms.UserControl
	{
		#region fields
		/// <summary>
		/// The (<see cref="FileChunk.ChunkSuffix">PDF-suffix</see>-conform) <see cref="FileChunk"/> carrying the PDF-data.
		/// </summary>
		private FileChunk pdfChunk;
		private Infragistics.Win.Misc.UltraButton btnPdf;
		private System.Windows.Forms.ToolTip tooltip;
		private System.ComponentModel.IContainer components;
		#endregion
		#region construction/disposal
		/// <summary>
		/// Ctor.
		/// </summary>
		public PdfChunkButton()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// Stays disabled until the PdfChunk setter receives a chunk.
			Enabled = false;
		}


		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		#region public interface
		/// <summary>
		/// The (<see cref="FileChunk.ChunkSuffix">PDF-suffix</see>-conform) <see cref="FileChunk"/> carrying the PDF-data.
		/// </summary>
		[DefaultValue(null)]
		public FileChunk PdfChunk
		{
			get
			{
				return pdfChunk;
			}
			set
			{
				pdfChunk = value;
				// Setting null disables the control again, so a click can only happen while a
				// chunk is present.
				Enabled = (pdfChunk != null);
			}
		}
		#endregion

		#region event handling
		private void OnPdfButtonClicked(object sender, System.EventArgs e)
		{
			if ((pdfChunk != null) && (pdfChunk is FileChunk))
			{
				try
				{
					// Path.GetTempFileName supplies a unique name; changing its extension to .pdf
					// lets the shell pick the viewer by file type.
					string filename = Path.ChangeExtension(Path.GetTempFileName(), ".pdf");
					using (FileStream fout = new FileStream(filename, FileMode.Create))
					{
						fout.Write(pdfChunk.ChunkData, 0, pdfChunk.ChunkData.Length);
						fout.Close();
					}

					// This inner try keeps viewer launch failures, which the user sees, apart from
					// write failures, which are only logged.
					try
					{
						// Process.Start hands the file to the shell; the using only releases the
						// returned Process handle and does not wait for the viewer to close.
						using (Process.Start(filename)) { }
					}
					catch (Exception ex)
					{
						Logging.Log(this, ex);
						MessageBox.Show(ex.Message);
					}
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
			}
		}
		#endregion
		#region Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(PdfChunkButton));
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			this.btnPdf = new Infragistics.Win.Misc.UltraButton();
			this.tooltip = new System.Windows.Forms.ToolTip(this.components);
			this.SuspendLayout();
			// 
			// btnPdf
			// 
			this.btnPdf.AccessibleDescription = resources.GetString("btnPdf.AccessibleDescription");
			this.btnPdf.AccessibleName = resources.GetString("btnPdf.AccessibleName");
			this.btnPdf.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnPdf.Anchor")));
			appearance1.Image = ((object)(resources.GetObject("appearance1.Image")));
			this.btnPdf.Appearance = appearance1;
			this.btnPdf.AutoSize = ((bool)(resources.GetObject("btnPdf.AutoSize")));
			this.btnPdf.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnPdf.BackgroundImage")));
			this.btnPdf.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsXPCommandButton;
			this.btnPdf.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnPdf.Dock")));
			this.btnPdf.Enabled = ((bool)(resources.GetObject("btnPdf.Enabled")));
			this.btnPdf.Font = ((System.Drawing.Font)(resources.GetObject("btnPdf.Font")));
			this.btnPdf.ImageSize = new System.Drawing.Size(32, 32);
			this.btnPdf.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnPdf.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnPdf.ImeMode")));
			this.btnPdf.Location = ((System.Drawing.Point)(resources.GetObject("btnPdf.Location")));
			this.btnPdf.Name = "btnPdf";
			this.btnPdf.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnPdf.RightToLeft")));
			this.btnPdf.Size = ((System.Drawing.Size)(resources.GetObject("btnPdf.Size")));
			this.btnPdf.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
			this.btnPdf.TabIndex = ((int)(resources.GetObject("btnPdf.TabIndex")));
			this.btnPdf.Text = resources.GetString("btnPdf.Text");
			this.tooltip.SetToolTip(this.btnPdf, resources.GetString("btnPdf.ToolTip"));
			this.btnPdf.Visible = ((bool)(resources.GetObject("btnPdf.Visible")));
			this.btnPdf.Click += new System.EventHandler(this.OnPdfButtonClicked);
			// 
			// PdfChunkButton
			// 
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.Controls.Add(this.btnPdf);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.Name = "PdfChunkButton";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
			this.tooltip.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.ResumeLayout(false);

		}
		#endregion
	}
}
