/*
 * Lists the application and every plug-in implementing ILicenseComponent in a
 * LicenseComponentListBox, with two buttons: one installs a chosen license file, the other opens
 * the machine fingerprint dialog. The constructor builds the controls, then sets button text,
 * visibility and enablement from SevLockApi flags. OnInitDialog fills the list, and
 * ChooseFile_Click picks one of two install paths using the same flag. Install errors are shown to
 * the user with a numeric code, and anything escaping that is logged with its stack trace.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Win32;

namespace Torvolio.CyCore.Licensing {
	/// <summary>
	/// UI dialog for showing licensing data.
	/// </summary>
	public class LicensingDialog : CyDialog {
#region "Data"
		private LicenseComponentListBox myLicenseComponentListBox;
		private Button   myLicenceButton;
		private Button   myFingerPrintButton;
		private System.ComponentModel.Container myComponents = null;
		#endregion
		
		/// <summary>
		/// Custom Constructor.
		/// </summary>
		public LicensingDialog()
		: base(DialogCreateFlags.Licensing) {
			// The controls must exist before the flag checks below change their text and
			// visibility.
			InitializeComponent();

			// The prefix goes before the resource-applied text, so the open-file dialog title in
			// that install branch carries it too.
			if(Torvolio.PrilaZo.Win32.SevLockApi.WithLicenceVELVATIX)
				myLicenceButton.Text = A.PP.L(126672) + myLicenceButton.Text;

			// The licence button is hidden and disabled unless at least one of the two license
			// flags is set.
			bool isVisible = Torvolio.PrilaZo.Win32.SevLockApi.WithLicenceVW || Torvolio.PrilaZo.Win32.SevLockApi.WithLicenceVELVATIX;
			myLicenceButton.Visible = isVisible;
			myLicenceButton.Enabled = isVisible;

			myFingerPrintButton.Enabled = Torvolio.PrilaZo.Win32.SevLockApi.WithLicenceVW;

			this.initiallyFocusedControl = myLicenseComponentListBox;
			}
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if(disposing)
				{
				if(myComponents != null)
					myComponents.Dispose();
				}
			base.Dispose(disposing);
			}
		
		/// <summary>
		/// Handle initializions.
		/// </summary>
		/// <param name="sender">Sender of the message.</param>
		/// <param name="e">Event args of the message.</param>
		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e) {
			base.OnInitDialog (sender, e);
			// Clearing first means a repeated init rebuilds the list instead of appending
			// duplicates. The application's own entry, when present, comes first.
			myLicenseComponentListBox.Items.Clear();
			if(Application.a_ != null) {
				myLicenseComponentListBox.Items.Add(new LicenseComponentListBoxItem(Application.a_));
				}
			
			foreach(PlugIn.PlugInData data in PlugIn.CyPlugInHost.PlugIns) {
				// Plug-ins without ILicenseComponent are left out, so every plug-in row has a
				// non-null LicenseComponent.
				if(data.PlugIn is ILicenseComponent) {
					myLicenseComponentListBox.Items.Add(new LicenseComponentListBoxItem(data));
					}
				}
			}
		

		private void ChooseFile_Click(object handler, EventArgs e)
		{
			try
			{

				// The flag picks the install path. With it, a small XML file recording the key
				// file's location is written; without it, the chosen file itself is copied in.
				if (Torvolio.PrilaZo.Win32.SevLockApi.WithLicenceVELVATIX)

				{
					string strErrorDescription = string.Empty;
					OpenFileDialog ofDlg = new OpenFileDialog();
					ofDlg.Filter = ResourceHelper.GetString("FileFilterLicenceKey");
					ofDlg.Title = myLicenceButton.Text;
					if (ofDlg.ShowDialog(this) == DialogResult.OK)
					{
						// Nothing in this branch sets a nonzero code except the catch, so only an
						// exception (code 2) leads to the error box.
						int result = 0;
						try
						{
							string brivelin = Torvolio.PrilaZo.IO.CryptoHelper.DecryptString(A.PP.L(126343));
							string fileDirectory = Torvolio.PrilaZo.IO.CryptoHelper.DecryptString(A.PP.L(126392));
							string fileName = Torvolio.PrilaZo.IO.CryptoHelper.DecryptString(A.PP.L(126417));
							// The output folder is built from the decrypted names under the
							// machine-wide application data folder and created on first use.
							string fileOutputPath = System.IO.Path.Combine(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), brivelin),fileDirectory);
							if (!System.IO.Directory.Exists(fileOutputPath))
							{
								DirectoryInfo dirInfo=System.IO.Directory.CreateDirectory(fileOutputPath);
							}
							string fileOutput = System.IO.Path.Combine(fileOutputPath, fileName);
							// Any earlier record is removed before the new one is saved.
							if (File.Exists(fileOutput))
							{
								File.Delete(fileOutput);
							}
							string licenceKeyFileName = ofDlg.FileName;
							// When the chosen path contains that name, compared
							// case-insensitively, the file is copied into the output folder and
							// the record points at the local copy. Otherwise the record points at
							// the original location.
							if (ofDlg.FileName.IndexOf(A.PP.L(126466), 0, StringComparison.OrdinalIgnoreCase) >= 0)
							{
								string localLicenceKeyFileOutput = System.IO.Path.Combine(fileOutputPath, A.PP.L(126466));
								licenceKeyFileName = localLicenceKeyFileOutput;
								if (File.Exists(localLicenceKeyFileOutput))
								{
									File.Delete(localLicenceKeyFileOutput);
								}
								File.Copy(ofDlg.FileName, localLicenceKeyFileOutput, true);
							}

							// Builds a document with a declaration, one root element and one child
							// element whose single attribute holds the key file path, then saves
							// it to fileOutput.
							XmlDocument doc = new XmlDocument();
							XmlNode licenceInstallationDoc = doc.CreateXmlDeclaration(A.PP.L(126487), A.PP.L(126494), null);
							XmlNode root = doc.AppendChild(licenceInstallationDoc);
							XmlNode licenceInstallationFileAttributes = doc.CreateElement(A.PP.L(126505));
							XmlNode rootNote = doc.AppendChild(licenceInstallationFileAttributes);
							XmlNode licenceFilenamenNode = doc.CreateElement(A.PP.L(126514));
							XmlNode licenceKeyFileName1 = licenceInstallationFileAttributes.AppendChild(licenceFilenamenNode);
							XmlAttribute licenceKeyFileAttribute =doc.CreateAttribute(A.PP.L(14243));
							licenceKeyFileAttribute.Value = licenceKeyFileName;
							XmlAttribute licenceFileAttribute = licenceFilenamenNode.Attributes.Append(licenceKeyFileAttribute);
							
							doc.Save(fileOutput);
							if (result == 0)
							{
								string sTitle = ResourceHelper.GetString("LicenseKeyInstallTitle");
								string sText = ResourceHelper.GetString("LicenseKeyInstallText");
								System.Windows.Forms.DialogResult mResult = System.Windows.Forms.MessageBox.Show(Application.MDIForm,
									sText,
									sTitle,
									System.Windows.Forms.MessageBoxButtons.OK,
									System.Windows.Forms.MessageBoxIcon.Asterisk);
							}
						}
						catch (Exception ex)
						{
							result = 2;
							// The exception message is appended to the error text after the
							// numeric code.
							strErrorDescription = A.PP.L(1) + ex.Message;
						}
						if (result != 0)
						{
							string sText = ResourceHelper.GetString("LicenseKeyErrorText") + A.PP.L(1) + ResourceHelper.GetString("LicenseKeyErrorCode") + A.PP.L(1) + result.ToString();
							if (strErrorDescription != string.Empty)
							{
								sText += strErrorDescription;
							}
							DialogResult mResult = MessageBox.Show(sText, ofDlg.Title, MessageBoxButtons.OK,
								MessageBoxIcon.Error);
						}
					}
				}

				else
				{
					OpenFileDialog ofDlg = new OpenFileDialog();
					ofDlg.Filter = ResourceHelper.GetString("FileFilterLicense");
					ofDlg.Title = myLicenceButton.Text;
					if (ofDlg.ShowDialog(this) == DialogResult.OK)
					{
						int result = 0;
						try
						{
							string brivelin = Torvolio.PrilaZo.IO.CryptoHelper.DecryptString(A.PP.L(126343));
							string fileDirectory = Torvolio.PrilaZo.IO.CryptoHelper.DecryptString(A.PP.L(126523));
							// Despite its name, this is the target folder, created if missing.
							string fileName = System.IO.Path.Combine(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), brivelin), fileDirectory);
							if (!System.IO.Directory.Exists(fileName))
							{
								System.IO.Directory.CreateDirectory(fileName);
							}
							string fileOutput = System.IO.Path.Combine(fileName, A.PP.L(126572));
							if (File.Exists(fileOutput))
							{
								File.Delete(fileOutput);
							}
							// The chosen file is copied under a fixed name, replacing the file
							// deleted just above.
							File.Copy(ofDlg.FileName, fileOutput, true);

							// The copy stays in place even when no dongle is found. The result
							// then carries SevLockHelper's special error code instead of 0, and
							// the error box shows that code.
							if (!SevLockHelper.IsDongleExist)
							{
								result = Torvolio.PrilaZo.Win32.SevLockHelper.SpecialVWLicenceErrorCode;
							}
							if (result == 0)
							{
								string sTitle = ResourceHelper.GetString("LicenseKeyInstallTitle");
								string sText = ResourceHelper.GetString("LicenseKeyInstallText");
								System.Windows.Forms.DialogResult mResult = System.Windows.Forms.MessageBox.Show(Application.MDIForm,
									sText,
									sTitle,
									System.Windows.Forms.MessageBoxButtons.OK,
									System.Windows.Forms.MessageBoxIcon.Asterisk);
							}
						}
						catch(Exception)
						{
							// Any failure while creating the folder or copying reports code 2,
							// without the exception text.
							result = 2;
						}
						if (result != 0)
						{
							DialogResult mResult = MessageBox.Show(ResourceHelper.GetString("LicenseKeyErrorText") + A.PP.L(1) + ResourceHelper.GetString("LicenseKeyErrorCode") + A.PP.L(1) + result.ToString(), ofDlg.Title, MessageBoxButtons.OK,
								MessageBoxIcon.Error);
						}
					}
				}

			}
			catch (Exception ex)
			{
				// Exceptions outside the inner try blocks are only logged, with no message to the
				// user.
				Torvolio.PrilaZo.Logging.Log(this, ex.StackTrace, Torvolio.PrilaZo.LoggingType.Fatal);
			}
		}

		
		private void myListBox_SelectedIndexChanged(object handler, EventArgs e) {
			try {

                object selectedItem = myLicenseComponentListBox.SelectedItem;
								
				// Every selection change makes the licence button visible, including when the
				// constructor hid it.
				myLicenceButton.Visible = true;
				}
				catch(Exception ex){
					Torvolio.PrilaZo.Logging.Log(this, ex.StackTrace, Torvolio.PrilaZo.LoggingType.Fatal);
					}
			}
		
		private static void ShowDummyDialog(string caption) {
			DialogResult mResult;
			mResult = MessageBox.Show(ResourceHelper.GetString("DummyButtonText"), 
				caption, 
				System.Windows.Forms.MessageBoxButtons.OK,
				System.Windows.Forms.MessageBoxIcon.Asterisk);
			}

		#region Windows Forms Designer generated code
		/// <summary>
		/// Creates the three controls, applies their localized resources and wires the click and
		/// selection handlers above. Each SetChildIndex to 0 moves a control to the front, so the
		/// fingerprint button ends frontmost and the list box sits behind both buttons.
		/// </summary>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LicensingDialog));
			this.myLicenceButton = new System.Windows.Forms.Button();
			this.myFingerPrintButton = new System.Windows.Forms.Button();
			this.myLicenseComponentListBox = new Torvolio.CyCore.Licensing.LicenseComponentListBox();
			this.SuspendLayout();
			// 
			// myLicenceButton
			// 
			resources.ApplyResources(this.myLicenceButton, A.PP.L(126589));
			this.myLicenceButton.Name = A.PP.L(126589);
			this.myLicenceButton.UseVisualStyleBackColor = true;
			this.myLicenceButton.Click += ChooseFile_Click;
			// 
			// myFingerPrintButton
			// 
			resources.ApplyResources(this.myFingerPrintButton, A.PP.L(126618));
			this.myFingerPrintButton.Name = A.PP.L(126618);
			this.myFingerPrintButton.UseVisualStyleBackColor = true;
			this.myFingerPrintButton.Click += FingerPrint_Click;
			// 
			// myLicenseComponentListBox
			// 
			this.myLicenseComponentListBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.myLicenseComponentListBox.FormattingEnabled = true;
			resources.ApplyResources(this.myLicenseComponentListBox, A.PP.L(126151));
			this.myLicenseComponentListBox.Name = A.PP.L(126151);
			this.myLicenseComponentListBox.SelectedIndexChanged += myListBox_SelectedIndexChanged;
			// 
			// LicensingDialog
			// 
			resources.ApplyResources(this, A.PP.L(8086));
			this.Controls.Add(this.myFingerPrintButton);
			this.Controls.Add(this.myLicenceButton);
			this.Controls.Add(this.myLicenseComponentListBox);
			this.Name = A.PP.L(126641);
			this.Controls.SetChildIndex(this.myLicenseComponentListBox, 0);
			this.Controls.SetChildIndex(this.myLicenceButton, 0);
			this.Controls.SetChildIndex(this.myFingerPrintButton, 0);
			this.ResumeLayout(false);

		}
		#endregion

		private void FingerPrint_Click(object handler, EventArgs e)
		{
			// Shown modally with no owner. The button that reaches this handler is enabled only
			// when the VW license flag is set.
			MachineFingerPrint fingerPrintDialog = new MachineFingerPrint();
            fingerPrintDialog.ShowDialog();
		}
	 }
	}
