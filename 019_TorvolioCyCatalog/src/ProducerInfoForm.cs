/*
 * Shows one producer's contact details and logo and lets the user edit them. The constructor
 * renders the details with DrawInfo. When the producer has no logo, it looks for an image named
 * imgDefaultLogo in a resources file in the application data folder. The change button opens
 * ProducerDataDlg with the same producer node. If that dialog returns OK, DataChanged becomes true
 * and DrawInfo redraws the text from the node. DataChanged lets the caller learn after closing
 * whether an edit was accepted.
 */
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI.Controls.CatalogTreeView;
using Torvolio.CyCatalog.ProducerCatalog;
using Torvolio.PrilaZo;

namespace Torvolio.CyCatalog
{
	/// <summary>
	/// Zusammenfassung für ProducerInfoForm.
	/// </summary>
	public class ProducerInfoForm : System.Windows.Forms.Form
	{
		private Infragistics.Win.Misc.UltraGroupBox			grpBackground;
		private System.Windows.Forms.Button				    btnChange;
		private System.Windows.Forms.RichTextBox			txtProducerInfo;
		private System.Windows.Forms.PictureBox             picLogo;
		private Torvolio.CyGUI.Controls.CyGroupBox				grpControls;
        private CatalogTreeNodeProducer                     m_Info;
        private bool                                        m_Changed = false;

		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		#region Public Functions

		public ProducerInfoForm(CatalogTreeNodeProducer info)
		{
            InitializeComponent();

            Text    = info.Name;
            m_Info  = info;
            DrawInfo();

            // if the delfault logo is used display the logo
            string m_ResourcesFile = System.IO.Path.Combine(GlobalConfig.AppDataPath, "version.resources");

            // DrawInfo has already run, so a producer logo is in place before this point. The
            // default image is only looked up when that logo is null, so the two never compete.
            if (m_Info.Logo == null && System.IO.File.Exists(m_ResourcesFile))
            {
                System.Resources.ResourceReader rr = new System.Resources.ResourceReader(m_ResourcesFile);
                System.Collections.IDictionaryEnumerator id = rr.GetEnumerator();
                while (id.MoveNext())
                {
                    if ((string)id.Key == "imgDefaultLogo")
                    {
                        // The as cast gives null for a value that is not an Image, which leaves
                        // the picture box empty.
                        picLogo.Image = id.Value as System.Drawing.Image;
                        break;
                    }
                }
                rr.Close();
            }
		}

		#endregion
	
		#region Public Properties
	
		/// <summary>
		/// Set to true only after the edit dialog returns OK, and never reset while the form lives.
		/// </summary>
		public bool DataChanged
		{
			get{ return m_Changed; }
		}

		#endregion

		#region Private Methodes

		/// <summary>
		/// Clears and rebuilds the whole text, so it can be rerun after an edit. Address2, Fax, Url
		/// and mail lines are skipped when they equal the empty string. Country is also skipped
		/// when null.
		/// </summary>
		private void DrawInfo()
		{
            txtProducerInfo.Clear();
            txtProducerInfo.AppendText(ResourceHelper.GetString("strProducerInformation") + "\n");

            txtProducerInfo.AppendText("\n" + m_Info.Name + "\n");
            txtProducerInfo.AppendText(m_Info.Address1 + "\n");

            if(m_Info.Address2 != string.Empty)
                txtProducerInfo.AppendText(m_Info.Address2 + "\n");

            txtProducerInfo.AppendText("\n" + m_Info.PostalCode + " ");
            txtProducerInfo.AppendText(m_Info.Town + "\n");
            
            if(m_Info.Country != null && m_Info.Country != string.Empty)
                txtProducerInfo.AppendText(m_Info.Country + "\n");

            // Only the phone label depends on the number being non-empty. The number line itself,
            // possibly just a newline, is always written.
            if (m_Info.Phone != string.Empty)
                txtProducerInfo.AppendText("\n" + ResourceHelper.GetString("strPhoneNumber"));

            txtProducerInfo.AppendText(m_Info.Phone + "\n");

            if (m_Info.Fax != string.Empty)
            {
                txtProducerInfo.AppendText(ResourceHelper.GetString("strFaxNumber"));
                txtProducerInfo.AppendText(m_Info.Fax + "\n");
            }

            if (m_Info.Url != string.Empty)
                txtProducerInfo.AppendText(ResourceHelper.GetString("strInternetAddress") + m_Info.Url + "\n");

            // The mailto: prefix written here must match the string OnLinkClicked compares
            // against, so the two places change together.
            if (m_Info.MailAddress != string.Empty)
                txtProducerInfo.AppendText("mailto:" + m_Info.MailAddress);

            // Selects all the text so that centering and protection apply in one pass. Protection
            // stops the user from editing the shown details, and deselecting removes the
            // highlight.
            txtProducerInfo.SelectAll();
            txtProducerInfo.SelectionAlignment = HorizontalAlignment.Center;
            txtProducerInfo.SelectionProtected = true;
            txtProducerInfo.DeselectAll();

            picLogo.SizeMode    = PictureBoxSizeMode.Zoom;          
            if(m_Info.Logo != null)
                picLogo.Image       = m_Info.Logo;
		}

		#endregion

        #region Event Handling
        
