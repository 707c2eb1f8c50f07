/*
 * A top-most help window that shows one entry's link in an embedded Chromium browser inside a
 * panel. A checkbox lets the user stop the entry from appearing again. Prompt must be called
 * before Show and decides whether showing the window is worthwhile. Load restores and FormClosing
 * saves the window bounds in the shared HtmlHelp.Settings, and closing also writes the checkbox
 * state into the application's message states.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyCore.Resources;
using CyUtil = Torvolio.PrilaZo;

using Torvolio.CyGUI.Base;

using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.HtmlHelp 
{
    public class HtmlHelpDialog : Form
    {
        #region private vars: --------------------------------------------------
        /// <summary>
        /// Set by Prompt. SetShowInfo reads its Id, so Prompt must run before the checkbox changes
        /// or the form closes.
        /// </summary>
        private CheckableHtmlHelpEntry _entry;

        private CefSharp.WinForms.ChromiumWebBrowser _chrome;

        /// <summary>
        /// Erforderlich für die Designerunterstützung.
        /// </summary>
        private System.ComponentModel.IContainer components;

        private WebBrowser browseHelpLinkCtrl;

        private CheckBox chkHideHelp;

        private Label lblLoading;

        private Panel panel1;
        #endregion

        #region constructor/destructor: ----------------------------------------
        /// <summary>
        /// Konstruktor der HtmlHelpDialog.
        /// </summary>
        public HtmlHelpDialog()
        {
            InitializeComponent();

            this.browseHelpLinkCtrl.ScriptErrorsSuppressed = false;
        }
    #endregion

        #region public methods: ------------------------------------------------
        /// <summary>
        /// Returns true only when the browser was created for an absolute link. Callers show the
        /// form only in that case.
        /// </summary>
        internal bool Prompt(CheckableHtmlHelpEntry entry, bool showInfo)
        {
            _entry = entry;

            try
            {
                this.lblLoading.Visible = true;
                this.Text = _entry.Name;
                // only absolute links can be shown
                if (!Uri.IsWellFormedUriString(_entry.Link, UriKind.Absolute))
                {
                    // A relative or malformed link returns false before any browser is created.
                    return false;
                }

                _chrome = new CefSharp.WinForms.ChromiumWebBrowser(_entry.Link);
                panel1.Controls.Add(_chrome);
                _chrome.Dock = DockStyle.Fill;

                // The checkbox appears only for hideable entries opened through HandleHelpRequest.
                this.chkHideHelp.Visible = showInfo;
            }
            catch
            {
                // Any failure during setup closes the form and reports false, so the caller does
                // not show it.
                this.Close();
                return false;
            }
            return true;
        }

        #region events: --------------------------------------------------------
        private void browseHelpLinkCtrl_DocumentCompleted(object sender,WebBrowserDocumentCompletedEventArgs e)
        {
            // Hides the loading label once a document other than the blank page has loaded in the
            // designer WebBrowser control.
            if(e.Url.AbsolutePath != "blank")
            {
                this.lblLoading.Visible = false;
            }
        }

        private void chkHideHelp_CheckedChanged(object sender, EventArgs e)
        {
            SetShowInfo();
        }

        private void SetShowInfo()
        {
            // A checked box stores false, and HandleHelpRequest then skips this hideable entry.
            // The message settings are then written to the application's configuration category.
            Application.Settings.Message.MessageStates[_entry.Id] = 
                !this.chkHideHelp.Checked;
            string categoryName = 
                Application.Settings.Message.GetCategoryName(
                CyUtil.Configuration.CyConfigCategoryType.Application);
            CyDialogDefaultsEventArgs eventArgs = 
                new CyDialogDefaultsEventArgs();
            eventArgs.ConfigCategory = 
                CyUtil.GlobalConfig.Categories[categoryName, true];
            Application.Settings.Message.WriteDefaults(eventArgs);
        }

        private void HelpLinkViewer_Load(object sender,EventArgs e)
        {
            // Restores the stored bounds. When nothing was stored, ReadDefaults supplies 652 by
            // 384 at position 0, 0.
            this.Width = HtmlHelp.Settings.DialogWidth;
            this.Height = HtmlHelp.Settings.DialogHeight;
            this.Left = HtmlHelp.Settings.DialogLeft;
            this.Top = HtmlHelp.Settings.DialogTop;
        }

        private void HelpLinkViewer_FormClosing(object sender,
            FormClosingEventArgs e)
        {
            // Runs on every close, even when the checkbox was hidden. In that case its designer
            // default, which is checked, is what gets written.
            SetShowInfo();
            HtmlHelp.Settings.DialogWidth = this.Width;
            HtmlHelp.Settings.DialogHeight = this.Height;
            HtmlHelp.Settings.DialogLeft = this.Left;
            HtmlHelp.Settings.DialogTop = this.Top;
            // Persists the bounds just taken from the form so that the next dialog opens in the
            // same place.
            HtmlHelp.Settings.WriteDefaults(
                new CyDialogDefaultsEventArgs(HtmlHelp.Settings, true));
        }
        #endregion
        #endregion

        #region -> Form helper methods: --------------------------------------------
        #region -> Windows Form Designer generated code: ---------------------
        /// <summary>
        /// Bereinigen aller verwendeten Ressourcen.
        /// </summary>
        /// <param name="disposing">
        /// True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(HtmlHelpDialog));
            this.browseHelpLinkCtrl = new WebBrowser();
            this.chkHideHelp = new CheckBox();
            this.lblLoading = new Label();
            this.panel1 = new Panel();
            this.SuspendLayout();
            // 
            // browseHelpLinkCtrl
            // 
            resources.ApplyResources(this.browseHelpLinkCtrl, "browseHelpLinkCtrl");
            this.browseHelpLinkCtrl.Name = "browseHelpLinkCtrl";
            this.browseHelpLinkCtrl.Url = new System.Uri("", System.UriKind.Relative);
            this.browseHelpLinkCtrl.DocumentCompleted += new System.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.browseHelpLinkCtrl_DocumentCompleted);
            // 
            // chkHideHelp
            // 
            resources.ApplyResources(this.chkHideHelp, "chkHideHelp");
            this.chkHideHelp.Checked = true;
            this.chkHideHelp.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkHideHelp.Name = "chkHideHelp";
            this.chkHideHelp.UseVisualStyleBackColor = true;
            this.chkHideHelp.CheckedChanged += new System.EventHandler(this.chkHideHelp_CheckedChanged);
            // 
            // lblLoading
            // 
            resources.ApplyResources(this.lblLoading, "lblLoading");
            this.lblLoading.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblLoading.Name = "lblLoading";
            // 
            // panel1
            // 
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // HtmlHelpDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.lblLoading);
            this.Controls.Add(this.chkHideHelp);
            this.Controls.Add(this.browseHelpLinkCtrl);
            this.MinimizeBox = false;
            this.Name = "HtmlHelpDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.HelpLinkViewer_FormClosing);
            this.Load += new System.EventHandler(this.HelpLinkViewer_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
        #endregion
    }
}
