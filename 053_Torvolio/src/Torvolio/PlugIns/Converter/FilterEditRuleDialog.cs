/*
 * Lets the user enter or change one custom filter rule as a name and a file pattern in two text
 * boxes. The caller sets RuleName and RuleExtension before showing the dialog modally and reads
 * them back after an OK result; neither value is checked here.
 */
using System;

using Torvolio.PrilaZo;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Infragistics.Win.Misc;

namespace Torvolio.PlugIns.Converter
{
    /// <summary>
    /// Dialog for editing a custom filter rule.
    /// </summary>
    public class FilterEditRuleDialog : CyDialog
    {

        #region Member
        private UltraGroupBox grpCustomFilterProperties;
        private UltraLabel lblCustomFilterExtension;
        private UltraLabel lblCustomFilterName;
        private System.Windows.Forms.TextBox txtCustomFilterExtension;
        private System.Windows.Forms.TextBox txtCustomFilterName;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #endregion

        #region ConstructorDestructor

        /// <summary>
        /// Constructor for FilterEditRuleDialog.
        /// </summary>
        public FilterEditRuleDialog()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

        }

        /// <summary>
        /// Releases the resources that are used.
        /// </summary>
        /// <param name="disposing">Specifies whether the managed resources are 
        /// released.</param>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                    components.Dispose();
            }
            base.Dispose( disposing );
        }

        #endregion

        #region UserCode

        /// <summary>
        /// Reads and writes the name text box directly, so a value set before the dialog is shown
        /// becomes its initial text.
        /// </summary>
        public string RuleName
        {
            set { txtCustomFilterName.Text = value; }
            get { return txtCustomFilterName.Text; }
        }

        /// <summary>
        /// Holds the pattern without parentheses; the caller wraps it as "name (pattern)".
        /// </summary>
        public string RuleExtension
        {
            set { txtCustomFilterExtension.Text = value; }
            get { return txtCustomFilterExtension.Text; }
        }

        #endregion

        /// <summary>
        /// Builds the group with two labels and two text boxes; text and layout come from the
        /// resources.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( FilterEditRuleDialog ) );
            this.grpCustomFilterProperties = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblCustomFilterExtension = new Infragistics.Win.Misc.UltraLabel();
            this.lblCustomFilterName = new Infragistics.Win.Misc.UltraLabel();
            this.txtCustomFilterExtension = new System.Windows.Forms.TextBox();
            this.txtCustomFilterName = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.grpCustomFilterProperties)).BeginInit();
            this.grpCustomFilterProperties.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpCustomFilterProperties
            // 
            this.grpCustomFilterProperties.Controls.Add( this.lblCustomFilterExtension );
            this.grpCustomFilterProperties.Controls.Add( this.lblCustomFilterName );
            this.grpCustomFilterProperties.Controls.Add( this.txtCustomFilterExtension );
            this.grpCustomFilterProperties.Controls.Add( this.txtCustomFilterName );
            resources.ApplyResources( this.grpCustomFilterProperties, "grpCustomFilterProperties" );
            this.grpCustomFilterProperties.Name = "grpCustomFilterProperties";
            // 
            // lblCustomFilterExtension
            // 
            resources.ApplyResources( this.lblCustomFilterExtension, "lblCustomFilterExtension" );
            this.lblCustomFilterExtension.Name = "lblCustomFilterExtension";
            // 
            // lblCustomFilterName
            // 
            resources.ApplyResources( this.lblCustomFilterName, "lblCustomFilterName" );
            this.lblCustomFilterName.Name = "lblCustomFilterName";
            // 
            // txtCustomFilterExtension
            // 
            resources.ApplyResources( this.txtCustomFilterExtension, "txtCustomFilterExtension" );
            this.txtCustomFilterExtension.Name = "txtCustomFilterExtension";
            // 
            // txtCustomFilterName
            // 
            resources.ApplyResources( this.txtCustomFilterName, "txtCustomFilterName" );
            this.txtCustomFilterName.Name = "txtCustomFilterName";
            // 
            // FilterEditRuleDialog
            // 
            resources.ApplyResources( this, "$this" );
            this.Controls.Add( this.grpCustomFilterProperties );
            this.Name = "FilterEditRuleDialog";
            this.Controls.SetChildIndex( this.grpCustomFilterProperties, 0 );
            ((System.ComponentModel.ISupportInitialize)(this.grpCustomFilterProperties)).EndInit();
            this.grpCustomFilterProperties.ResumeLayout( false );
            this.grpCustomFilterProperties.PerformLayout();
            this.ResumeLayout( false );

        }
    }
}
