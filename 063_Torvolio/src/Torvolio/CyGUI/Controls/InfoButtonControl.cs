#region Using Directives

using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;


#endregion // Using Directives

namespace Torvolio.CyGUI.Controls
{
    /// <summary>
    /// Provides a button that opens a <see cref="MessageBox"/>, when the user presses the button.
    /// It can be used, e.g., inside a <see cref="WizardPage"/>.
    /// </summary>
    public class InfoButtonControl : System.Windows.Forms.UserControl
    {
        #region Ctor

        /// <summary>
        /// Creates an object of this class.
        /// </summary>
        public InfoButtonControl()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

            // The tooltip is created outside the designer container, so Dispose releases it
            // separately.
            toolTip       = new ToolTip();
            // An AutomaticDelay of 0 shows the tooltip right away when the pointer rests over the
            // hover image.
            toolTip.AutomaticDelay = 0;
        }

        #endregion

        #region Private event handlers

        private void OnPictureBoxClick(object sender, EventArgs e)
        {
            // Clicking shows the control's Text as the message, and the same text is used for the
            // tooltip.
            MessageBox.Show(Text);
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// See base class for a description
        /// </summary>
        [Category("Behavior")]
        [Browsable(true)]
        [Description("The main text that will appear in the MessageBox shown after clicking the button.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value;
            }
        }

        /// <summary>
        /// The image shown on this button.
        /// </summary>
        public Image ButtonImage
        {
            set
            {
                this.pictureBox.Image = value;
            }
        }

        /// <summary>
        /// The image that appears when the mouse moves over this button.
        /// </summary>
        public Image ButtonImageMouseOver
        {
            set
            {
                pictureBoxMover.Image = value;
            }
        }

        #endregion // Properties

        #region Event handling

        /// <summary>
        /// The two picture boxes act as one button. Entering swaps in the hover image, and only
        /// that image handles clicks.
        /// </summary>
        private void OnMouseEnter(object sender, EventArgs e)
        {
            pictureBoxMover.Visible = true;
            this.pictureBox.Visible = false;
            // The tooltip is set on every enter, so changes to Text show up the next time the
            // pointer hovers.
            toolTip.SetToolTip(pictureBoxMover, this.Text);
        }

        /// <summary>
        /// Leaving restores the normal image. The normal picture box is also wired to this handler
        /// through MouseHover, so resting on it flips straight back.
        /// </summary>
        private void OnMouseLeave(object sender, EventArgs e)
        {
            pictureBoxMover.Visible = false;
            this.pictureBox.Visible = true;
        }

        #endregion

        #region Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
                if (toolTip != null)
                {
                    toolTip.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #endregion

        #region InitializeComponent

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InfoButtonControl));
            this.pictureBox = new System.Windows.Forms.PictureBox();
            this.pictureBoxMover = new System.Windows.Forms.PictureBox();
            ( (System.ComponentModel.ISupportInitialize)( this.pictureBox ) ).BeginInit();
            ( (System.ComponentModel.ISupportInitialize)( this.pictureBoxMover ) ).BeginInit();
            this.SuspendLayout();

            // 
            // pictureBox
            // 
            resources.ApplyResources( this.pictureBox, "pictureBox" );
            this.pictureBox.Name = "pictureBox";
            this.pictureBox.TabStop = false;
            this.pictureBox.MouseEnter += new System.EventHandler(this.OnMouseEnter);
            this.pictureBox.MouseHover += new System.EventHandler(this.OnMouseLeave);

            // 
            // pictureBoxMover
            // 
            resources.ApplyResources( this.pictureBoxMover, "pictureBoxMover" );
            this.pictureBoxMover.Name = "pictureBoxMover";
            this.pictureBoxMover.TabStop = false;
            this.pictureBoxMover.Click += new System.EventHandler(this.OnPictureBoxClick);
            this.pictureBoxMover.MouseEnter += new System.EventHandler(this.OnMouseEnter);
            this.pictureBoxMover.MouseLeave += new System.EventHandler(this.OnMouseLeave);

            // 
            // InfoButtonControl
            // 
            resources.ApplyResources( this, "$this" );
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = Color.Transparent;
            this.Controls.Add( this.pictureBoxMover );
            this.Controls.Add( this.pictureBox );
            this.Name = "InfoButtonControl";
            this.MouseEnter += new System.EventHandler(this.OnMouseEnter);
            this.MouseLeave += new System.EventHandler(this.OnMouseLeave);
            ( (System.ComponentModel.ISupportInitialize)( this.pictureBox ) ).EndInit();
            ( (System.ComponentModel.ISupportInitialize)( this.pictureBoxMover ) ).EndInit();
            this.ResumeLayout( false );
        }

        #endregion

        #region Privates

        #region Variables and Components

        private ToolTip toolTip;
        // Required designer variable.
        private IContainer components = null;
        #endregion // Variables and Components

        #endregion //Privates

        #endregion

        /// <summary>
        /// pictureBoxMover is added first so it sits in front of pictureBox where they overlap;
        /// only one of them is visible at a time.
        /// </summary>
        private PictureBox pictureBox;
        private PictureBox pictureBoxMover;
    }
}
