using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections;
using System.Configuration;

namespace Torvolio.CyGUI.Base
{
	/// <summary>Base class for a wizard that allows you to easily provide Wizard Dialogs. 
	/// Use this with <see cref="Torvolio.CyGUI.Base.CyWizardPage"/> and <see cref="Torvolio.CyGUI.Base.CyDialogData"/>.
	/// </summary>
	/// <remarks>
	/// To provide wizard dialogs create an instance of this class and add all the necessary 
	/// <see cref="Torvolio.CyGUI.Base.CyWizardPage"/>s using the <see cref="Torvolio.CyGUI.Base.CyWizard.AddWizardPage"/> method.
	/// Then call <see cref="Torvolio.CyGUI.Base.CyDialog.ShowDialog()">CyWizard.ShowDialog()</see> to display the dialog.
	/// Before the dialog is shown the events <see cref="Torvolio.CyGUI.Base.CyDialog.InitDialog"/> and 
	/// <see cref="Torvolio.CyGUI.Base.CyWizardPage.PageInitialized">CyWizardPage.PageInitialized</see> are fired.
	/// After the dialog has been closed using the OK or Cancel button
	/// the events <see cref="Torvolio.CyGUI.Base.CyDialog.FinishingDialog"/> and 
	/// <see cref="Torvolio.CyGUI.Base.CyDialog.FinishedDialog"/> withe the corresponding
	/// <see cref="Torvolio.CyGUI.Base.CyWizardPage.PageFinishing">CyWizardPage.PageFinishing</see> and 
	/// <see cref="Torvolio.CyGUI.Base.CyWizardPage.PageFinished">CyWizardPage.PageFinished</see> events are displayed 
	/// </remarks>
	[System.ComponentModel.ToolboxItem(false)]
	public class CyWizard : Form, ICyDialogHelpProvider
	{

		/// <summary>Returns the list of wizard pages associated with this wizard.</summary>
		/// <remarks>
		/// Use the <see cref="Torvolio.CyGUI.Base.CyWizard.AddWizardPage">AddWizardPage</see> method to add pages to the wizard.
		/// </remarks>
		protected System.Collections.Generic.List<CyWizardPage> wizardPages = new System.Collections.Generic.List<CyWizardPage>();

		/// <summary>
		/// Stores the selected page of the wizard
		/// <remarks>
		/// Values equal or greater <see cref="Torvolio.CyGUI.Base.CyWizard.wizardPages.Count">wizardPages.Count</see> are invalid.
		/// </remarks>
		/// </summary>
		private int	currentPageIndex = -1;

		/// <summary>Stores how the user closed the dialog.</summary>
		private bool userClosing;

        /// <summary>Stores if the dialog was shown non-modal.</summary>
        private bool reactivateModalDialog;

		/// <summary>Stores if the last page of the wizard is currently active.</summary>
		/// <remarks>
		/// Use the <see cref="Torvolio.CyGUI.Base.CyWizard.CurrentPageIsLastPage">CurrentPageIsLastPage</see>
		/// property to set this value.
		/// </remarks>
		private bool	currentPageIsLastPage;

		/// <summary>Stores the additional button handler.</summary>
		public System.EventHandler AdditionalButtonClicked;

		/// <summary>Stores the key down handler.</summary>
		public System.EventHandler WizardKeyDown;

		/// <summary>Stores the type of the help system used by this window.</summary>
		/// <remarks>
		/// Use the <see cref="Torvolio.CyGUI.Base.CyWizard.HelpType">HelpType</see> method to query this value.
		/// </remarks>
		protected DialogHelpType helpType;

		/// <summary>Stores if the closing and cancelling of the wizard shall be blocked.</summary>
		private bool blockClosing;

		/// <summary>Stores the dialog data used during dialog initalization.</summary>
		internal CyInitDialogEventArgs iinitializeEventArgs;

		/// <summary>Stores the dialog data used for the finishing event.</summary>
		internal CyFinishDialogEventArgs ifinishingEventArgs;

		/// <summary>Stores the objects that hold the dialog data in their original vaules.</summary>
		private IList   originalDataObjects;

		/// <summary>Stores the number of pages to skip between two pages.</summary>
		private int	pagesToSkipCount;

		/// <summary>Stores if the additional button closes the wizard.</summary>
		private bool	closesTheWizard;

		/// <summary>Handles the <see cref="Torvolio.CyGUI.Base.CyWizard.PageActivating">PageActivating</see> method.</summary>
		public delegate void PageSelectionEventHandler(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea);

		/// <summary>Stores the page selection event handlers.</summary>
		private PageSelectionEventHandler pageActivating;
		/// <summary>Stores the page selection event handlers.</summary>
		private PageSelectionEventHandler pageActivated;
		/// <summary>Stores the page selection event handlers.</summary>
		private PageSelectionEventHandler pageDeactivating;
		/// <summary>Stores the page selection event handlers.</summary>
		private PageSelectionEventHandler pageDeactivated;

		/// <summary>Fires before the dialog is displayed.</summary>
		[System.ComponentModel.Category("CyWizard Dialog")]
		[System.ComponentModel.Description("Occurs before the dialog is shown.")]
		public event CyInitDialogEventHandler InitDialog;

		/// <summary>Fires before the dialog is closed.</summary>
		[System.ComponentModel.Category("CyWizard Dialog")]
		[System.ComponentModel.Description("Occurs before the dialog is closed.")]
		public event CyFinishDialogEventHandler FinishingDialog;

