/*
 * Dialog that shows the value returned by FingerPrint.Value() and lets the user copy it or pass it
 * to a mail compose window. The Load handler fills labelFingerPrint once. Both button handlers
 * then read the label's text instead of calling FingerPrint again, so they depend on Load having
 * run first.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Win32;

namespace Torvolio.CyCore.Licensing
{
    /// <summary>
    /// Dialog box to send the machine fingerprint via mail
    /// </summary>
    public class MachineFingerPrint : CyDialog
    {
        #region private members
        /// <summary>
        /// Label with no code behind it; its text and layout come from the "grayLabel" resource
        /// entry only.
        /// </summary>
        private Label grayLabel;

        /// <summary>
        /// The machine fingerprint label
        /// </summary>
        private Label labelFingerPrint;

        /// <summary>
        /// Copy button, wired to OnCopyToClipboard in InitializeComponent despite its generic name.
        /// </summary>
        private Button button1;

        /// <summary>
        /// Wired to OnSendAsMai; its designer name and resource key are "button_2".
        /// </summary>
        private Button buttonSendMail;

        /// <summary>
        /// labelHint and richTextBoxHint get their content only from resources; the rich text box
        /// is made read-only and borderless in InitializeComponent.
        /// </summary>
        private Label labelHint;

        private RichTextBox richTextBoxHint;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;
        #endregion private members
        #region Constructor 


        /// <summary>
        /// Initializes a new instance of the <see cref="MachineFingerPrint" /> class.
        /// </summary>
        public MachineFingerPrint()
        {
            // After this call every control exists, but labelFingerPrint still shows its resource
            // text until Load fires.
            InitializeComponent();
        }

        #endregion Constructor

        #region Eventhandler
        /// <summary>
        /// Handles the Load event.
        /// </summary>
        private void OnLoad(object sender, EventArgs ea)
        {
            // Load is subscribed in InitializeComponent, so the label holds the fingerprint before
            // the user can click either button.
            labelFingerPrint.Text = FingerPrint.Value();
        }

        /// <summary>
        /// Handles the Click event of the button1 control.
        /// </summary>
        private void OnCopyToClipboard(object sender, EventArgs ea)
        {
            // Copies exactly what the label shows, which is the FingerPrint value set in OnLoad.
            Clipboard.SetText(labelFingerPrint.Text);
        }

        /// <summary>
        /// Handles the Click event of the buttonSendMail control.
        /// </summary>
        private void OnSendAsMai(object sender, EventArgs ea)
        {
            // A new MAPI object is created on every click, so recipients from an earlier click are
            // not carried over.
            MAPI mail = new MAPI();

            // The recipient is a ResourceHelper string, so it can differ per language resource.
            bool ok = mail.AddRecipientTo(ResourceHelper.GetString(A.PP.L(71813)));

            // The subject comes from ResourceHelper and the body is the fingerprint text taken
            // from the label.
            mail.SendMailPopup(ResourceHelper.GetString(A.PP.L(71860)), labelFingerPrint.Text);
        }

        #endregion Eventhandler
        #region Helper

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Designer components are released only on an explicit Dispose, not from a finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // Always runs, so the base dialog cleans up on both paths.
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MachineFingerPrint));
            this.grayLabel = new System.Windows.Forms.Label();
            this.labelFingerPrint = new System.Windows.Forms.Label();
            this.button1 = new System.Windows.Forms.Button();
            this.buttonSendMail = new System.Windows.Forms.Button();
            this.labelHint = new System.Windows.Forms.Label();
            this.richTextBoxHint = new System.Windows.Forms.RichTextBox();
            this.SuspendLayout();
            // 
            // grayLabel
            // 
            resources.ApplyResources(this.grayLabel, "grayLabel");
            this.grayLabel.Name = "grayLabel";
            // 
            // labelFingerPrint
            // 
            resources.ApplyResources(this.labelFingerPrint, "label_2");
            this.labelFingerPrint.Name = "label_2";
            // 
            // button1
            // 
            resources.ApplyResources(this.button1, "button1");
            this.button1.Name = "button1";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.OnCopyToClipboard);
            // 
            // buttonSendMail
            // 
            resources.ApplyResources(this.buttonSendMail, "button_2");
            this.buttonSendMail.Name = "button_2";
            this.buttonSendMail.UseVisualStyleBackColor = true;
            this.buttonSendMail.Click += new System.EventHandler(this.OnSendAsMai);
            // 
            // labelHint
            // 
            resources.ApplyResources(this.labelHint, "label_3");
            this.labelHint.Name = "label_3";
            // 
            // richTextBoxHint
            // 
            this.richTextBoxHint.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.richTextBoxHint, "richTextBox_1");
            this.richTextBoxHint.Name = "richTextBox_1";
            this.richTextBoxHint.ReadOnly = true;
            // 
            // MachineFingerPrint
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.richTextBoxHint);
            this.Controls.Add(this.labelHint);
            this.Controls.Add(this.buttonSendMail);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.labelFingerPrint);
            this.Controls.Add(this.grayLabel);
            this.Name = "MachineFingerPrint";
            this.Load += new System.EventHandler(this.OnLoad);
            this.Controls.SetChildIndex(this.grayLabel, 0);
            this.Controls.SetChildIndex(this.labelFingerPrint, 0);
            this.Controls.SetChildIndex(this.button1, 0);
            this.Controls.SetChildIndex(this.buttonSendMail, 0);
            this.Controls.SetChildIndex(this.labelHint, 0);
            this.Controls.SetChildIndex(this.richTextBoxHint, 0);
            this.ResumeLayout(false);

        }

        #endregion Windows Form Designer generated code
        #endregion Helper
    }
}// namespace Torvolio.CyCore.Licensing
