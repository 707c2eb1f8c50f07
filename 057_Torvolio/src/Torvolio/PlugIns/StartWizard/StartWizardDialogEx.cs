/*
 * Shows a borderless start dialog with three choice buttons, a cancel button, a check box for
 * hiding it at startup and a carousel of project preview images. Each button click or carousel
 * item click closes the dialog and records a StartWizardClosingReason, which the caller reads
 * through ClosingReason together with ShowAgain. Texts and images come from VersionResources, with
 * designer or bundled fallbacks. The dictionary constructor maps carousel indices to project
 * paths, which carousel events turn into tooltips and into the ItemName passed to CarouselClicked.
 * Because the form has no border, mouse handlers let the user drag it by its body.
 */
using System;
using System.IO;
using System.Collections.Generic;

using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CySolid;
using System.ComponentModel;
using Torvolio.CyNcStruct;
using System.Windows;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Common;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.StartWizard
{
    /// <summary>
    /// Dialog class displaying a welcome screen with logo, that is shown at program startup.
    /// </summary>
    public sealed class StartWizardDialogEx : Form
    {
        /// <summary>
        /// Null unless the dictionary constructor ran; keys follow the enumeration order of the
        /// dictionary passed in, starting at 0.
        /// </summary>
        Dictionary<int, string> dictProjectPath;                    // dictionary, that assigns an index of carousel item to a project path
        private StartWizardClosingReason m_Reason;                  // the reason, the dialog will be/was closed by
        readonly ToolTip m_ToolTip = new ToolTip();                 // the tooltip for carousel items
        readonly Image m_ImgOrigProjectButton;                      // default image of the project wizard button
        readonly Image m_ImgMovedProjectButton;                     // image of the project wizard button, when mouse is over it
        readonly Image m_ImgOrigVideosButton;                       // default image of the videos button
        readonly Image m_ImgMovedVideosButton;                      // image of the videos button, when mouse is over it
        private Image m_ImgOrigRoofButton;                       // default image of the roof section button
        private Image m_ImgMovedRoofButton;                      // image of the roof section button, when mouse is over it

        private System.Drawing.Point m_LocationOnClickPoint;                    // when dragging the dialog, this is the mouse positions' offset

        private IContainer components;
        private Label lblWizard;
        private CheckBox chkHideDialog;
        private Carousel carousel1;
        private Button btnCancel;
        private Button btnNewProject;
        private Button btnLaunchVideos;
        private Button btnNewRoofSection;
        private PictureBox pbLogo;

        internal event CarouselItemClicked CarouselClicked;

        /// <summary>
        /// Constructor of class <see cref="StartWizardDialogEx"/>.
        /// </summary>
        public StartWizardDialogEx()
        {
            InitializeComponent();
            carousel1.OnCarouselItemClicked += ItemClicked;      
            carousel1.CarouselItemPicked += ItemPicked;
            // These run after InitializeComponent and so override its carousel settings, such as
            // LockDisplay, PraesentationMode and the black preview colour.
            carousel1.LockDisplay = true;
            carousel1.EllipticFactor = 0;
            carousel1.Mirror = true;
            carousel1.PraesentationMode = false;
            carousel1.PreviewBackColor = Color.White;
            btnNewRoofSection.MouseEnter += button_MouseEnter;

            // The resource store is opened before the reads and closed once the last value is
            // read. Each missing image falls back to the designer image or a bundled bitmap, and
            // each missing button text keeps the designer text.
            VersionResources.ReadOpen();
            Image wizardBackgroundImage = VersionResources.ReadValue("imgWizardStartBkImage", null as Image);
            m_ImgOrigProjectButton = VersionResources.ReadValue("imgWizardButtonProject", null as Image) ?? btnNewProject.BackgroundImage;
            m_ImgMovedProjectButton = VersionResources.ReadValue("imgWizardButtonProjectMover", null as Image) ?? ResourceHelper.LoadBitmap("imgButtonProjectWizardMover");
            m_ImgOrigVideosButton = VersionResources.ReadValue("imgWizardButtonShowVideos", null as Image) ?? btnLaunchVideos.BackgroundImage;
            m_ImgMovedVideosButton = VersionResources.ReadValue("imgWizardButtonShowVideosMover", null as Image) ?? ResourceHelper.LoadBitmap("imgButtonShowVideosMover");
            m_ImgOrigRoofButton = VersionResources.ReadValue("imgWizardButtonRoofSection", null as Image) ?? btnNewRoofSection.BackgroundImage;
            m_ImgMovedRoofButton = VersionResources.ReadValue("imgWizardButtonRoofSectionMover", null as Image) ?? ResourceHelper.LoadBitmap("imgButtonShowVideosMover");

            
            string videoButtonText = VersionResources.ReadValue("strWizardBtnVideos", null as string);
            if (videoButtonText != null)
                btnLaunchVideos.Text = videoButtonText;
            string projectButtonText = VersionResources.ReadValue("strWizardBtnProject", null as string);
            if (projectButtonText != null)
                btnNewProject.Text = projectButtonText;
            string roofButtonText = VersionResources.ReadValue("strWizardBtnRoofSection", null as string);
            if (roofButtonText != null)
                btnNewRoofSection.Text = roofButtonText;
            // When no main text is configured, the caption is prefixed to the designer text,
            // separated by a space.
            lblWizard.Text = VersionResources.ReadValue("strWizardMainText", null as string) ?? VersionResources.Caption + " " + lblWizard.Text;
            VersionResources.ReadClose();

            // Only a configured background replaces the designer one.
            if (wizardBackgroundImage != null)
                BackgroundImage = wizardBackgroundImage;
            if (m_ImgOrigVideosButton != null)
                btnLaunchVideos.BackgroundImage = m_ImgOrigVideosButton;
            if (m_ImgOrigProjectButton != null)
                btnNewProject.BackgroundImage = m_ImgOrigProjectButton;
            if (m_ImgOrigRoofButton != null)
                btnNewRoofSection.BackgroundImage = m_ImgOrigRoofButton;

            // show or hide wizard dialog at startup
            chkHideDialog.Checked = !Torvolio.CyCore.Application.Settings.Message.MessageStates["Torvolio.PlugIns.StartWizard.ShowWizard"];
        }

        /// <summary>
        /// Alternative constructor to set images of the carousel and initialize the collection of file pathes.
        /// 
        /// <para>
        /// The <see cref="Dictionary{Image, string}"/> collection is a collection of all pictures to be shown in the carousel, and the path of the
        /// file, when the corresponding picture is double-clicked.
        /// </para>
        /// </summary>
        /// <param name="carouselImages">Dictionary of projects and image pathes to be shown in carousel.</param>
        public StartWizardDialogEx(Dictionary<Image, string> carouselImages) : this()
        {
            List<Image> lstImages = new List<Image>();
            int index = 0;
            dictProjectPath = new Dictionary<int, string>();
            foreach (KeyValuePair<Image, string> pair in carouselImages)
            {
                lstImages.Add(pair.Key);
                dictProjectPath.Add(index++, pair.Value);
            }

            // Integer division: 12 images give an elliptic factor of 2, and fewer than 5 images
            // give 0.
            carousel1.EllipticFactor = lstImages.Count / 5;
            // Below ten images the item size is derived from the first image's width: a width of
            // 350 gives 2 * (350 / 100) = 6. With no images nothing is created.
            if (lstImages.Count > 0)
                if (lstImages.Count < 10)
                    carousel1.CreateCarouselItems(lstImages, 2 * (lstImages[0].Width / 100));
                else
                    carousel1.CreateCarouselItems(lstImages);
        }

        /// <summary>
        /// The separate ToolTip is cleared so only the carousel's own text shows. An unknown index
        /// leaves filePath null, and Path.GetFileNameWithoutExtension returns null for it, so only
        /// the prefix text appears.
        /// </summary>
        private void ItemPicked(object sender, CarouselItemClickedEventArgs e)
        {
            m_ToolTip.SetToolTip(carousel1, string.Empty);
            string filePath;
            dictProjectPath.TryGetValue(e.Index, out filePath);
            carousel1.ToolTipText = ResourceHelper.GetString("strLoadProject") + Path.GetFileNameWithoutExtension(filePath);
        }

        /// <summary>
        /// Records LoadProject, hides the form and hands the project path to subscribers through
        /// e.ItemName; an unknown index passes null.
        /// </summary>
        private void ItemClicked(object sender, CarouselItemClickedEventArgs e)
        {
            Close();
            m_Reason = StartWizardClosingReason.LoadProject;
            Visible = false;
            string filePath;
            dictProjectPath.TryGetValue(e.Index, out filePath);
            e.ItemName = filePath;
            if (CarouselClicked != null) CarouselClicked(this, e);
        }

        /// <summary>
        /// Any button other than the project and videos buttons gets the roof section hover image.
        /// </summary>
        private void button_MouseEnter(object sender, EventArgs e)
        {
            Button btn = sender as Button;
            if (btn != null)
                btn.BackgroundImage = btn == btnNewProject ? m_ImgMovedProjectButton :
                    btn == btnLaunchVideos ? m_ImgMovedVideosButton :
                    m_ImgMovedRoofButton;
        }

        /// <summary>
        /// Mirrors button_MouseEnter, restoring the default images.
        /// </summary>
        private void button_MouseLeave(object sender, EventArgs e)
        {
            Button btn = sender as Button;
            if (btn != null)
                btn.BackgroundImage = btn == btnNewProject ? m_ImgOrigProjectButton :
                    btn == btnLaunchVideos ? m_ImgOrigVideosButton : 
                    m_ImgOrigRoofButton;
        }

        /// <summary>
        /// Shared click handler of all four buttons. btnCancel, or any sender that is not one of
        /// the three choice buttons, yields Cancel; the caller reads the result through
        /// ClosingReason after the dialog has closed.
        /// </summary>
        private void button_Click(object sender, EventArgs e)
        {
            Button btn = sender as Button;
            Close();
            if (btn == btnLaunchVideos)
                m_Reason = StartWizardClosingReason.RunVideos;
            else if (btn == btnNewProject)
                m_Reason = StartWizardClosingReason.ProjectWizard;
            else if (btn == btnNewRoofSection)
                m_Reason = StartWizardClosingReason.RoofSectionWizard;
            else
                m_Reason = StartWizardClosingReason.Cancel;
        }

        internal StartWizardClosingReason ClosingReason
        {
            get { return m_Reason; }
        }

        /// <summary>
        /// Inverse of the check box, which the constructor sets from the stored ShowWizard message
        /// state.
        /// </summary>
        internal bool ShowAgain
        {
            get { return !chkHideDialog.Checked; }
        }

        /// <summary>
        /// Escape closes with DialogResult.Cancel but leaves m_Reason at its current value.
        /// </summary>
        private void dialog_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode != Keys.Escape) return;
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Stores the negated click position within the form, so MouseMove can subtract it from the
        /// screen position.
        /// </summary>
        private void dialog_MouseDown(object sender, MouseEventArgs e)
        {
            m_LocationOnClickPoint = new System.Drawing.Point(-e.X, -e.Y);
        }

        /// <summary>
        /// While the left button is held, the form follows the cursor and keeps the grab point:
        /// clicking at (30, 20) and moving the cursor to screen (500, 400) places the form at (470,
        /// 380).
        /// </summary>
        private void dialog_MouseMove(object sender, MouseEventArgs e)
        {
            if (MouseButtons != MouseButtons.Left)
                return;
            
            System.Drawing.Point dialogLocation = new System.Drawing.Point(MousePosition.X, MousePosition.Y);
            dialogLocation.Offset(m_LocationOnClickPoint);
            Location = dialogLocation;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Resources supply texts, sizes and positions. All four buttons share button_Click, the
        /// three choice buttons swap images on hover, and form-level key and mouse handlers provide
        /// Escape closing and dragging.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(StartWizardDialogEx));
            lblWizard = new Label();
            chkHideDialog = new CheckBox();
            btnCancel = new Button();
            carousel1 = new Carousel();
            btnNewProject = new Button();
            btnLaunchVideos = new Button();
            btnNewRoofSection = new Button();
            pbLogo = new PictureBox();
            ((ISupportInitialize)pbLogo).BeginInit();
            SuspendLayout();
            // 
            // lblWizard
            // 
            resources.ApplyResources(lblWizard, "lblWizard");
            lblWizard.BackColor = Color.Transparent;
            lblWizard.ForeColor = Color.FromArgb(60, 60, 60);
            lblWizard.Name = "lblWizard";
            // 
            // chkHideDialog
            // 
            resources.ApplyResources(chkHideDialog, "chkHideDialog");
            chkHideDialog.BackColor = Color.Transparent;
            chkHideDialog.Name = "chkHideDialog";
            chkHideDialog.UseVisualStyleBackColor = false;
            // 
            // btnCancel
            // 
            resources.ApplyResources(btnCancel, "btnCancel");
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Name = "btnCancel";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += button_Click;
            // 
            // carousel1
            // 
            carousel1.BackColor = Color.Black;
            resources.ApplyResources(carousel1, "carousel1");
            carousel1.EllipticFactor = 0;
            carousel1.LockDisplay = false;
            carousel1.Mirror = true;
            carousel1.Name = "carousel1";
            carousel1.PraesentationMode = true;
            carousel1.PreviewBackColor = Color.Black;
            // 
            // btnNewProject
            // 
            resources.ApplyResources(btnNewProject, "btnNewProject");
            btnNewProject.Cursor = Cursors.Hand;
            btnNewProject.FlatAppearance.BorderSize = 0;
            btnNewProject.Name = "btnNewProject";
            btnNewProject.UseVisualStyleBackColor = false;
            btnNewProject.Click += button_Click;
            btnNewProject.MouseEnter += button_MouseEnter;
            btnNewProject.MouseLeave += button_MouseLeave;
            // 
            // btnLaunchVideos
            // 
            resources.ApplyResources(btnLaunchVideos, "btnLaunchVideos");
            btnLaunchVideos.Cursor = Cursors.Hand;
            btnLaunchVideos.FlatAppearance.BorderSize = 0;
            btnLaunchVideos.Name = "btnLaunchVideos";
            btnLaunchVideos.UseVisualStyleBackColor = false;
            btnLaunchVideos.Click += button_Click;
            btnLaunchVideos.MouseEnter += button_MouseEnter;
            btnLaunchVideos.MouseLeave += button_MouseLeave;
            // 
            // btnNewRoofSection
            // 
            resources.ApplyResources(btnNewRoofSection, "btnNewRoofSection");
            btnNewRoofSection.Cursor = Cursors.Hand;
            btnNewRoofSection.FlatAppearance.BorderSize = 0;
            btnNewRoofSection.Name = "btnNewRoofSection";
            btnNewRoofSection.UseVisualStyleBackColor = false;
            btnNewRoofSection.Click += button_Click;
            btnNewRoofSection.MouseEnter += button_MouseEnter;
            btnNewRoofSection.MouseLeave += button_MouseLeave;
            // 
            // pbLogo
            // 
            pbLogo.BackColor = Color.Transparent;
            resources.ApplyResources(pbLogo, "pbLogo");
            pbLogo.Name = "pbLogo";
            pbLogo.TabStop = false;
            // 
            // StartWizardDialogEx
            // 
            resources.ApplyResources(this, "$this");
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = SystemColors.Control;
            CancelButton = btnCancel;
            ControlBox = false;
            Controls.Add(pbLogo);
            Controls.Add(btnNewRoofSection);
            Controls.Add(btnNewProject);
            Controls.Add(btnCancel);
            Controls.Add(carousel1);
            Controls.Add(chkHideDialog);
            Controls.Add(lblWizard);
            Controls.Add(btnLaunchVideos);
            FormBorderStyle = FormBorderStyle.None;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "StartWizardDialogEx";
            ShowIcon = false;
            ShowInTaskbar = false;
            KeyUp += dialog_KeyUp;
            MouseDown += dialog_MouseDown;
            MouseMove += dialog_MouseMove;
            ((ISupportInitialize)pbLogo).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
