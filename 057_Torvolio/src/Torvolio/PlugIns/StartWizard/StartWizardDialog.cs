namespace Torvolio.PlugIns.StartWizard
{
    #region Using

    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.IO;
    using System.Windows.Forms;
    using Torvolio.CyCore;
    using Torvolio.CyGUI.Controls;
    using Torvolio.CyMath;
    using Torvolio.PrilaZo;

    #endregion

    /// <summary>
    /// Represents the Startwizard dialog.<br/>
    /// This dialog appears at the start of the application and enables the user to run the videos 
    /// or to start the project assitent.<br/>
    /// </summary>
    public sealed partial class StartWizardDialog : Form
    {
        #region Constants

        /// <summary>
        /// Key for retrieving last used project files from the configuration
        /// </summary>
        private const string MruFile = "MRUFile";
        /// <summary>
        /// Text for showing path of last used project files from the configuration
        /// </summary>
        private const string MruFileText = "Text";
        /// <summary>
        /// Key for getting last used project files from the configuration
        /// </summary>
        private const string ProjectKey = "Key";
        #endregion

        #region   Fields

        private readonly ToolTip preview = new ToolTip();

        /// <summary>
        /// Dictionary with carousel image file names(reverse order)
        /// </summary>
        private readonly Dictionary<int, string> CarouselImageFileNames;

        /// <summary>
        /// Reason why the dialog is closed.<br/>
        /// </summary>
        private StartWizardClosingReason closingReasonState;

        /// <summary>
        /// The project mover displayed if the mouse points to the left button.<br/>
        /// </summary>
        private readonly Image leftMover;
        /// <summary>
        /// The normal project mover if the mouse doesn't point to the left button.<br/>
        /// </summary>
        private readonly Image leftMoverNormal;

        /// <summary>
        /// Tha mover for the project assistant.<br/>
        /// </summary>
        private readonly Image rightMover;

        /// <summary>
        /// The normal project mover for the project assistant.<br/>
        /// </summary>
        private readonly Image rightMoverNormal;

        /// <summary>
        /// Delta to shift the start wizard position.<br/>
        /// </summary>
        private Point wizardShiftingDelta; 
        #endregion

        #region Events

        /// <summary>
        /// Occurs when a project form project history is clicked.
        /// </summary>
        internal event CarouselItemClicked CarouselClicked;
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="StartWizardDialog"/> class.
        /// </summary>
        public StartWizardDialog()
        {
            InitializeComponent();

            carousel1.OnCarouselItemClicked += carousel1_OnCarouselItemClicked;
            carousel1.LockDisplay = true;
            carousel1.EllipticFactor = 0;

            // Every VersionResources read must happen between ReadOpen and ReadClose below, so new
            // resource lookups belong inside this block.
            VersionResources.ReadOpen();
            Image bk = VersionResources.ReadValue("imgWizardStartBkImage", null as Image);

            // watch out: loaded is a resource and needs later to be disposed as well!
            leftMoverNormal = VersionResources.ReadValue("imgWizardButtonProject", null as Image) ?? btnProject.BackgroundImage;
            leftMover = VersionResources.ReadValue("imgWizardButtonProjectMover", null as Image) ?? ResourceHelper.LoadBitmap("imgButtonProjectWizardMover");

            rightMoverNormal = VersionResources.ReadValue("imgWizardButtonShowVideos", null as Image) ?? btnVideos.BackgroundImage;
            rightMover = VersionResources.ReadValue("imgWizardButtonShowVideosMover", null as Image) ?? ResourceHelper.LoadBitmap("imgButtonShowVideosMover");

            string text = VersionResources.ReadValue<string>("strWizardBtnVideos", null);
            if (text != null)
            {
                btnVideos.Text = text;
            }
            text = VersionResources.ReadValue<string>("strWizardBtnProject", null);
            if (text != null)
            {
                btnProject.Text = text;
            }
            // Without a version-specific text, the caption is put in front of the designer label
            // text.
            lblWizard.Text = VersionResources.ReadValue<string>("strWizardMainText", null) ?? VersionResources.Caption + " " + lblWizard.Text;

            VersionResources.ReadClose();

            // The designer images are only replaced when a version resource was actually loaded.
            if (bk != null)
            {
                this.BackgroundImage = bk;
            }
            if (rightMoverNormal != null)
            {
                btnVideos.BackgroundImage = rightMoverNormal;
            }
            if (leftMoverNormal != null)
            {
                btnProject.BackgroundImage = leftMoverNormal;
            }

            // These settings run after InitializeComponent, so they override its presentation mode
            // and black preview background.
            carousel1.Mirror = true;
            carousel1.PraesentationMode = false;
            carousel1.PreviewBackColor = Color.White;
           
            carousel1.CarouselItemPicked += CarouselItemPickedCallBack;
            // The checkbox is the inverse of the stored "show wizard" message state; ShowAgain
            // inverts it back.
            chkHideDialog.Checked = !Torvolio.CyCore.Application.Settings.Message.MessageStates["Torvolio.PlugIns.StartWizard.ShowWizard"];

            // MRU entries are numbered subcategories "MRUFile:0", "MRUFile:1" and so on. The first
            // missing number ends the scan, so entries after a gap are never listed.
            var mdiParent = GlobalConfig.Categories["MDIParent", false];
            for (Int32 i = 0; mdiParent != null && i < mdiParent.Categories.Count; ++i)
            {
                String name = MruFile + ":" + i.ToString();
                var fileCat = mdiParent.Categories[name, false];
                if (fileCat == null)
                {
                    break;
                }
                String projectPath = fileCat.GetValue(ProjectKey, String.Empty);
                String projectName = fileCat.GetValue(MruFileText, String.Empty);

                // Entries without a path or a display name are skipped, so a list box index need
                // not match the MRU number.
                if (!String.IsNullOrEmpty(projectPath) && !String.IsNullOrEmpty(projectName))
                {
                   lbLastProjects.Items.Add(projectName);
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StartWizardDialog"/> class.
        /// </summary>
        /// <param name="carouselImages">The carousel images.</param>
        public StartWizardDialog(Dictionary<Image,string> carouselImages)
           : this()
        {
            // Each image gets a 0-based key in the order it is enumerated. This is the same order
            // the images reach the carousel, so a carousel item index looks up its file name.
            List<Image> images = new List<Image>();
            int imageKey = 0;

            CarouselImageFileNames = new Dictionary<int, string>();

            foreach (KeyValuePair<Image, string> imagesKeyValue in carouselImages)
            {
                images.Add(imagesKeyValue.Key);
                CarouselImageFileNames.Add(imageKey++, imagesKeyValue.Value);
            }
            // Integer division: 4 images give 0 (no ellipse), 7 give 1, 12 give 2.
            carousel1.EllipticFactor = images.Count / 5;
            if (images.Count > 0)
            {
                if (images.Count < 10)
                {
                    // Below 10 images, the second argument is derived from the first image's width
                    // with integer division. For example, a width of 250 gives 2 * 2 = 4.
                    carousel1.CreateCarouselItems(images, 2 * (images[0].Width / 100));
                }
                else
                {
                    carousel1.CreateCarouselItems(images);
                }
            }
        }

        #endregion
        
        #region Properties

        /// <summary>
        /// Gets the had the dialog been closed by the user with OK operation?
        /// </summary>
        /// <value>The might be cancelled.</value>
        internal StartWizardClosingReason ClosingReason
        {
            get { return closingReasonState; }
        }


        /// <summary>
        /// Gets a value indicating whether [show again].
        /// </summary>
        /// <value><c>true</c> if [show again]; otherwise, <c>false</c>.</value>
        internal bool ShowAgain
        {
            get { return !chkHideDialog.Checked; }
        }
        #endregion

        #region Carousel Calbacks
        void CarouselItemPickedCallBack(object sender, CarouselItemClickedEventArgs e)
        {
            preview.SetToolTip(carousel1, String.Empty);

            String fileName;
            // An unknown index leaves fileName null. GetFileNameWithoutExtension then returns
            // null, and the tooltip shows only the prefix.
            CarouselImageFileNames.TryGetValue(e.Index, out fileName);
            carousel1.ToolTipText = ResourceHelper.GetString("strLoadProject") + 
                                    Path.GetFileNameWithoutExtension(fileName);
        }

        void carousel1_OnCarouselItemClicked(object sender, CarouselItemClickedEventArgs e)
        {
            this.Close();
            closingReasonState = StartWizardClosingReason.LoadProject;
            this.Visible = false;
            String fileName;
            CarouselImageFileNames.TryGetValue(e.Index, out fileName);
            // Subscribers receive the file name through ItemName and can use it to open the
            // project.
            e.ItemName = fileName;
            if (CarouselClicked != null)
            {
                CarouselClicked(this, e);
            }
        }

        #endregion

        #region Event Handlers

        void btnShow_MouseEnter(object sender, EventArgs e)
        {
            Button btn = sender as Button;

            if (btn != null)
            {

                // Only btnProject and btnVideos subscribe, so every other sender is treated as the
                // videos button.
                if (btn == btnProject)
                {
                    btn.BackgroundImage = this.leftMover;
                }
                else
                {
                    btn.BackgroundImage = this.rightMover;
                }
            }
        }



        void btnShow_MouseLeave(object sender, EventArgs e)
        {
            Button btn = sender as Button;

            if (btn != null)
            {
                if (btn == btnProject)
                {
                    btn.BackgroundImage = this.leftMoverNormal;
                }
                else
                {
                    btn.BackgroundImage = this.rightMoverNormal;
                }
            }
        }


        /// <summary>
        /// This handler serves btnVideos, btnProject and btnCancel; any other sender counts as
        /// Cancel.
        /// </summary>
        void buttons_Click(object sender, EventArgs e)
        {
            Button btn = sender as Button;

            this.Close();
            if (btn == btnVideos)
            {
                closingReasonState = StartWizardClosingReason.RunVideos;
            }
            else
            {
                if (btn == btnProject)
                {
                    closingReasonState = StartWizardClosingReason.ProjectWizard;
                }
                else
                {
                    closingReasonState = StartWizardClosingReason.Cancel;
                }
            }
        }

        void StartWizardDialog_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode != Keys.Escape)
            {
                return;
            }

            // Escape closes the dialog with Cancel even when no button has focus.
            DialogResult = DialogResult.Cancel;
            this.Close();
        }

        void StartWizardDialog_MouseMove(object sender, MouseEventArgs e)
        {
            if(MouseButtons != MouseButtons.Left)
            {
                return;
            }
            // Control.MousePosition is in screen coordinates, unlike e.Location, which is why the
            // stored offset is applied to it.
            Point newPos = Control.MousePosition;
            newPos.Offset(wizardShiftingDelta.X, wizardShiftingDelta.Y);
            Location = newPos;
        }

        void StartWizardDialog_MouseDown(object sender, MouseEventArgs e)
        {
            // Stores the negated click position in client coordinates so that MouseMove keeps the
            // grab point under the cursor. For example, a click at (30,10) followed by the cursor
            // at screen (500,300) gives Location (470,290).
            wizardShiftingDelta = new System.Drawing.Point(-e.X, -e.Y);
        }
        #endregion
    }
}