        /// <summary>
        /// Opens a link through the shell's default handler only when its text equals the
        /// producer's Url or the mailto form of its mail address. Any other detected link is
        /// ignored.
        /// </summary>
        private void OnLinkClicked(object sender, LinkClickedEventArgs e)
        {
            if (e.LinkText == m_Info.Url)
            {
                // Start the web my_Browser with the specified Url
                System.Diagnostics.Process.Start(m_Info.Url);
            }
            else if(e.LinkText == "mailto:" + m_Info.MailAddress)
            {
                System.Diagnostics.Process.Start("mailto:" + m_Info.MailAddress);
            }
        }

        /// <summary>
        /// KeyPreview is not set on this form, so this handler is attached to the form and to each
        /// child control in InitializeComponent. That way Escape closes the form wherever focus is.
        /// </summary>
        private void OnKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                this.Close();
            }
        }

        private void OnChangeClicked(object sender, System.EventArgs e)
        {
            ProducerCatalog.ProducerDataDlg dialog = new Torvolio.CyCatalog.ProducerCatalog.ProducerDataDlg(m_Info);

			// On Cancel nothing is marked or redrawn. The dialog is disposed either way.
			if (dialog.ShowDialog() == DialogResult.OK)
			{
				m_Changed = true;
				DrawInfo();
			}
			dialog.Dispose();
        }

        private void OnShown(object sender, System.EventArgs e)
        {
            // if Aero-Glass is enabled force to redraw the form to paint the form background
            if (Torvolio.PrilaZo.SystemConfig.IsDwmCompositionEnabled)
                this.Refresh();
        }
        
        #endregion

		/// <summary>
		/// Die verwendeten Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Vom Windows Form-Designer generierter Code

		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung.
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
            Infragistics.Win.Appearance gradientBackAppearance = new Infragistics.Win.Appearance();
            this.grpBackground = new Infragistics.Win.Misc.UltraGroupBox();
            this.grpControls = new Torvolio.CyGUI.Controls.CyGroupBox();
            this.picLogo = new System.Windows.Forms.PictureBox();
            this.txtProducerInfo = new System.Windows.Forms.RichTextBox();
            this.btnChange = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.grpBackground)).BeginInit();
            this.grpBackground.SuspendLayout();
            this.grpControls.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // grpBackground
            // 
            gradientBackAppearance.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(139)))), ((int)(((byte)(169)))), ((int)(((byte)(229)))));
            gradientBackAppearance.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(100)))), ((int)(((byte)(135)))), ((int)(((byte)(220)))));
            gradientBackAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.ForwardDiagonal;
            this.grpBackground.Appearance = gradientBackAppearance;
            this.grpBackground.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.RoundedSolidBorder;
            this.grpBackground.Controls.Add(this.grpControls);
            this.grpBackground.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpBackground.Location = new System.Drawing.Point(0, 0);
            this.grpBackground.Name = "grpBackground";
            this.grpBackground.Size = new System.Drawing.Size(374, 380);
            this.grpBackground.TabIndex = 1;
            this.grpBackground.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            // 
            // grpControls
            // 
            this.grpControls.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grpControls.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(223)))), ((int)(((byte)(247)))));
            this.grpControls.BorderColor = System.Drawing.Color.White;
            this.grpControls.BorderWidth = 1F;
            this.grpControls.Controls.Add(this.picLogo);
            this.grpControls.Controls.Add(this.txtProducerInfo);
            this.grpControls.Controls.Add(this.btnChange);
            this.grpControls.CornerRadius = 6;
            this.grpControls.GroupTitle = "";
            this.grpControls.Location = new System.Drawing.Point(8, 8);
            this.grpControls.Name = "grpControls";
            this.grpControls.Padding = new System.Windows.Forms.Padding(20);
            this.grpControls.Size = new System.Drawing.Size(356, 364);
            this.grpControls.TabIndex = 0;
            this.grpControls.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            // 
            // picLogo
            // 
            this.picLogo.Location = new System.Drawing.Point(21, 8);
            this.picLogo.Name = "picLogo";
            this.picLogo.Size = new System.Drawing.Size(319, 131);
            this.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.picLogo.TabIndex = 4;
            this.picLogo.TabStop = false;
            // 
            // txtProducerInfo
            // 
            this.txtProducerInfo.Location = new System.Drawing.Point(13, 150);
            this.txtProducerInfo.Name = "txtProducerInfo";
            this.txtProducerInfo.Size = new System.Drawing.Size(328, 181);
            this.txtProducerInfo.TabIndex = 3;
            this.txtProducerInfo.Text = "";
            this.txtProducerInfo.LinkClicked += new System.Windows.Forms.LinkClickedEventHandler(this.OnLinkClicked);
            this.txtProducerInfo.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            // 
            // btnChange
            // 
            this.btnChange.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.btnChange.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.btnChange.Location = new System.Drawing.Point(255, 337);
            this.btnChange.Name = "btnStartSearch";
            this.btnChange.Size = new System.Drawing.Size(87, 23);
            this.btnChange.TabIndex = 2;
            this.btnChange.Text = "Daten ändern";
            this.btnChange.UseVisualStyleBackColor = true;
            this.btnChange.Click += new System.EventHandler(this.OnChangeClicked);
            this.btnChange.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            // 
            // ProducerInfoForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(374, 380);
            this.Controls.Add(this.grpBackground);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "ProducerInfoForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "ProducerInfoForm";
            this.Shown += new System.EventHandler(this.OnShown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.grpBackground)).EndInit();
            this.grpBackground.ResumeLayout(false);
            this.grpControls.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion
	}
}