		/// <summary>Fires after the dialog is closed.</summary>
		[System.ComponentModel.Category("CyWizard Dialog")]
		[System.ComponentModel.Description("Occurs after the dialog is closed.")]
		public event CyFinishDialogEventHandler FinishedDialog;

		/// <summary>Fires before a page is activated.</summary>
		[System.ComponentModel.Category("Page Selection")]
		[System.ComponentModel.Description("Fired before a page is activated.")]
		public event PageSelectionEventHandler PageActivating
		{
			add
			{
				this.pageActivating += value;
			}
			remove
			{
				this.pageActivating -= value;
			}
		}

		/// <summary>Fires after a page is activated.</summary>
		[System.ComponentModel.Category("Page Selection")]
		[System.ComponentModel.Description("Fired after a page is activated.")]
		public event PageSelectionEventHandler PageActivated
		{
			add
			{
				this.pageActivated += value;
			}
			remove
			{
				this.pageActivated -= value;
			}
		}

		/// <summary>Fires before a page is deactivated.</summary>
		[System.ComponentModel.Category("Page Selection")]
		[System.ComponentModel.Description("Fired before a page is deactivated.")]
		public event PageSelectionEventHandler PageDeactivating
		{
			add
			{
				this.pageDeactivating += value;
			}
			remove
			{
				this.pageDeactivating -= value;
			}
		}

		/// <summary>Fires after a page is deactivated.</summary>
		[System.ComponentModel.Category("Page Selection")]
		[System.ComponentModel.Description("Fired after a page is deactivated.")]
		public event PageSelectionEventHandler PageDeactivated
		{
			add
			{
				this.pageDeactivated += value;
			}
			remove
			{
				this.pageDeactivated -= value;
			}
		}

		/// <summary>Stores the panel containig the page shown.</summary>
		private System.Windows.Forms.Panel		panelPage;

		/// <summary>Stores the tool tip.</summary>
		private System.Windows.Forms.ToolTip	toolTip;

		/// <summary>Stores the header panel.</summary>
		private Torvolio.CyGUI.Controls.CyPanel		panelHeader;

		/// <summary>Stores the page's description.</summary>
		private System.Windows.Forms.Label		lblDescription;

		/// <summary>Stores the page's text.</summary>
		private System.Windows.Forms.Label		lblText;

		/// <summary>Stores the footer panel containing the buttons.</summary>
		private System.Windows.Forms.Panel		panelFooter;

		/// <summary>The help button.</summary>
		private System.Windows.Forms.Button		btnHelp;

		/// <summary>The back button.</summary>
		public System.Windows.Forms.Button		btnBack;

		/// <summary>The next button.</summary>
		public System.Windows.Forms.Button		btnNext;

		/// <summary>The additional button.</summary>
		public System.Windows.Forms.Button		btnAdditional;

		/// <summary>The cancel button.</summary>
		public System.Windows.Forms.Button		btnCancel;

		/// <summary>The divider group.</summary>
		private System.Windows.Forms.GroupBox	grpDivider;

		/// <summary>Stores the components container.</summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Fires the PageActivating event method.
		/// </summary>
		/// <param name="cea"></param>
		protected virtual void FirePageActivating(CyWizardPageSelectionCancelEventArgs cea)
		{
			if(this.pageActivating != null)
				this.pageActivating(this, cea);
		}

		/// <summary>
		/// Fires the PageActivated event method.
		/// </summary>
		/// <param name="cea"></param>
		protected virtual void FirePageActivated(CyWizardPageSelectionCancelEventArgs cea)
		{
			if(this.pageActivated != null)
				this.pageActivated(this, cea);
		}

		/// <summary>
		/// Fires the PageDeactivating event method.
		/// </summary>
		/// <param name="cea"></param>
		protected virtual void FirePageDeactivating(CyWizardPageSelectionCancelEventArgs cea)
		{
			if(this.pageDeactivating != null)
				this.pageDeactivating(this, cea);
		}

		/// <summary>
		/// Fires the PageDeactivated event method.
		/// </summary>
		/// <param name="cea"></param>
		protected virtual void FirePageDeactivated(CyWizardPageSelectionCancelEventArgs cea)
		{
			if(this.pageDeactivated != null)
				this.pageDeactivated(this, cea);
		}

		#region Constructor

		/// <summary>
		/// Initializes the dialog.
		/// </summary>
		public CyWizard()
		{
			InitializeComponent();

			// Both handlers are removed again in Dispose.
			this.InitDialog += OnInitDialog;
			this.FinishingDialog += OnFinishingDialog;
		}

		#endregion

		#region Cleanup

		/// <summary>Release all resources being used.</summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (this.components != null) 
				{
					this.components.Dispose();
				}

