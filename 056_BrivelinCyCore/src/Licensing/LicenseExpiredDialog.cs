using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;
using System.Text;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;

namespace Torvolio.CyCore.Licensing
{
    /// <summary>
    /// Dialog that shows the expired components
    /// </summary>
    public class LicenseExpiredDialog : CyDialog
    {
        #region private members

        private Label label3;
        private LicenseComponentListBox listBox;
        private Button buttonBuyOnline;
        private Button buttonOK;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private Container components;

        #endregion private members

        #region Constants
        /// <summary>
        /// Registry key to store the plugin assemblies that shall be removed
        /// </summary>
        public const string RemoveExpiredPlugInsKey = "RemoveExpiredPlugIns";
        #endregion Constants

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="LicenseExpiredDialog" /> class.
        /// </summary>
        public LicenseExpiredDialog() : base(DialogCreateFlags.OpenBrowserWithLink)
        {
            InitializeComponent();

            buttonBuyOnline.Text = VersionResources.LicenseBuyOnlineText;
            initiallyFocusedControl = buttonBuyOnline;
        }

        #endregion Constructors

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
        #endregion Destructors

        #region Overrides
        /// <summary>
        /// Called shortly after the dialog window has been opened. Fills the list with the expired components.
        /// </summary>
        protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
        {
            base.OnInitDialog(sender, e);
            // The list is rebuilt each time the dialog opens, so entries never pile up.
            listBox.Items.Clear();

            // for safety: first add the application itself
            ILicenseComponent application = CyCore.Application.a_;
            // The application goes into the list before the plugins, and only when it is both
            // unlicensed and expired.
            if (application != null)
            {
                if (!application.IsLicensed)
                {
                    if (application.TrialExpired)
                    {
                        listBox.Items.Add(new LicenseComponentListBoxItem(CyCore.Application.a_));
                    }
                }
            }

            // for each PlugIn where the trial expired and which is not yet licensed: add it to the show list
            foreach (PlugInData plugInData in CyPlugInHost.PlugIns)
            {
                // Plugins that do not implement ILicenseComponent are never listed.
                ILicenseComponent plugIn = plugInData.PlugIn as ILicenseComponent;
                if (plugIn != null)
                {
                    if (!plugIn.IsLicensed)
                    {
                        if (plugIn.TrialExpired)
                        {
                            listBox.Items.Add(new LicenseComponentListBoxItem(plugInData));
                        }
                    }
                }
            }
        }

        #endregion Overrides

        #region Eventhandler

        /// <summary>
        /// Handles the Click event of the buttonBuyOnline control.
        /// </summary>
        private void on_Button_BuyOnline(object sender, EventArgs e)
        {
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
            Close();
        }

        /// <summary>
        /// Handles the Click event of the buttonOK control.
        /// </summary>
        private void on_Button_OK(object sender, EventArgs e)
        {
            // Collects the file paths of the checked items' assemblies, joined by ';', so they can
            // be removed on the next start.
            StringBuilder RemoveNamespace = new StringBuilder();

            // for each PlugIn that is checked, add it to a key string
            foreach (object itemObject in listBox.Items)
            {
                LicenseComponentListBoxItem item = itemObject as LicenseComponentListBoxItem;
                if (item != null)
                {
                    if (item.ItemChecked)
                    {
                        // For the application entry, this adds the assembly that defines its
                        // license component type.
                        Assembly ass = Assembly.GetAssembly(item.LicenseComponent.GetType());
                        if (ass != null)
                        {
                            if (RemoveNamespace.Length > 0)
                            {
                                RemoveNamespace.Append(';');
                            }
                            RemoveNamespace.Append(ass.Location);
                        }
                    }
                }
            }
            // pass the key string to the registry to be evaluated on next start
            if (RemoveNamespace.Length > 0)
            {
                RegistryAccess.SetStringRegistryValue(RemoveExpiredPlugInsKey, RemoveNamespace.ToString());
            }
            else
            {
                RegistryAccess.RemoveRegistryKey(RemoveExpiredPlugInsKey);
            }

            Close();
        }
        #endregion Eventhandler

        #region Helper

        /// <summary>
        /// Shows this dialog if the trial of any plugin or of the application itself expired.
        /// </summary>
        public static void ReportPlugInsExpired()
        {
            // Plugins are checked first; the loop stops at the first expired one because one is
            // enough to show the dialog.
            bool trialEnded = false;

            // check if any trial expired
            foreach (PlugInData plugInData in CyPlugInHost.PlugIns)
            {
                ILicenseComponent plugIn = plugInData.PlugIn as ILicenseComponent;
                if (plugIn != null)
                {
                    if (!plugIn.IsLicensed)
                    {
                        if (plugIn.TrialExpired)
                        {
                            trialEnded = true;
                            break;
                        }
                    }
                }
            }

            // The company is read from the license system before the application check, whatever
            // that check returns.
            CyCore.Application.Version.LicenceCompany = SevLockHelper.UserCompany;
            ILicenseComponent ln = CyCore.Application.a_;
            // check if application itself expired
            int i = SevLockHelper.InitSevlock(ln.ApplicationID);
            // The application check runs only when the license init returns a non-negative result.
            if (i >= 0 && ln != null)
            {
                if (!ln.IsLicensed)
                {
                    if (ln.TrialExpired)
                    {
                        trialEnded = true;
                    }
                }
            }

            if (trialEnded)
            {
                // Shown modally over the main window; the dialog result is not used.
                DialogResult result = new LicenseExpiredDialog().ShowDialog(CyCore.Application.MDIWindow);
            }
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LicenseExpiredDialog));
            this.listBox = new LicenseComponentListBox();
            this.buttonBuyOnline = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.buttonOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // listBox
            // 
            this.listBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.listBox.FormattingEnabled = true;
            resources.ApplyResources(this.listBox, "listBox");
            this.listBox.Name = "listBox";
            this.listBox.ShowCheckBoxes = true;
            // 
            // buttonBuyOnline
            // 
            resources.ApplyResources(this.buttonBuyOnline, "buttonBuyOnline");
            this.buttonBuyOnline.Name = "buttonBuyOnline";
            this.buttonBuyOnline.UseVisualStyleBackColor = true;
            this.buttonBuyOnline.Click += new System.EventHandler(this.on_Button_BuyOnline);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // buttonOK
            // 
            resources.ApplyResources(this.buttonOK, "buttonOK");
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.UseVisualStyleBackColor = true;
            this.buttonOK.Click += new System.EventHandler(this.on_Button_OK);
            // 
            // LicenseExpiredDialog
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.buttonBuyOnline);
            this.Controls.Add(this.listBox);
            this.Name = "LicenseExpiredDialog";
            this.ShowInTaskbar = true;
            this.Controls.SetChildIndex(this.listBox, 0);
            this.Controls.SetChildIndex(this.buttonBuyOnline, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.buttonOK, 0);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion Windows Form Designer generated code

        #endregion Helper
    }
}// namespace Torvolio.CyCore.Licensing
