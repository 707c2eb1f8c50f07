namespace Torvolio.PrilaZo.IO
{
    using System.Diagnostics;
    using System.Windows.Forms;

    /// <summary>
    /// The message and link dialog.
    /// </summary>
    public class MessageAndLinkDialog : Form
    {
        #region Fields

        private string linkResource;

        private System.ComponentModel.IContainer components = null;
        private Button btnOk;
        private Label lblErrorMessage;
        private LinkLabel llblSupport;
        private Label lblSupport;
        private Label lblLogFile;
        private LinkLabel llblLogFile;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="MessageAndLinkDialog"/> class.
        /// </summary>
        public MessageAndLinkDialog()
        {
            InitializeComponent();
        }

        #endregion Constructors

        #region Events

        /// <summary>
        /// Opens the log file in the systems default text editor.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="ea">The <see cref="LinkLabelLinkClickedEventArgs"/> instance containing the event data.</param>
        private void llblLogFile_LinkClicked(object sender, LinkLabelLinkClickedEventArgs ea)
        {
            // Open log file
            Process.Start(LogFileWriter.GetLogFileName());
        }

        #endregion

        #region Methods

        /// <summary>
        /// Called before the form is shown to set the title, message and link.
        /// </summary>
        /// <param name="title">The title of the dialog.</param>
        /// <param name="message">The message to show.</param>
        /// <param name="versionResourcesLink">The version resource link.</param>
        public void Initialize(string title, string message, string versionResourcesLink, bool showLogFileLink = false)
        {
            Initialize(title, message, null, versionResourcesLink, showLogFileLink);
        }

        /// <summary>
        /// Called before the form is shown to set the title, message and link.
        /// </summary>
        /// <param name="title">The title of the dialog.</param>
        /// <param name="message">The message to show.</param>
        /// <param name="linkText">The message to show above the link.</param>
        /// <param name="versionResourcesLink">The version resource link.</param>
        public void Initialize(string title, string message, string linkText, string versionResourcesLink, bool showLogFileLink = false)
        {
            Text = title;
            lblErrorMessage.Text = message;
            this.linkResource = versionResourcesLink;

            if (string.IsNullOrEmpty(linkText) == false)
            {
                lblSupport.Text = linkText;
            }

            if (showLogFileLink == false)
            {
                llblLogFile.Visible = false;
                lblLogFile.Visible = false;
            }
        }

        /// <summary>
        /// Opens the users default Web Browser and jumps to Support / Error page.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="ea">The <see cref="LinkLabelLinkClickedEventArgs"/> instance containing the event data.</param>
        private void llblSupport_LinkClicked(object sender, LinkLabelLinkClickedEventArgs ea)
        {
            VersionResources.ReadOpen();

            string link = VersionResources.ReadValue<string>(linkResource, string.Empty);
            string supportLink = VersionResources.ReadValue("strUpdateMenuSupportURL", string.Empty);

            VersionResources.ReadClose();

            if (string.IsNullOrEmpty(link) == false)
            {
                System.Diagnostics.Process.Start(link);
            }
            else if (string.IsNullOrEmpty(supportLink) == false)
            {
                System.Diagnostics.Process.Start(supportLink);
            }
        }

        #endregion Methods

        #region Disposing

        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="MessageAndLinkDialog"/> and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion Disposing

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MessageAndLinkDialog));
            this.btnOk = new Button();
            this.lblErrorMessage = new Label();
            this.llblSupport = new LinkLabel();
            this.lblSupport = new Label();
            this.lblLogFile = new Label();
            this.llblLogFile = new LinkLabel();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.DialogResult = DialogResult.OK;
            this.btnOk.Location = new System.Drawing.Point(486, 173);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "Ok";
            this.btnOk.UseVisualStyleBackColor = true;
            // 
            // lblErrorMessage
            // 
            this.lblErrorMessage.Location = new System.Drawing.Point(12, 9);
            this.lblErrorMessage.Name = "lblErrorMessage";
            this.lblErrorMessage.Size = new System.Drawing.Size(507, 97);
            this.lblErrorMessage.TabIndex = 1;
            this.lblErrorMessage.Text = "ErrorMessage";
            // 
            // llblSupport
            // 
            this.llblSupport.AutoSize = true;
            this.llblSupport.Location = new System.Drawing.Point(186, 150);
            this.llblSupport.Name = "llblSupport";
            this.llblSupport.Size = new System.Drawing.Size(317, 13);
            this.llblSupport.TabIndex = 3;
            this.llblSupport.TabStop = true;
            this.llblSupport.Text = "Klicken Sie hier, um auf die Supportseite weitergeleitet zu werden.";
            this.llblSupport.LinkClicked += new LinkLabelLinkClickedEventHandler(this.llblSupport_LinkClicked);
            // 
            // lblSupport
            // 
            this.lblSupport.AutoSize = true;
            this.lblSupport.Location = new System.Drawing.Point(12, 150);
            this.lblSupport.Name = "lblSupport";
            this.lblSupport.Size = new System.Drawing.Size(114, 13);
            this.lblSupport.TabIndex = 3;
            this.lblSupport.Text = "Weitere Informationen:";
            // 
            // lblLogFile
            // 
            this.lblLogFile.AutoSize = true;
            this.lblLogFile.Location = new System.Drawing.Point(12, 128);
            this.lblLogFile.Name = "lblLogFile";
            this.lblLogFile.Size = new System.Drawing.Size(44, 13);
            this.lblLogFile.TabIndex = 4;
            this.lblLogFile.Text = "LogFile:";
            // 
            // llblLogFile
            // 
            this.llblLogFile.AutoSize = true;
            this.llblLogFile.Location = new System.Drawing.Point(186, 128);
            this.llblLogFile.Name = "llblLogFile";
            this.llblLogFile.Size = new System.Drawing.Size(207, 13);
            this.llblLogFile.TabIndex = 2;
            this.llblLogFile.TabStop = true;
            this.llblLogFile.Text = "Klicken Sie hier, um das LogFile zu öffnen.";
            this.llblLogFile.LinkClicked += new LinkLabelLinkClickedEventHandler(this.llblLogFile_LinkClicked);
            // 
            // MessageAndLinkDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(573, 208);
            this.Controls.Add(this.llblLogFile);
            this.Controls.Add(this.lblLogFile);
            this.Controls.Add(this.lblSupport);
            this.Controls.Add(this.llblSupport);
            this.Controls.Add(this.lblErrorMessage);
            this.Controls.Add(this.btnOk);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MessageAndLinkDialog";
            this.SizeGripStyle = SizeGripStyle.Hide;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "ExceptionDialog";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
