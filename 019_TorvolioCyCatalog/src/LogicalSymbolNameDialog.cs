/*
 * Lets the user rename a symbol file's logical name. Initialize reads the file and puts a name
 * into the text box. It also keeps the preview bitmap decoded from the file's preview chunk. When
 * the dialog finishes with any result other than Cancel, OnFinishedDialog builds a new preview
 * chunk from that bitmap, the edited text and the file name, and writes it over the file's preview
 * chunk. Initialize must run before the dialog finishes, because the finish handler relies on the
 * file name and preview that Initialize stores.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCatalog
{
    /// <summary>
    /// Change the name of catalog items
    /// </summary>
    public class LogicalSymbolNameDialog : CyDialog
    {
        private TorvolioFile                     m_File;
        private string                      m_Name;
        private string                      m_FileName;
        private Bitmap                      m_Preview;

        private IContainer components = null;
        private TextBox txtLogicalName;
        private Label lblLogicalName;

        public LogicalSymbolNameDialog()
        {
			InitializeComponent();
        }
         
        /// <summary>
        /// Initialize the dialog with the given logical symbol
        /// </summary>
        public void Initialize(string symbolFileName)
        {
            m_FileName = symbolFileName;

            m_File = new TorvolioFile();
            m_File.Read(symbolFileName);

            // The ToString text is only a fallback: if a preview chunk exists, its decoded name
            // overwrites it.
            txtLogicalName.Text = m_File.ToString();

            foreach (FileChunk chunk in m_File.Chunks)
            {
                // Every preview chunk is handled in turn, so with several of them the last one
                // decides both the name and the preview. With none, the preview field keeps
                // whatever value it had before.
                if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW)
                {
                    m_Preview = TorvolioFile.DecodePreviewChunk(chunk, out m_Name);
                    txtLogicalName.Text = m_Name;
                }
            }

        }
        
        private void OnFinishedDialog(object sender, CyFinishDialogEventArgs e)
        {
            try
            {
                if (e.Result == DialogResult.Cancel)
                    return;

                // The logical name lives inside the preview chunk together with the bitmap, so
                // renaming means rebuilding that chunk from the stored preview and the edited
                // text.
                FileChunk previewChunk = TorvolioFile.CreatePreviewChunk(m_Preview, txtLogicalName.Text, m_FileName);

                TorvolioFile.ReplaceChunkInFile(m_FileName, TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW, previewChunk.ChunkData);
            }
            catch (Exception ex)
            {
                // Errors are logged and shown to the user, not rethrown, so the caller is not told the rename failed.
                Logging.Log(this, "WriteChunkToObject", ex.ToString(), LoggingType.Error);
                MessageBox.Show(this, ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Texts and layout come from the form's resources. The FinishedDialog subscription made
        /// here is what ties the save step to closing the dialog.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(LogicalSymbolNameDialog));
            this.txtLogicalName = new System.Windows.Forms.TextBox();
            this.lblLogicalName = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // txtLogicalName
            // 
            resources.ApplyResources(this.txtLogicalName, "txtLogicalName");
            this.txtLogicalName.Name = "txtLogicalName";
            // 
            // lblLogicalName
            // 
            resources.ApplyResources(this.lblLogicalName, "lblLogicalName");
            this.lblLogicalName.Name = "lblLogicalName";
            // 
            // LogicalSymbolNameDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblLogicalName);
            this.Controls.Add(this.txtLogicalName);
            this.Name = "LogicalSymbolNameDialog";
            this.FinishedDialog += new Torvolio.CyGUI.Base.CyFinishDialogEventHandler(this.OnFinishedDialog);
            this.Controls.SetChildIndex(this.txtLogicalName, 0);
            this.Controls.SetChildIndex(this.lblLogicalName, 0);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
