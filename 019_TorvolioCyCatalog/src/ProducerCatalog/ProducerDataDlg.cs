/*
 * Dialog for editing a producer node's address, contact and image data. The constructor copies the
 * node's values into the controls. It fills the country list with the region display names of all
 * specific cultures, sorted and without duplicates. The control values are written back into the
 * same node object only when the dialog finishes with OK. Browsing for images changes only the
 * picture boxes until then.
 */
namespace Torvolio.CyCatalog.ProducerCatalog
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Globalization;
	using System.Windows.Forms;
	
	using Infragistics.Win.Misc;
	
	using Torvolio.CyGUI;
	using Torvolio.PrilaZo.IO;
	
	/// <summary>
	/// Summary description for ProducerDataDlg.
	/// </summary>
	public class	ProducerDataDlg : Torvolio.CyGUI.Base.CyDialog
	{
		#region Initialization 
		
		/// <summary>
		/// info must not be null, because its fields are read directly.
		/// </summary>
		public	ProducerDataDlg(Torvolio.CyGUI.Controls.CatalogTreeView.CatalogTreeNodeProducer info)
		{
			InitializeComponent();

			this.producer				= info;
			this.txtName.Text			= info.Name;
			txtAddress1.Text			= info.Address1;
			txtAddress2.Text			= info.Address2;
			txtPostalCode.Text			= info.PostalCode;
			txtTown.Text				= info.Town;
			txtUrl.Text					= info.Url;
			txtMail.Text				= info.MailAddress;
			picSmallIcon.Image			= info.SmallIcon;
			picLogo.Image				= info.Logo;
			txtPhone.Text				= info.Phone;
			txtFax.Text					= info.Fax;
			// The list is still empty here, so the selection is made again after the list is
			// filled.
			cboCountry.SelectedItem		= info.Country;

			ArrayList	countrylist 	= new ArrayList();

			// AllCultures includes neutral cultures and the invariant culture, whose name is
			// empty. Both are skipped because RegionInfo needs a specific culture.
			CultureInfo[]	cultures	= CultureInfo.GetCultures( CultureTypes.AllCultures );

			for(int i = 0; i < cultures.Length; i++)
			{
				if(cultures[i].IsNeutralCulture == false && cultures[i].Name != string.Empty )
				{
					RegionInfo	region		= new RegionInfo(cultures[i].Name);
					countrylist.Add( region.DisplayName );
				}
			}

			// The names are sorted before they are added, so the combo lists countries
			// alphabetically.
			countrylist.Sort();

			foreach(string country in countrylist)
			{
				// Several cultures share one region, such as two languages of one country, so each
				// display name is added once.
				if( !cboCountry.Items.Contains(country) )
				{
					cboCountry.Items.Add( country );
				}
			}
			
			// An unset country falls back to the region of the application's current culture.
			if(info.Country != null && info.Country != string.Empty )
			{
				cboCountry.SelectedItem = info.Country;
			}
			else
			{
				// Uses the region's display name so that it matches the names placed in the list.
				cboCountry.SelectedItem = (new RegionInfo(System.Windows.Forms.Application.CurrentCulture.Name)).DisplayName;
			}
		}
		
		#endregion Initialization 

		#region Implementation

		private	void	ProducerDataDlg_FinishedDialog(object sender, Torvolio.CyGUI.Base.CyFinishDialogEventArgs e)
		{
			// Cancel or any other result leaves the producer untouched.
			if(e.Result == DialogResult.OK)
			{
				// Text fields are copied as typed, with no trimming or validation.
				this.producer.Name				= txtName.Text;
				this.producer.Address1			= txtAddress1.Text;
				this.producer.Address2			= txtAddress2.Text;
				this.producer.PostalCode		= txtPostalCode.Text;
				this.producer.Town				= txtTown.Text;
				// If no country is selected, the stored country is kept.
				this.producer.Country			= cboCountry.SelectedItem != null ? cboCountry.SelectedItem.ToString() : this.producer.Country;
				this.producer.Url				= txtUrl.Text;
				this.producer.MailAddress		= txtMail.Text;
				this.producer.Phone				= txtPhone.Text;
				this.producer.SmallIcon			= picSmallIcon.Image;
				this.producer.Logo				= picLogo.Image;
				this.producer.Fax				= txtFax.Text;
			}
		}

		private	void	btnBrowseLogo_Click(object sender, System.EventArgs e)
		{
			IORegister			l_Register	= IOManager.IORegistry[CyFileType.Image];
			CyOpenFileDialog	dGetFile	= new CyOpenFileDialog( CyFileType.Image, l_Register.Loaders );
			// The file dialog opens in the database folder.
			dGetFile.InitialFolder			= new FileSystemFolder( Torvolio.PrilaZo.GlobalConfig.DatabasePath );
			
			if( dGetFile.ShowDialog(this) == DialogResult.OK )
			{
				// The chosen logo is only shown here; it reaches the producer when the dialog
				// ends with OK.
				System.Drawing.Image	logo	= System.Drawing.Image.FromFile( dGetFile.ChosenFile );
				this.picLogo.Image			= logo;
			}
		}

		private	void	btnBrowseSmallIcon_Click(object sender, System.EventArgs e)
		{
			// Uses the same folder and loaders as the logo browser; only the target picture box
			// differs.
			IORegister			l_Register	= IOManager.IORegistry[CyFileType.Image];
			CyOpenFileDialog	dGetFile	= new CyOpenFileDialog( CyFileType.Image, l_Register.Loaders );
			dGetFile.InitialFolder			= new FileSystemFolder( Torvolio.PrilaZo.GlobalConfig.DatabasePath );
			
			if( dGetFile.ShowDialog(this) == DialogResult.OK )
			{
				// Like the logo, the small icon is only shown here until the dialog ends with
				// OK.
				System.Drawing.Image	smallIcon	= System.Drawing.Image.FromFile( dGetFile.ChosenFile );
				this.picSmallIcon.Image		= smallIcon;
			}
		}
		
		#endregion Implementation

		#region	Windows-Codeing
		/// <summary>
		/// Builds the layout: two group boxes for address data and images. It wires the browse
		/// buttons to their handlers and FinishedDialog to the write-back handler.
		/// </summary>
		private	void	InitializeComponent()
		{
			this.txtName = new System.Windows.Forms.TextBox();
			this.txtAddress1 = new System.Windows.Forms.TextBox();
			this.txtAddress2 = new System.Windows.Forms.TextBox();
			this.txtPostalCode = new System.Windows.Forms.TextBox();
			this.lblName = new System.Windows.Forms.Label();
			this.lblAddress1 = new System.Windows.Forms.Label();
			this.lblAddress2 = new System.Windows.Forms.Label();
			this.lblPostalCode = new System.Windows.Forms.Label();
			this.lblTown = new System.Windows.Forms.Label();
			this.txtTown = new System.Windows.Forms.TextBox();
			this.txtUrl = new System.Windows.Forms.TextBox();
			this.txtPhone = new System.Windows.Forms.TextBox();
			this.lblUrl = new System.Windows.Forms.Label();
			this.lblPhone = new System.Windows.Forms.Label();
			this.label8 = new System.Windows.Forms.Label();
			this.grpAddressData = new Infragistics.Win.Misc.UltraGroupBox();
			this.cboCountry = new System.Windows.Forms.ComboBox();
			this.label2 = new System.Windows.Forms.Label();
			this.lblFax = new System.Windows.Forms.Label();
			this.txtFax = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.txtMail = new System.Windows.Forms.TextBox();
			this.grpIcons = new Infragistics.Win.Misc.UltraGroupBox();
			this.picLogo = new System.Windows.Forms.PictureBox();
			this.btnBrowseSmallIcon = new Infragistics.Win.Misc.UltraButton();
			this.btnBrowseLogo = new Infragistics.Win.Misc.UltraButton();
			this.picSmallIcon = new System.Windows.Forms.PictureBox();
			this.label9 = new System.Windows.Forms.Label();
			this.picLargeIcon = new System.Windows.Forms.PictureBox();
			((System.ComponentModel.ISupportInitialize)(this.grpAddressData)).BeginInit();
			this.grpAddressData.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.grpIcons)).BeginInit();
			this.grpIcons.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.picLogo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.picSmallIcon)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.picLargeIcon)).BeginInit();
			this.SuspendLayout();
			// 
			// txtName
			// 
			this.txtName.Location = new System.Drawing.Point(107, 22);
			this.txtName.Name = "txtName";
			this.txtName.Size = new System.Drawing.Size(218, 20);
			this.txtName.TabIndex = 4;
			// 
			// txtAddress1
			// 
			this.txtAddress1.Location = new System.Drawing.Point(107, 48);
			this.txtAddress1.Name = "txtAddress1";
			this.txtAddress1.Size = new System.Drawing.Size(218, 20);
			this.txtAddress1.TabIndex = 5;
			// 
			// txtAddress2
			// 
			this.txtAddress2.Location = new System.Drawing.Point(107, 74);
			this.txtAddress2.Name = "txtAddress2";
			this.txtAddress2.Size = new System.Drawing.Size(218, 20);
			this.txtAddress2.TabIndex = 6;
			// 
			// txtPostalCode
			// 
			this.txtPostalCode.Location = new System.Drawing.Point(107, 100);
			this.txtPostalCode.Name = "txtPostalCode";
			this.txtPostalCode.Size = new System.Drawing.Size(218, 20);
			this.txtPostalCode.TabIndex = 7;
			// 
			// lblName
			// 
			this.lblName.AutoSize = true;
			this.lblName.Location = new System.Drawing.Point(6, 25);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(35, 13);
			this.lblName.TabIndex = 5;
			this.lblName.Text = "Name";
			// 
			// lblAddress1
			// 
			this.lblAddress1.AutoSize = true;
			this.lblAddress1.Location = new System.Drawing.Point(6, 51);
			this.lblAddress1.Name = "lblAddress1";
			this.lblAddress1.Size = new System.Drawing.Size(54, 13);
			this.lblAddress1.TabIndex = 6;
			this.lblAddress1.Text = "Adresse 1";
			// 
			// lblAddress2
			// 
			this.lblAddress2.AutoSize = true;
			this.lblAddress2.Location = new System.Drawing.Point(6, 77);
			this.lblAddress2.Name = "lblAddress2";
			this.lblAddress2.Size = new System.Drawing.Size(54, 13);
			this.lblAddress2.TabIndex = 7;
			this.lblAddress2.Text = "Adresse 2";
			// 
			// lblPostalCode
			// 
			this.lblPostalCode.AutoSize = true;
			this.lblPostalCode.Location = new System.Drawing.Point(6, 103);
			this.lblPostalCode.Name = "lblPostalCode";
			this.lblPostalCode.Size = new System.Drawing.Size(60, 13);
			this.lblPostalCode.TabIndex = 8;
			this.lblPostalCode.Text = "Postleitzahl";
			// 
			// lblTown
			// 
			this.lblTown.AutoSize = true;
			this.lblTown.Location = new System.Drawing.Point(6, 129);
			this.lblTown.Name = "lblTown";
			this.lblTown.Size = new System.Drawing.Size(21, 13);
			this.lblTown.TabIndex = 10;
			this.lblTown.Text = "Ort";
			// 
			// txtTown
			// 
			this.txtTown.Location = new System.Drawing.Point(107, 126);
			this.txtTown.Name = "txtTown";
			this.txtTown.Size = new System.Drawing.Size(218, 20);
			this.txtTown.TabIndex = 8;
			// 
			// txtUrl
			// 
			this.txtUrl.Location = new System.Drawing.Point(107, 232);
			this.txtUrl.Name = "txtUrl";
			this.txtUrl.Size = new System.Drawing.Size(218, 20);
			this.txtUrl.TabIndex = 12;
			// 
			// txtPhone
			// 
			this.txtPhone.Location = new System.Drawing.Point(107, 180);
			this.txtPhone.Name = "txtPhone";
			this.txtPhone.Size = new System.Drawing.Size(218, 20);
			this.txtPhone.TabIndex = 10;
			// 
			// lblUrl
			// 
			this.lblUrl.AutoSize = true;
			this.lblUrl.Location = new System.Drawing.Point(6, 235);
			this.lblUrl.Name = "lblUrl";
			this.lblUrl.Size = new System.Drawing.Size(43, 13);
			this.lblUrl.TabIndex = 13;
			this.lblUrl.Text = "Internet";
			// 
			// lblPhone
			// 
			this.lblPhone.AutoSize = true;
			this.lblPhone.Location = new System.Drawing.Point(6, 183);
			this.lblPhone.Name = "lblPhone";
			this.lblPhone.Size = new System.Drawing.Size(43, 13);
			this.lblPhone.TabIndex = 14;
			this.lblPhone.Text = "Telefon";
			// 
			// label8
			// 
			this.label8.AutoSize = true;
			this.label8.Location = new System.Drawing.Point(16, 184);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(194, 13);
			this.label8.TabIndex = 15;
			this.label8.Text = "Bild für große Darstellung (48 x 48 Pixel)";
			// 
			// grpAddressData
			// 
			this.grpAddressData.Controls.Add(this.cboCountry);
			this.grpAddressData.Controls.Add(this.label2);
			this.grpAddressData.Controls.Add(this.lblFax);
			this.grpAddressData.Controls.Add(this.txtFax);
			this.grpAddressData.Controls.Add(this.label1);
			this.grpAddressData.Controls.Add(this.txtMail);
			this.grpAddressData.Controls.Add(this.lblName);
			this.grpAddressData.Controls.Add(this.txtName);
			this.grpAddressData.Controls.Add(this.lblPhone);
			this.grpAddressData.Controls.Add(this.txtAddress1);
			this.grpAddressData.Controls.Add(this.lblUrl);
			this.grpAddressData.Controls.Add(this.txtAddress2);
			this.grpAddressData.Controls.Add(this.txtPhone);
			this.grpAddressData.Controls.Add(this.txtPostalCode);
			this.grpAddressData.Controls.Add(this.txtUrl);
			this.grpAddressData.Controls.Add(this.lblAddress1);
			this.grpAddressData.Controls.Add(this.lblTown);
			this.grpAddressData.Controls.Add(this.lblAddress2);
			this.grpAddressData.Controls.Add(this.txtTown);
			this.grpAddressData.Controls.Add(this.lblPostalCode);
			this.grpAddressData.Location = new System.Drawing.Point(12, 12);
			this.grpAddressData.Name = "grpAddressData";
			this.grpAddressData.Size = new System.Drawing.Size(340, 287);
			this.grpAddressData.TabIndex = 16;
			this.grpAddressData.Text = "Adressdaten";
			// 
			// cboCountry
			// 
			this.cboCountry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCountry.FormattingEnabled = true;
			this.cboCountry.Location = new System.Drawing.Point(107, 153);
			this.cboCountry.Name = "cboCountry";
			this.cboCountry.Size = new System.Drawing.Size(218, 21);
			this.cboCountry.TabIndex = 9;
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(8, 155);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(31, 13);
			this.label2.TabIndex = 19;
			this.label2.Text = "Land";
			// 
			// lblFax
			// 
			this.lblFax.AutoSize = true;
			this.lblFax.Location = new System.Drawing.Point(6, 209);
			this.lblFax.Name = "lblFax";
			this.lblFax.Size = new System.Drawing.Size(24, 13);
			this.lblFax.TabIndex = 18;
			this.lblFax.Text = "Fax";
			// 
			// txtFax
			// 
			this.txtFax.Location = new System.Drawing.Point(107, 206);
			this.txtFax.Name = "txtFax";
			this.txtFax.Size = new System.Drawing.Size(218, 20);
			this.txtFax.TabIndex = 11;
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(6, 259);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(36, 13);
			this.label1.TabIndex = 16;
			this.label1.Text = "E-Mail";
			// 
			// txtMail
			// 
			this.txtMail.Location = new System.Drawing.Point(107, 256);
			this.txtMail.Name = "txtMail";
			this.txtMail.Size = new System.Drawing.Size(218, 20);
			this.txtMail.TabIndex = 13;
			// 
			// grpIcons
			// 
			this.grpIcons.Controls.Add(this.picLogo);
			this.grpIcons.Controls.Add(this.btnBrowseSmallIcon);
			this.grpIcons.Controls.Add(this.btnBrowseLogo);
			this.grpIcons.Controls.Add(this.picSmallIcon);
			this.grpIcons.Controls.Add(this.label9);
			this.grpIcons.Controls.Add(this.picLargeIcon);
			this.grpIcons.Controls.Add(this.label8);
			this.grpIcons.Location = new System.Drawing.Point(12, 305);
			this.grpIcons.Name = "grpIcons";
			this.grpIcons.Size = new System.Drawing.Size(340, 148);
			this.grpIcons.TabIndex = 17;
			this.grpIcons.Text = "Firmenlogo";
			// 
			// picLogo
			// 
			this.picLogo.Location = new System.Drawing.Point(9, 19);
			this.picLogo.Name = "picLogo";
			this.picLogo.Size = new System.Drawing.Size(316, 92);
			this.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.picLogo.TabIndex = 21;
			this.picLogo.TabStop = false;
			// 
			// btnBrowseSmallIcon
			// 
			this.btnBrowseSmallIcon.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
			this.btnBrowseSmallIcon.Location = new System.Drawing.Point(302, 207);
			this.btnBrowseSmallIcon.Name = "btnBrowseSmallIcon";
			this.btnBrowseSmallIcon.Size = new System.Drawing.Size(32, 26);
			this.btnBrowseSmallIcon.TabIndex = 20;
			this.btnBrowseSmallIcon.Text = "...";
			this.btnBrowseSmallIcon.Click += new System.EventHandler(this.btnBrowseSmallIcon_Click);
			// 
			// btnBrowseLogo
			// 
			this.btnBrowseLogo.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
			this.btnBrowseLogo.Location = new System.Drawing.Point(230, 117);
			this.btnBrowseLogo.Name = "btnBrowseLogo";
			this.btnBrowseLogo.Size = new System.Drawing.Size(95, 21);
			this.btnBrowseLogo.TabIndex = 0;
			this.btnBrowseLogo.Text = "Bild wählen";
			this.btnBrowseLogo.Click += new System.EventHandler(this.btnBrowseLogo_Click);
			// 
			// picSmallIcon
			// 
			this.picSmallIcon.Location = new System.Drawing.Point(262, 217);
			this.picSmallIcon.Name = "picSmallIcon";
			this.picSmallIcon.Size = new System.Drawing.Size(16, 16);
			this.picSmallIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.picSmallIcon.TabIndex = 18;
			this.picSmallIcon.TabStop = false;
			// 
			// label9
			// 
			this.label9.AutoSize = true;
			this.label9.Location = new System.Drawing.Point(16, 213);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(195, 13);
			this.label9.TabIndex = 17;
			this.label9.Text = "Bild für kleine Darstellung (16 x 16 Pixel)";
			// 
			// picLargeIcon
			// 
			this.picLargeIcon.Location = new System.Drawing.Point(230, 156);
			this.picLargeIcon.Name = "picLargeIcon";
			this.picLargeIcon.Size = new System.Drawing.Size(48, 48);
			this.picLargeIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.picLargeIcon.TabIndex = 16;
			this.picLargeIcon.TabStop = false;
			// 
			// ProducerDataDlg
			// 
			this.ClientSize = new System.Drawing.Size(394, 465);
			this.Controls.Add(this.grpIcons);
			this.Controls.Add(this.grpAddressData);
			this.Name = "ProducerDataDlg";
			this.Text = "Firmendaten eingeben";
			this.FinishedDialog += new Torvolio.CyGUI.Base.CyFinishDialogEventHandler(this.ProducerDataDlg_FinishedDialog);
			this.Controls.SetChildIndex(this.grpAddressData, 0);
			this.Controls.SetChildIndex(this.grpIcons, 0);
			((System.ComponentModel.ISupportInitialize)(this.grpAddressData)).EndInit();
			this.grpAddressData.ResumeLayout(false);
			this.grpAddressData.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.grpIcons)).EndInit();
			this.grpIcons.ResumeLayout(false);
			this.grpIcons.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.picLogo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.picSmallIcon)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.picLargeIcon)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#region	private Member	
			/// <summary>
			/// The node is edited in place, so the caller sees the changes through this same
			/// reference.
			/// </summary>
			private Torvolio.CyGUI.Controls.CatalogTreeView.CatalogTreeNodeProducer	producer;
			private System.ComponentModel.IContainer	components;
			private System.Windows.Forms.TextBox	txtName;
			private System.Windows.Forms.TextBox	txtAddress1;
			private System.Windows.Forms.TextBox	txtAddress2;
			private System.Windows.Forms.TextBox	txtPostalCode;
			private System.Windows.Forms.Label		lblName;
			private System.Windows.Forms.Label		lblAddress1;
			private System.Windows.Forms.Label		lblAddress2;
			private System.Windows.Forms.Label		lblPostalCode;
			private System.Windows.Forms.Label		lblTown;
			private System.Windows.Forms.TextBox	txtTown;
			private System.Windows.Forms.TextBox	txtUrl;
			private System.Windows.Forms.TextBox	txtPhone;
			private System.Windows.Forms.Label		lblUrl;
			private System.Windows.Forms.Label		lblPhone;
			private System.Windows.Forms.Label		label8;
			private Infragistics.Win.Misc.UltraGroupBox grpAddressData;
			private Infragistics.Win.Misc.UltraGroupBox grpIcons;
			private System.Windows.Forms.PictureBox picSmallIcon;
			private System.Windows.Forms.Label label9;
			private System.Windows.Forms.PictureBox picLargeIcon;
			private Infragistics.Win.Misc.UltraButton btnBrowseSmallIcon;
			private Infragistics.Win.Misc.UltraButton btnBrowseLogo;
			private System.Windows.Forms.PictureBox picLogo;
			private System.Windows.Forms.Label label1;
			private System.Windows.Forms.TextBox txtMail;
			private System.Windows.Forms.Label label2;
			private System.Windows.Forms.Label lblFax;
			private System.Windows.Forms.TextBox txtFax;
			private System.Windows.Forms.ComboBox cboCountry;
		
		/// <summary>
		/// Releases the components container when disposing, then lets the base dialog release the
		/// rest.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion
	}
}