				this.InitDialog -= OnInitDialog;
				this.FinishingDialog -= OnFinishingDialog;
			}
			base.Dispose( disposing );
		}

		#endregion

		#region ShowDialog

		/// <summary>Shows the wizzard as a dialog box, without specifying an initial dialog data values in the pages.</summary>
		/// <returns>A <see cref="System.Windows.Forms.DialogResult"/> value indicating the dialog result.</returns>
		public new DialogResult ShowDialog() { return ShowDialog(null, null); }

		/// <summary>Shows the wizzard as a dialog box given a <see cref="System.Windows.Forms.IWin32Window"/> acting as the owner
		/// without specifying an initial dialog data values in the pages.</summary>
		/// <returns>A <see cref="System.Windows.Forms.DialogResult"/> value indicating the dialog result.</returns>
		/// <param name="owner">Any object that implements <see cref="System.Windows.Forms.IWin32Window"/> that represents the top-level window that will own the modal dialog box.</param>
		public new DialogResult ShowDialog(System.Windows.Forms.IWin32Window owner) { return ShowDialog(owner, null); }

		/// <summary>Shows the wizzard as a dialog box given an <see cref="System.Windows.Forms.IWin32Window"/> acting as the owner.
		/// The pages are filled with dialiog data given by <paramref name="originalDataObjects"/>.</summary> 
		/// <returns>A <see cref="System.Windows.Forms.DialogResult"/> value indicating the dialog result.</returns>
		/// <param name="owner">Any object that implements <see cref="System.Windows.Forms.IWin32Window"/> that represents the top-level window that will own the modal dialog box.</param>
		/// <param name="originalDataObjects">An IList filled with <see cref="Torvolio.CyGUI.Base.CyDialogData"/> value objects containing the original dialog 
		/// values that will be passed to the wizard pages. All pages must be derived from CyWizardPage and interact with the CyDialogData objects.</param>
		public DialogResult ShowDialog(System.Windows.Forms.IWin32Window owner, IList originalDataObjects)
		{
			return this.ShowDialog(owner, originalDataObjects, -1);
		}

		/// <summary>Shows the wizzard as a dialog box given an <see cref="System.Windows.Forms.IWin32Window"/> acting as the owner.
		/// The pages are filled with dialiog data given by <paramref name="originalDataObjects"/>.</summary> 
		/// <returns>A <see cref="System.Windows.Forms.DialogResult"/> value indicating the dialog result.</returns>
		/// <param name="owner">Any object that implements <see cref="System.Windows.Forms.IWin32Window"/> that represents the top-level window that will own the modal dialog box.</param>
		/// <param name="originalDataObjects">An IList filled with <see cref="Torvolio.CyGUI.Base.CyDialogData"/> value objects containing the original dialog 
		/// values that will be passed to the wizard pages. All pages must be derived from CyWizardPage and interact with the CyDialogData objects.</param>
		/// <param name="preselectPage">The index of the selected for preselection.</param>
		public DialogResult ShowDialog(System.Windows.Forms.IWin32Window owner, IList originalDataObjects, int preselectPage)
		{
			// A null list becomes an empty one so the loops below run without null checks. The
			// wizard then works on clones, and the originals change only when the dialog ends with
			// OK.
			this.originalDataObjects = originalDataObjects ?? new System.Collections.ArrayList();

			System.Collections.ArrayList arlDataObjects = new System.Collections.ArrayList(this.originalDataObjects.Count);

			// Each item is cast to CyDialogData by the foreach, so an item of any other type
			// throws an InvalidCastException here.
			foreach(CyDialogData cdda in this.originalDataObjects)
			{
				arlDataObjects.Add(cdda.Clone());
			}

			foreach(object obj in arlDataObjects)
			{
				CyDialogData cdd = obj as CyDialogData;
				ICyWizardPageProvider icwpp = cdd as ICyWizardPageProvider;

				if(icwpp != null)
				{
					// A data object can supply its own pages. This runs before the page count
					// check, so a wizard may start with no pages added by the caller.
					icwpp.AddWizardPages(new CyWizardPageArgs(this));
				}
			}

			// With no pages the wizard is never shown, no events fire and Abort is returned.
			if(this.wizardPages.Count == 0)
			{
				System.Windows.Forms.MessageBox.Show(owner, ResourceHelper.GetString("msgAbortBasePropertiesDialogPagesMissing"), ResourceHelper.GetString("msgAbortBaseObjectDialogTitle"), MessageBoxButtons.OK, MessageBoxIcon.Stop);
				return System.Windows.Forms.DialogResult.Abort;
			}
			
			// Each clone gets the whole list of clones, so a page can see the other objects being
			// edited, not only its own.
			foreach(object obj in arlDataObjects)
				((CyDialogData)obj).DialogDataObjects = arlDataObjects;

            this.iinitializeEventArgs = new CyInitDialogEventArgs(arlDataObjects);

			// The constructor hooks OnInitDialog to this event, so the first page is activated
			// here, before the pages get PageInitialized.
			this.FireInitDialog(this.iinitializeEventArgs);

			foreach(CyWizardPage cwp in this.wizardPages)
			{
				cwp.FirePageInitialized(this.iinitializeEventArgs);
			}

            this.ifinishingEventArgs = new CyFinishDialogEventArgs(arlDataObjects, DialogResult.Cancel);
            // A preselect index outside the page range is ignored and the wizard stays on page 0.
            // A valid one is a forward move from page 0, so any PagesToSkipCount already set is
            // added to it.
            if (preselectPage >= 0 && preselectPage < wizardPages.Count)
            {
                CurrentPageIndex = preselectPage;
            }

			// For a modal dialog this blocks until the form closes. The button handlers and
			// OnWizardClosing set Result first, so the value returned by the form overwrites it.
			this.ifinishingEventArgs.Result = base.ShowDialog(owner);

			if(this.ifinishingEventArgs.Result == DialogResult.OK)
			{
				// Make sure that only the active page has got dialog data
				foreach(object obj in arlDataObjects)
				{
					((CyDialogData)obj).DialogDataObjects = null;
				}

				// Clones sit at the same index as their originals, so the originals are paired
				// with their clones by position. CopyValuesFrom runs before OnChanged, so
				// listeners see the new values.
				for(int index = 0; index < this.originalDataObjects.Count; index++)
				{
					CyDialogData cdd = this.originalDataObjects[index] as CyDialogData;
					if(cdd != null)
					{
						cdd.CopyValuesFrom(arlDataObjects[index] as CyDialogData);

						cdd.UpdateDialogData();
					}
				}
			}

			// FinishedDialog and PageFinished fire for every result, including Cancel. Handlers
			// check Result to tell the cases apart.
			this.FireFinishedDialog();

			foreach(CyWizardPage cwp in this.wizardPages)
			{
				cwp.FirePageFinished(this.ifinishingEventArgs);
			}

			return this.ifinishingEventArgs.Result;
		}

        /// <summary>
        /// Shows the wizard.
        /// </summary>
        public void Show(bool reactivateModalDialog)
	    {
            this.reactivateModalDialog = reactivateModalDialog;
            base.Show();
	    }

	    #endregion

		#region AddWizardPage

		/// <summary>
		/// Add wizard page.
		/// </summary>
		/// <param name="wizardPage">The wizard page that will be added at the end of the dialog.</param>
		public void AddWizardPage(CyWizardPage wizardPage)
		{
			wizardPage.ParentWizard = this;
			this.wizardPages.Add(wizardPage);
		}

		#endregion

		#region MoveTextPosition

		/// <summary>
		/// Moves the text to the specified position.
		/// </summary>
		/// <param name="x">Horizontal movement offset.</param>
		/// <param name="y">Vertical movement offset.</param>
		public void MoveTextPosition(int x, int y)
		{
			lblText.Left += x;
			lblText.Top += y;
		}

		#endregion

		#region CustomInitialize

		/// <summary>
		/// Initializes the custom button.
		/// </summary>
		public void InitializeAdditionalButton(string buttonText, bool visible, bool closeTheWizard, DialogResult btnResult = DialogResult.OK, int horizontalOffset = 0)
		{
			this.btnAdditional.AutoSize = true;
			int oldLeft = this.btnAdditional.Left;
			this.btnAdditional.Text = buttonText;
			this.btnAdditional.DialogResult = btnResult;
			// AutoSize lets the button grow to fit its text. It is never narrower than the Next
			// button.
			if(this.btnAdditional.Width < this.btnNext.Width)
			{
				this.btnAdditional.AutoSize = false;
				this.btnAdditional.Width = this.btnNext.Width;
			}
			this.closesTheWizard = closeTheWizard;
			this.btnAdditional.Visible = visible;

			// When Help is hidden, the button takes the Help button's place. The offset is added
			// after that.
			this.btnAdditional.Left = this.btnHelp.Visible ? oldLeft : this.btnHelp.Left;
			this.btnAdditional.Left += horizontalOffset;
		}
		#endregion

		#region Events
		/// <summary>
		/// Fires the InitDialog event.
		/// </summary>
		/// <param name="e">The dialog data.</param>
		internal virtual void FireInitDialog(CyInitDialogEventArgs e)
		{
			if(this.InitDialog != null)
				this.InitDialog(this, e);
		}

		/// <summary>
		/// Fires the FinishingDialog event with the finishing dialog data.
		/// </summary>
		internal virtual void FireFinishingDialog()
		{
			if(this.FinishingDialog != null)
				this.FinishingDialog(this, this.ifinishingEventArgs);
		}

		/// <summary>
		/// Fires the FinishedDialog event.
		/// </summary>
		internal virtual void FireFinishedDialog()
		{
			if(this.FinishedDialog != null)
				this.FinishedDialog(this, this.ifinishingEventArgs);
		}

		#endregion

		#region OnBack

		/// <summary>
		/// Handes the back button event.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments.</param>
		private void OnBtnBackClick(object sender, System.EventArgs e)
		{
			this.CurrentPageIndex = currentPageIndex - 1;
		}

		#endregion
		
		#region OnNext
		/// <summary>
		/// Handles the next button click event.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments.</param> 
		private void OnBtnNextClick(object sender, System.EventArgs e)
		{
			this.userClosing = false;
			//wenn die letzte Seite aktiv ist, jedoch der Dialog nicht geblockt ist, wird er beendet
			if(this.LastPageActive)
			{
				// These args exist only once ShowDialog with a data list has run. Otherwise
				// userClosing stays false, and OnWizardClosing then refuses closes that have no
				// user reason.
				if(this.ifinishingEventArgs != null)
				{
					this.ifinishingEventArgs.Cancel = false;
				    this.ifinishingEventArgs.Result = DialogResult.OK;
				    this.userClosing = true;
				}
                // A modal wizard closes through the Next button's DialogResult of OK. While
                // BlockClosing is set that result is None, so a modal wizard stays open. A
                // non-modal wizard has to be closed explicitly.
                if (!Modal)
                    Close();
			}
			else
			{
				this.CurrentPageIndex = currentPageIndex + 1;
			}
			
		}

        /// <summary>
        /// Processes a command key.
        /// </summary>
        /// <param name="msg">A System.Windows.Forms.Message, passed by reference, that represents the window message to process.</param>
        /// <param name="keyData">One of the System.Windows.Forms.Keys values that represents the key to process.</param>
        /// <returns>true if the character was processed by the control; otherwise, false.</returns>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            // With AvoidCancelOnEsc set, Escape is swallowed so it does not fire the cancel
            // button.
            if (keyData == Keys.Escape && AvoidCancelOnEsc)
                return true;
            return base.ProcessCmdKey(ref msg, keyData);
        }

	    /// <summary>
		/// Handles the cancel button click event.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments.</param> 
		private void OnBtnCancelClick(object sender, System.EventArgs e)
		{
			this.userClosing = false;

			if(this.ifinishingEventArgs != null)
			{
				this.ifinishingEventArgs.Cancel = false;
				this.ifinishingEventArgs.Result = DialogResult.Cancel;
				this.userClosing = true;
			}

			// A modal wizard whose cancel button still has DialogResult Cancel is closed by the
			// form itself, so Close is called only in the other cases.
			if(!Modal || this.btnCancel.DialogResult != DialogResult.Cancel)
                Close();
		}

		#endregion

		#region OnHelp

		/// <summary>
		/// Handles the show help button click event.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments.</param> 
		private void OnBtnHelpClick(object sender, EventArgs e)
		{
			string hp = HelpPage ?? "";

			switch(HelpType)
			{
			case DialogHelpType.HtmlPage:
				// An HtmlPage help type without a page falls back to the table of contents.
				if(string.IsNullOrEmpty(hp))
					System.Windows.Forms.Help.ShowHelp(this, this.HelpFile, HelpNavigator.TableOfContents);
				else
					System.Windows.Forms.Help.ShowHelp(this, this.HelpFile, hp);
				break;
			case DialogHelpType.Search:
				System.Windows.Forms.Help.ShowHelp(this, this.HelpFile, HelpNavigator.Find, hp);
				break;
			case DialogHelpType.Index:
				System.Windows.Forms.Help.ShowHelp(this, this.HelpFile, HelpNavigator.Index);
				break; 
			case DialogHelpType.Content:
			default:
				System.Windows.Forms.Help.ShowHelp(this, this.HelpFile, HelpNavigator.TableOfContents);
				break; 
			}
		}

		#endregion

		#region OnVisibleChanged

		/// <summary>
		/// Handles the visible changed event.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments.</param> 
		private void OnWizardVisibleChanged(object sender, System.EventArgs e)
		{
			if(this.Visible)
			{
				System.Drawing.Size size = new System.Drawing.Size();
			
				foreach(CyWizardPage cwp in this.wizardPages)
				{
					if(size.Height < cwp.Size.Height)
						size.Height = cwp.Size.Height;

					if(size.Width < cwp.Size.Width)
						size.Width = cwp.Size.Width;
				}

				// The form height changes by the difference between the page panel and the tallest
				// page, so the header and footer keep their size. The width only grows.
				this.Height = this.Height - this.panelPage.Height + size.Height;

				if(size.Width > this.Width)
					this.Width = size.Width;

                CenterToScreen();
			}
		}
		#endregion
		#region OnAdditional

		/// <summary>
		/// Handles the additional click event.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments.</param>
		private void OnBtnAdditionalClick(object sender, EventArgs e)
		{
			// Without closesTheWizard nothing runs here, but the button's DialogResult can still
			// close a modal wizard.
			if(this.closesTheWizard)
			{
				if(this.ifinishingEventArgs != null)
				{
					this.ifinishingEventArgs.Cancel = false;
					this.ifinishingEventArgs.Result = DialogResult.OK;
					this.userClosing = true;
				}

			    // Handlers receive null event arguments.
			    if (this.AdditionalButtonClicked != null)
			        this.AdditionalButtonClicked(this, null);

                if (!Modal)
                    Close();
			}
		}
		#endregion

		#region Enventhandler

		/// <summary>
		/// Called at CyWizard load.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments.</param>
		protected virtual void OnWizardLoad(object sender, EventArgs e) {}

		/// <summary>
		/// Called at CyWizard closing.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments.</param>
		protected virtual void OnWizardClosing(object sender, System.ComponentModel.CancelEventArgs e)
		{
            // Mono closes a modal wizard as soon as the Finish or Cancel button hands the form its DialogResult, before
            // the button's Click handler has run: such a close is taken as Finish, or as Cancel.
            if(!this.userClosing && this.DialogResult == DialogResult.OK && this.LastPageActive)
                OnBtnNextClick(this.btnNext, EventArgs.Empty);
            else if(this.DialogResult == DialogResult.Cancel)
                OnBtnCancelClick(this.btnCancel, EventArgs.Empty);
            FormClosingEventArgs eCasted = e as FormClosingEventArgs;
			// A close not started by a button here and not by the user, for example one requested
			// by the system or the owner, is refused.
			if(this.userClosing == false && eCasted != null && eCasted.CloseReason != CloseReason.UserClosing)
			{
				e.Cancel = true;
				return;
			}

			this.FireFinishingDialog();
			
			// Handlers of FinishingDialog, including OnFinishingDialog and the pages, can set
			// Cancel to keep the wizard open.
			if(this.ifinishingEventArgs != null && this.ifinishingEventArgs.Cancel)
			{
				e.Cancel = true;
			}
		}

		/// <summary>
		/// Called at CyWizard closed.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments.</param>
		protected virtual void OnWizardClosed(object sender, EventArgs e)
		{
		    // Only a non-modal wizard shown with Show(true) takes this path. It repeats the
		    // write-back and finish events that ShowDialog does after a modal close.
		    if (reactivateModalDialog && userClosing)
		    {
                if (ifinishingEventArgs.Result == DialogResult.OK)
                {
                    // Make sure that only the active page has got dialog data
                    foreach (object obj in ifinishingEventArgs.DataList)
                    {
                        ((CyDialogData)obj).DialogDataObjects = null;
                    }

                    for (int index = 0; index < originalDataObjects.Count; index++)
                    {
                        CyDialogData cdd = originalDataObjects[index] as CyDialogData;
                        if (cdd != null)
                        {
                            cdd.CopyValuesFrom(ifinishingEventArgs.DataList[index] as CyDialogData);

                            cdd.UpdateDialogData();
                        }
                    }
                }

                FireFinishedDialog();

                foreach (CyWizardPage cwp in this.wizardPages)
                {
                    cwp.FirePageFinished(ifinishingEventArgs);
                }
		    }
            else
            {
                // A modal wizard gets FinishedDialog from ShowDialog, so it fires here only when
                // the wizard is non-modal.
                if (!Modal)
                    FireFinishedDialog();
            }
		}

		/// <summary>
		/// Handles the first InitDialog event.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments.</param>
		protected virtual void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			this.CurrentPageIndex  = 0;

			// initialize the border style of the controls
			foreach(object co in this.Controls)
			{
				CyDialog.SetBorderStyle((Control)co);
			}
		}

		/// <summary>
		/// Handles the last FinishingDialog  event.
		/// </summary>
		/// <param name="sender">The event sender.</param>
		/// <param name="e">The event arguments.</param>
		protected virtual void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
		{
			// FinishPage runs only for the page being shown. After that, every page gets
			// PageFinishing, including pages the user never visited.
			if(e.Result != DialogResult.OK)
				return;

			this.wizardPages[this.currentPageIndex].FinishPage();

			// let all pages process their input data
			foreach(CyWizardPage cwp in this.wizardPages)
			{
				cwp.FirePageFinishing(this.ifinishingEventArgs);
			}
		}
		#endregion

		#region Properties

		/// <summary>Gets or sets a value indicating if the dialog may not be closed.</summary>
		/// <value>If true, the next button does not close the dialog.</value>
		public bool BlockClosing
		{
			get { return this.blockClosing; }
			set
			{
				this.blockClosing = value;

				if(value)
					this.btnNext.DialogResult = DialogResult.None;
				else
					this.btnNext.DialogResult = DialogResult.OK;
			}
		}


		/// <summary>Gets or sets a value indicating if the current page is the last page although there are more pages.</summary>
		/// <value>If you set CurrentPageIsLastPage to true and there are more pages then the next button will show 
		/// "Finish" and the back button and pages next to the current page are not shown.</value>
		public bool CurrentPageIsLastPage
		{
			get { return this.currentPageIsLastPage; }
			set 
			{ 
				this.currentPageIsLastPage = value;
				this.AdjustButtons();
			}
		}

		/// <summary>Gets a value indicating whether the user has closed the dialog by a button.</summary>
		public bool UserClosing
		{
			get { return this.userClosing; }
		}

		/// <summary>Sets the header image to image.</summary>
		public System.Drawing.Image HeaderImage 
		{ 
			set 
			{
				this.panelHeader.BackgroundImage = value;
				// Without an image the panel keeps its vertical gradient. With an image the
				// gradient is turned off.
				this.panelHeader.ForeColor = (value == null ? System.Drawing.Color.LightSteelBlue : System.Drawing.Color.Transparent);
				this.panelHeader.GradientMode = value == null ? Torvolio.CyGUI.Controls.CyPanel.PanelGradientMode.Vertical : Torvolio.CyGUI.Controls.CyPanel.PanelGradientMode.None;
							}

		}
		/// <summary>Sets the footer image to image.</summary>
		public System.Drawing.Image FooterImage 
		{ 
			set 
			{
				this.panelFooter.BackgroundImage = value;
			}
		}

		/// <summary>Get or set if the divider is visible.</summary>
		public bool ShowDivider
		{
			set 
			{
				this.grpDivider.Visible = value;
			}
		}

		/// <summary>Get or set if the additional button is visible.</summary>
		public bool AdditionalButtonVisible
		{
			set 
			{
				this.btnAdditional.Visible = value;
			}
		}

		/// <summary>Returns a <see cref="System.Collections.IList"/> that holds the pages added by the user.</summary>
		public System.Collections.IList WizardPages { get { return this.wizardPages; } }

		/// <summary>Gets or sets the number of pages to skip between two pages.</summary>
		public int PagesToSkipCount
		{
			get{ return this.pagesToSkipCount; }
			set
			{
				this.pagesToSkipCount = value;
				AdjustButtons();
			}
		}
		#endregion

		#region Helper methods

		/// <summary>Gets whether the last page is active.</summary>
		public bool LastPageActive
		{
			get
			{
				// The page jump that PagesToSkipCount causes counts as reaching the end. Example:
				// 5 pages, index 2 and a skip of 2 give 2 + 2 >= 4, so Next shows Finish.
				return (this.currentPageIndex + this.pagesToSkipCount >= this.wizardPages.Count - 1) || this.currentPageIsLastPage;
			}
		}

        /// <summary>
        /// Gets or sets a value indicating whether the dialog could be closed by pressing ESC.
        /// </summary>
        public bool AvoidCancelOnEsc { get; set; }
		private int CurrentPageIndex
		{
			set
			{
				// Setting the current index again does nothing, so no page events fire and the
				// buttons are not updated.
				if(this.currentPageIndex == value)
					return;

				// This check runs before the skip is added, so the skip can still push the final
				// index out of range. InitializePage catches that case.
				if(value < 0 || value >= this.wizardPages.Count)
				{
					throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("CurrentPageIndex");
				}

				// get old page index for decison path
				int oldPageIndex = this.currentPageIndex;

				// set new page index
				this.currentPageIndex = value;

				// True means the change failed or was cancelled. The old index is then restored,
				// which also undoes any skip InitializePage added to currentPageIndex.
				bool res = InitializePage(oldPageIndex, this.currentPageIndex);

				// if there was an error during initializing the page return to the intial state
				if(res)
					this.currentPageIndex = oldPageIndex;

				// processing page events
				AdjustButtons();
			}
		}

		private bool InitializePage(int oldPageIndex, int newPageIndex)
		{ 
			// check if page was forwarded in
			if(oldPageIndex < newPageIndex)
			{
				// The skip applies only to forward moves. It is reset to 0 after every change, so
				// each setting of PagesToSkipCount affects only one move. Example: from page 1
				// with a skip of 2, Next goes to page 4.
				newPageIndex += this.pagesToSkipCount;
				this.currentPageIndex += this.pagesToSkipCount;
			}
			this.pagesToSkipCount = 0;

			// check if page is valid and get the pages for event arguments
			CyWizardPage oldPage = null;
			if(oldPageIndex >= 0 && oldPageIndex < this.wizardPages.Count)
				oldPage = (CyWizardPage)this.wizardPages[oldPageIndex];
				
			// we mus have a page to initialize
			if(newPageIndex < 0 || newPageIndex >= this.wizardPages.Count)
				return true;
					
			CyWizardPage page = (CyWizardPage)this.wizardPages[newPageIndex];

			// fire deactivating event
			CyWizardPageSelectionCancelEventArgs cea = new CyWizardPageSelectionCancelEventArgs(oldPage, page);

			// Event order: PageDeactivating on the old page, PageActivating on the new one, then
			// the panel swap, then PageDeactivated and PageActivated. A cancel in either -ing
			// event leaves the shown page unchanged.
			if(oldPage != null)
			{
				this.FirePageDeactivating(cea);
				oldPage.OnPageDeactivating(this, cea);
			}
				
			if(cea.Cancel)
				return true;

			ISupportPreInitialize iPreInit = null;
			if(page != null)
				iPreInit = page as ISupportPreInitialize;

			// initialize the new page
			if(iPreInit != null && iPreInit.PreInitialized)
			{
				iPreInit.PostInitialize();
				page.FirePageInitialized(this.iinitializeEventArgs);			// PageInitialized
			}

			// fire initialized event
			if(page != null)
			{
				this.FirePageActivating(cea);
				page.OnPageActivating(this, cea);
			}

			// canceled from page:
			if(cea.Cancel)
				return true;

			// replace display panel with page  
			this.panelPage.Controls.Clear();
			// The panel holds only one page at a time, so pages not being shown are not children
			// of the form.
			this.panelPage.Controls.Add(this.wizardPages[this.currentPageIndex]);

			// if oldPage was initialized
			this.lblDescription.Text = ((CyWizardPage)this.wizardPages[this.currentPageIndex]).Description;
			if(oldPage != null)
			{
				oldPage.OnPageDeactivated(this, cea);
				this.FirePageDeactivated(cea);
			}

			// if page was initialized
			if(page != null)
			{
				page.OnPageActivated(this, cea);
				this.FirePageActivated(cea);
			}

			// update the title
			this.lblText.Text = ((CyWizardPage)this.wizardPages[this.currentPageIndex]).Text;

			return false;
		}

		public virtual void AdjustButtons()
		{
			// depend on weather current page is last page or not
			if(LastPageActive)
			{
				this.btnNext.Text = ResourceHelper.GetString("strWizardFinish");
			}
			else
			{
				this.btnNext.Text = ResourceHelper.GetString("strWizardNext");
			}
			// disable back button on first page
			this.btnBack.Enabled = (this.currentPageIndex != 0);
			// Only Finish closes a modal wizard; Next on an earlier page moves on. (Mono reports
			// such a close as UserClosing, so OnWizardClosing would not hold the wizard open.)
			this.btnNext.DialogResult = (LastPageActive && !this.blockClosing) ? DialogResult.OK : DialogResult.None;
		}

		#endregion // Helper Methods
		
		#region ICyDialogHelpProvider Members

		/// <summary>
		/// Gets the help file.
		/// </summary>
		/// <value>
		/// The help file.
		/// </value>
		public string HelpFile
		{
			get
			{
				// The first page (index 0) never provides its own help file and always uses the
				// HelpFileName app setting.
				if(this.currentPageIndex > 0 && this.currentPageIndex < wizardPages.Count)
				{
					ICyDialogHelpProvider helpProvider = wizardPages[this.currentPageIndex] as ICyDialogHelpProvider;
					if(helpProvider != null)
						return helpProvider.HelpFile;
				}
				return System.Configuration.ConfigurationManager.AppSettings["HelpFileName"];
			}
		}

		/// <summary>
		/// Gets the help page specified by the client.
		/// </summary>
		/// <value>The help page.</value>
		public virtual string HelpPage
		{
			get
			{
				if(this.currentPageIndex > 0 && this.currentPageIndex < this.wizardPages.Count)
				{
					ICyDialogHelpProvider helpProvider =  this.wizardPages[this.currentPageIndex] as ICyDialogHelpProvider;
					if(helpProvider != null)
						return helpProvider.HelpPage;
					else
						return this.wizardPages[this.currentPageIndex].GetType().FullName;
				}

				return "";
			}
		}

		/// <summary>
		/// Gets the help type used by the help system of the dialog.
		/// </summary>
		/// <value>The help type.</value>
		public virtual DialogHelpType HelpType
		{
			get{ return this.helpType; }
		}
		#endregion


		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CyWizard));
            this.panelPage = new System.Windows.Forms.Panel();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.panelFooter = new System.Windows.Forms.Panel();
            this.btnAdditional = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.btnBack = new System.Windows.Forms.Button();
            this.btnNext = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.grpDivider = new System.Windows.Forms.GroupBox();
            this.panelHeader = new Torvolio.CyGUI.Controls.CyPanel();
            this.lblDescription = new System.Windows.Forms.Label();
            this.lblText = new System.Windows.Forms.Label();
            this.panelFooter.SuspendLayout();
            this.panelHeader.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelPage
            // 
            resources.ApplyResources(this.panelPage, "panelPage");
            this.panelPage.Name = "panelPage";
            // 
            // panelFooter
            // 
            resources.ApplyResources(this.panelFooter, "panelFooter");
            this.panelFooter.Controls.Add(this.btnAdditional);
            this.panelFooter.Controls.Add(this.btnHelp);
            this.panelFooter.Controls.Add(this.btnBack);
            this.panelFooter.Controls.Add(this.btnNext);
            this.panelFooter.Controls.Add(this.btnCancel);
            this.panelFooter.Name = "panelFooter";
            // 
            // btnAdditional
            // 
            resources.ApplyResources(this.btnAdditional, "btnAdditional");
            this.btnAdditional.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnAdditional.Name = "btnAdditional";
            this.btnAdditional.UseVisualStyleBackColor = true;
            this.btnAdditional.Click += new System.EventHandler(this.OnBtnAdditionalClick);
            // 
            // btnHelp
            // 
            resources.ApplyResources(this.btnHelp, "btnHelp");
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.OnBtnHelpClick);
            // 
            // btnBack
            // 
            resources.ApplyResources(this.btnBack, "btnBack");
            this.btnBack.Name = "btnBack";
            this.btnBack.UseVisualStyleBackColor = true;
            this.btnBack.Click += new System.EventHandler(this.OnBtnBackClick);
            // 
            // btnNext
            // 
            resources.ApplyResources(this.btnNext, "btnNext");
            this.btnNext.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnNext.Name = "btnNext";
            this.btnNext.UseVisualStyleBackColor = true;
            this.btnNext.Click += new System.EventHandler(this.OnBtnNextClick);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.OnBtnCancelClick);
            // 
            // grpDivider
            // 
            resources.ApplyResources(this.grpDivider, "grpDivider");
            this.grpDivider.Name = "grpDivider";
            this.grpDivider.TabStop = false;
            // 
            // panelHeader
            // 
            this.panelHeader.BackColor = System.Drawing.Color.White;
            resources.ApplyResources(this.panelHeader, "panelHeader");
            this.panelHeader.Controls.Add(this.lblDescription);
            this.panelHeader.Controls.Add(this.lblText);
            this.panelHeader.ForeColor = System.Drawing.Color.LightSteelBlue;
            this.panelHeader.GradientMode = Torvolio.CyGUI.Controls.CyPanel.PanelGradientMode.Vertical;
            this.panelHeader.Name = "panelHeader";
            // 
            // lblDescription
            // 
            resources.ApplyResources(this.lblDescription, "lblDescription");
            this.lblDescription.BackColor = System.Drawing.Color.Transparent;
            this.lblDescription.ForeColor = System.Drawing.Color.Black;
            this.lblDescription.Name = "lblDescription";
            // 
            // lblText
            // 
            resources.ApplyResources(this.lblText, "lblText");
            this.lblText.BackColor = System.Drawing.Color.Transparent;
            this.lblText.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(124)))), ((int)(((byte)(128)))), ((int)(((byte)(135)))));
            this.lblText.Name = "lblText";
            // 
            // CyWizard
            // 
            this.AcceptButton = this.btnNext;
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.grpDivider);
            this.Controls.Add(this.panelFooter);
            this.Controls.Add(this.panelHeader);
            this.Controls.Add(this.panelPage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CyWizard";
            this.ShowInTaskbar = false;
            this.Closing += new System.ComponentModel.CancelEventHandler(this.OnWizardClosing);
            this.Closed += new System.EventHandler(this.OnWizardClosed);
            this.Load += new System.EventHandler(this.OnWizardLoad);
            this.VisibleChanged += new System.EventHandler(this.OnWizardVisibleChanged);
            this.KeyDown += new KeyEventHandler(this.OnWizardKeyDown);
            this.panelFooter.ResumeLayout(false);
            this.panelFooter.PerformLayout();
            this.panelHeader.ResumeLayout(false);
            this.panelHeader.PerformLayout();
            this.ResumeLayout(false);

		}

		private void OnWizardKeyDown(object c, KeyEventArgs e)
		{
			if(WizardKeyDown != null)
				WizardKeyDown(c, e);
		}

		#endregion
	}
}
