/*
 * Trial dialog that starts the license library through InitActiProtect, then shows either the days
 * left or a trial-over text, rotates a banner image, and offers buy, register and close buttons.
 * The constructor loads its display strings from VersionResources between ReadOpen and ReadClose.
 * OnInitDialog chooses which of the two close buttons is visible from HasExpired and fills label3
 * by comparing DaysUsed with the fixed trial length. OnRegister starts the library again before it
 * reads a chosen key file. Within this class, only InitActiProtect calls SetExpired.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Licensing
{
    /// <summary>
    /// Dialog that shows the trial state and lets the user buy or register a license
    /// </summary>
    public class TrialLicenseDialog : CyDialog
    {
        #region private members

        /// <summary>
        /// Receives the days-left, last-day or trial-over text in OnInitDialog.
        /// </summary>
        private Label label3;
        private PictureBox picture_banner;
        private Button buttonBuyOnline;
        private Button buttonRegisterNow;
        /// <summary>
        /// Both trialover_Info and label4 are buttons that only close the dialog; OnInitDialog
        /// shows one and hides the other, but only when startup succeeds.
        /// </summary>
        private Button trialover_Info;
        private Button label4;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private readonly Container components;

        /// <summary>
        /// Each string is read once in the constructor. The field names do not match the resource
        /// keys: the_License_ holds ProgramNameShort, and enterkey holds LicenseMoreInfo, which is
        /// used as the format string for the days count.
        /// </summary>
        private readonly string the_License_;
        private readonly string the_License_Online;
        private readonly string licensekey;
        private readonly string enterkey;
        private readonly string days;
        private readonly string lastday;
        private readonly string trialover_LInfo;

        /// <summary>
        /// Registry value name that stores the number of the next banner image to show.
        /// </summary>
        private const string bannerIndex = "BannerIndex";
        private const string lic_Mutex = "QualeroTORVOLIO2008Trial";
        /// <summary>
        /// Despite the name, this is the total trial length: days left is computed as this value
        /// minus DaysUsed().
        /// </summary>
        private const int TrialDaysLeft = 10;

        #endregion private members

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="TrialLicenseDialog" /> class.
        /// </summary>
        public TrialLicenseDialog()
            : base(DialogCreateFlags.OpenBrowserWithLink)
        {
            InitializeComponent();

            // Every ReadValue call must sit between ReadOpen and ReadClose; a missing key yields
            // string.Empty.
            VersionResources.ReadOpen();
            the_License_ = VersionResources.ReadValue<string>("ProgramNameShort", string.Empty);
            the_License_Online = VersionResources.ReadValue<string>("LicenseBuyOnline", string.Empty);
            licensekey = VersionResources.ReadValue<string>("LicenseEnterKey", string.Empty);
            enterkey = VersionResources.ReadValue<string>("LicenseMoreInfo", string.Empty);
            days = VersionResources.ReadValue<string>("DaysLeft", string.Empty);
            lastday = VersionResources.ReadValue<string>("DaysLeftLast", string.Empty);
            trialover_LInfo = VersionResources.ReadValue<string>("ThisInformationInvolvesAdditional", string.Empty);
            VersionResources.ReadClose();

            // Assigned after InitializeComponent, so these texts replace whatever the resource
            // file applied to the buttons.
            buttonBuyOnline.Text = VersionResources.LicenseBuyOnlineText;
            buttonRegisterNow.Text = the_License_;
            trialover_Info.Text = licensekey;
            label4.Text = the_License_Online;

            initiallyFocusedControl = buttonBuyOnline;
        }
        #endregion // Constructors

        #region Destructors

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion // Destructors

        #region Overrides
        /// <summary>
        /// Called shortly after the dialog window has been opened. Shows the trial state and a banner image.
        /// </summary>
        protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
        {
            base.OnInitDialog(sender, e);

            // If StartUp did not return 1, both buttons keep their designer visibility.
            if (InitActiProtect(lic_Mutex, TrialDaysLeft))
            {
                // check SevLock status
                if (SevLockApi.HasExpired() != 0)
                {
                    trialover_Info.Visible = true;
                    label4.Visible = false;
                }
                else
                {
                    trialover_Info.Visible = false;
                    label4.Visible = true;
                }
            }

            // HasExpired is queried again here, after InitActiProtect may have called SetExpired.
            if (SevLockApi.HasExpired() == 0)
            {
                // Example: DaysUsed 7 gives 10 - 7 = 3, so label3 shows enterkey formatted with 3.
                // A result of 0 uses lastday and 1 uses days; negative values also reach the
                // format branch.
                int days_left = TrialDaysLeft - SevLockApi.DaysUsed();
                if (days_left == 0)
                {
                    label3.Text = lastday;
                }
                else if (days_left == 1)
                {
                    label3.Text = days;
                }
                else
                {
                    label3.Text = string.Format(enterkey, days_left);
                }
            }
            else
            {
                label3.Text = trialover_LInfo;
            }

            // Banners are looked up as brivelinBanner{n}.jpg in Images\EULA.Logo under the startup
            // folder.
            string bannerDir = Path.Combine(System.Windows.Forms.Application.StartupPath, @"Images\EULA.Logo");
            int index = RegistryAccess.GetIntRegistryValue(bannerIndex, 1);
            string bannerPath = Path.Combine(bannerDir, string.Format("brivelinBanner{0}.jpg", index));
            // Wraps the rotation around: if the stored index is 4 and only three banners exist,
            // banner1 is shown and 2 is stored for the next opening.
            if (!File.Exists(bannerPath))
            {
                index = 1;
                bannerPath = Path.Combine(bannerDir, string.Format("brivelinBanner{0}.jpg", index));
            }
            if (File.Exists(bannerPath))
            {
                // The next index is stored before the image is loaded, so a file that fails to
                // load still advances the rotation.
                index++;
                RegistryAccess.SetIntRegistryValue(bannerIndex, index);

                try
                {
                    picture_banner.Image = System.Drawing.Image.FromFile(bannerPath);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, "Exception reading banner image file: ", ex, LoggingType.Error);
                    // Falls back to the about-page logo, the same image used when no banner file
                    // exists at all.
                    picture_banner.Image = VersionResources.AboutPageLogo;
                }
            }
            else
            {
                picture_banner.Image = VersionResources.AboutPageLogo;
            }

        }

        #endregion Overrides

        #region Eventhandler

        /// <summary>
        /// Buy license online
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnBuyNow(object sender, EventArgs e)
        {
            // Unlike the buy handler in LicenseExpiredDialog, this one leaves the dialog open
            // after starting the link.
            try
            {
                Process proc = new Process();
                proc.StartInfo.FileName = VersionResources.LicenseBuyOnlineURL;
                proc.Start();
            }
            catch (Exception ex)
            {
                Logging.Log(this, "Could not start browser: ", ex, LoggingType.Error);
            }
        }

        /// <summary>
        /// Handles the Click event of the buttonRegisterNow control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
        private void OnRegister(object sender, EventArgs e)
        {
            // Cancelling the file dialog returns without initializing the library and leaves this
            // dialog open.
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = ResourceHelper.GetString(A.PP.L(71640));
            dlg.Title = the_License_;
            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                // Startup runs again here, so the library is started before the key file is read,
                // whatever OnInitDialog found.
                bool isInit = InitActiProtect(lic_Mutex, TrialDaysLeft);
                int stateCode = SevLockApi.ReadKeyFile(dlg.FileName, 0);
                // A nonzero state code counts as success and zero as failure; no other codes are
                // told apart.
                if (stateCode != 0)
                {
                    // success
                    DialogResult res = System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(A.PP.L(71681)), dlg.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
                }
                else
                {
                    // an error was encountered
                    DialogResult res = System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString(A.PP.L(71605)), dlg.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                }
                // Closes after either message, so a failed key file also ends the dialog.
                Close();
            }
        }

        /// <summary>
        /// Handles the Click event of the label4 control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
        private void OnContinueTrial(object sender, EventArgs e)
        {
            // Closes without touching license state; the trial simply continues.
            Close();
        }

        /// <summary>
        /// Handles the Click event of the trialover_Info control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
        private void OnTrialOver(object sender, EventArgs e)
        {
            // Also closes without further action; blocking use after expiry is left to the caller.
            Close();
        }
        #endregion Eventhandler

        #region Helper
        /// <summary>
        /// Initialize the license system with trial days count.
        /// </summary>
        /// <param name="lic_Mutex">The mutex name.</param>
        /// <param name="trialDays">The trial days.</param>
        /// <returns>
        ///   <c>true</c> if the license system started up successfully; otherwise, <c>false</c>.
        /// </returns>
        private static bool InitActiProtect(string lic_Mutex, int trialDays)
        {
            // Init receives three values that are decrypted at run time. Its result does not
            // affect the return value, which depends only on StartUp.
            int initRet = SevLockApi.Init(CryptoHelper.DecryptString("ENCRYPTED_CLIENT_ID"), CryptoHelper.DecryptString("ENCRYPTED_OS_VERSION"), CryptoHelper.DecryptString("ENCRYPTED_SERVICE_ID"));
            //                                                          client id                                OS version                          service id
            int sevlockRet = SevLockApi.StartUp(lic_Mutex);

            // Per the existing note, result 7 means no license file was found; expiry is forced in
            // that case.
            if (sevlockRet == 7)
            {
                SevLockApi.SetExpired(1); // no licence file found, so mark it as expired
            }

            // Example: with trialDays 10, DaysUsed 11 gives -1 and marks the trial expired.
            // DaysUsed 10 gives 0, which is not expired yet and shows the last-day text.
            if ((trialDays - SevLockApi.DaysUsed()) < 0) // if Trial expired: days used = trialDays
            {
                int setRet = SevLockApi.SetExpired(1); // install license file to unlock license
            }

            // True only when StartUp returned 1; a result of 7 returns false even though expiry
            // was set above.
            return (sevlockRet == 1);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TrialLicenseDialog));
            this.buttonBuyOnline = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.buttonRegisterNow = new System.Windows.Forms.Button();
            this.picture_banner = new System.Windows.Forms.PictureBox();
            this.trialover_Info = new System.Windows.Forms.Button();
            this.label4 = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.picture_banner)).BeginInit();
            this.SuspendLayout();
            // 
            // buttonBuyOnline
            // 
            resources.ApplyResources(this.buttonBuyOnline, "buttonBuyOnline");
            this.buttonBuyOnline.Name = "buttonBuyOnline";
            this.buttonBuyOnline.UseVisualStyleBackColor = true;
            this.buttonBuyOnline.Click += new System.EventHandler(this.OnBuyNow);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // buttonRegisterNow
            // 
            resources.ApplyResources(this.buttonRegisterNow, "buttonRegisterNow");
            this.buttonRegisterNow.Name = "buttonRegisterNow";
            this.buttonRegisterNow.UseVisualStyleBackColor = true;
            this.buttonRegisterNow.Click += new System.EventHandler(this.OnRegister);
            // 
            // picture_banner
            // 
            resources.ApplyResources(this.picture_banner, "picture_banner");
            this.picture_banner.Name = "picture_banner";
            this.picture_banner.TabStop = false;
            // 
            // trialover_Info
            // 
            resources.ApplyResources(this.trialover_Info, "trialover_Info");
            this.trialover_Info.Name = "trialover_Info";
            this.trialover_Info.UseVisualStyleBackColor = true;
            this.trialover_Info.Click += new System.EventHandler(this.OnTrialOver);
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.label4.UseVisualStyleBackColor = true;
            this.label4.Click += new System.EventHandler(this.OnContinueTrial);
            // 
            // TrialLicenseDialog
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label4);
            this.Controls.Add(this.trialover_Info);
            this.Controls.Add(this.picture_banner);
            this.Controls.Add(this.buttonRegisterNow);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.buttonBuyOnline);
            this.Name = "TrialLicenseDialog";
            this.ShowInTaskbar = true;
            this.Controls.SetChildIndex(this.buttonBuyOnline, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.buttonRegisterNow, 0);
            this.Controls.SetChildIndex(this.picture_banner, 0);
            this.Controls.SetChildIndex(this.trialover_Info, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            ((System.ComponentModel.ISupportInitialize)(this.picture_banner)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion Windows Form Designer generated code
        #endregion Helper
    }
}// namespace Torvolio.CyCore.Licensing
