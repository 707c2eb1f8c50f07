/*
 * Implements a base dialog form whose side bar (defaultGroup) holds OK and Cancel plus an optional
 * set of small icon buttons chosen by DialogCreateFlags. The flags constructor creates those
 * buttons: Apply and the help buttons stack downward below Cancel, and the preset, preview,
 * options and resize items stack upward from the bar's bottom. Each time the form becomes visible,
 * RelocateDynamicButtons re-stacks the visible ones and recomputes minimumDialogHeight. Closing
 * goes through finishDialogArgs, which the OK/Cancel handlers, the Closing handler and the
 * FinishingDialog/FinishedDialog events share, so subscribers can read the result or veto the
 * close. Empty virtual hooks (post-update, first activation, context buttons) are where derived
 * dialogs plug in.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using Torvolio.PrilaZo;

using Torvolio.CyGUI.Controls;

using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Summary description for CyBaseDialog.
	/// </summary>
	public class CyBaseDialog : Form, ICyDialogHelpProvider
	{
		#region Controls
		/// <summary>
		/// Side bar that owns every button; its height fixes where the bottom-up stack starts, and
		/// its width feeds ControlBarWidth.
		/// </summary>
		private UltraGroupBox           defaultGroup;
		/// <summary>
		/// Owned by the dialog and disposed in Dispose; the constructors and CreateDynamicButtons
		/// attach each button's localized tip to it.
		/// </summary>
		private readonly System.Windows.Forms.ToolTip tooltips = new System.Windows.Forms.ToolTip();
		private UltraButton				btnOk;
		private UltraButton				btnCancel;
		/// <summary>
		/// Disposed in Dispose only when it is non-null.
		/// </summary>
		private readonly System.ComponentModel.IContainer   components;
		/// <summary>
		/// The dynamic buttons stay null unless CreateDynamicButtons created them, so layout code
		/// null-checks each one before use.
		/// </summary>
		protected UltraButton               btnApply;
		protected UltraButton               btnDefault;
		protected UltraButton               btnHelp;
		protected UltraButton               btnHtmlHelp;
		protected UltraButton               btnOptions;
		protected UltraButton               btnPreview3D;
		protected UltraButton               btnPresetNew;
		protected UltraButton               btnPresetOpen;
		protected UltraButton               btnPresetSave;
		/// <summary>
		/// Created only with DialogCreateFlags.SizableArrow, which none of the flag presets below
		/// contain.
		/// </summary>
		private UltraPictureBox             picSizable;
		#endregion		


		#region Tool Windows
		/// <summary>
		/// Tool windows that derived dialogs can open; optionChanged events from the options window
		/// are forwarded through optionsWindow_OptionChanged.
		/// </summary>
		protected PreviewToolWindow		previewWindow;
		protected OptionsToolWindow		optionsWindow;
		#endregion		


		#region Class members
		//
		protected DialogHelpType helpType;
		//
		/// <summary>
		/// In case of modeless dialogs, the following members
		/// are necessary for transporting the state information
		/// arisen from dialog closure.
		/// </summary>
		internal CyInitDialogEventArgs       initDialogArgs;
		/// <summary>
		/// Holds Cancel and Result; OK/Cancel clicks and the Closing handler write it, and
		/// FinishingDialog/FinishedDialog subscribers receive it as their argument, even when it is
		/// null.
		/// </summary>
		internal CyFinishDialogEventArgs     finishDialogArgs;
		//
		public const int layoutGapSmall = 4;
		//
		public const int dotnet45Gap = 10;
		//
		public const int layoutGapNormal = 8;
		//
		public const DialogCreateFlags defaultCreateFlags = DialogCreateFlags.ApplyButton |
			DialogCreateFlags.DefaultButton | DialogCreateFlags.HelpButton | DialogCreateFlags.PresetNewButton |
			DialogCreateFlags.PresetOpenButton | DialogCreateFlags.PresetSaveButton | DialogCreateFlags.Preview3DButton;
		//
			public const DialogCreateFlags minCreateFlags = DialogCreateFlags.DefaultButton | DialogCreateFlags.HelpButton |
			DialogCreateFlags.PresetNewButton | DialogCreateFlags.PresetOpenButton | DialogCreateFlags.PresetSaveButton |
			DialogCreateFlags.Preview3DButton;
		//
		public const DialogCreateFlags allCreateFlags = DialogCreateFlags.ApplyButton |
			DialogCreateFlags.DefaultButton | DialogCreateFlags.HelpButton | DialogCreateFlags.PresetNewButton |
			DialogCreateFlags.PresetOpenButton | DialogCreateFlags.PresetSaveButton | DialogCreateFlags.Preview3DButton |
			DialogCreateFlags.OptionsButton;
		//
		protected Control initiallyFocusedControl = null;
		//
		protected int minimumDialogHeight = 100;
		//
		private bool firstActivation = true;
		//
		private string customizedDialogTitle = null;
		#endregion


		#region Constructor & Destructor
		/// <summary>
		/// InitializeComponent must run first, because AcceptButton, CancelButton and the tooltips
		/// refer to btnOk and btnCancel, which only exist after it.
		/// </summary>
		public CyBaseDialog()
		{
			#region Visual Studio .Net generated code
			//
			// Required for Windows Form Designer support
			//
			this.InitializeComponent();
			//
			AcceptButton = btnOk;
			//
			CancelButton = btnCancel;
			//
			tooltips.InitialDelay = 300;
			// Tooltip text comes from ResourceHelper by key, so a missing key shows whatever
			// GetString returns for it.
			tooltips.SetToolTip(btnOk, ResourceHelper.GetString("tipOk"));
			tooltips.SetToolTip(btnCancel, ResourceHelper.GetString("tipCancel"));
		    #endregion
		}
		//
		public CyBaseDialog(DialogCreateFlags dialogCreateFlags) : this()
		{
			// Runs after this(), so btnOk, btnCancel and defaultGroup already exist and their
			// positions can seed the button layout.
			CreateDynamicButtons(dialogCreateFlags);
		}
		//
		protected override void Dispose(bool disposing)
		{
			// When disposing is false (finalizer path), managed members are left alone and only
			// the base class cleans up.
			if (disposing && (components != null))
				components.Dispose();
			// The tooltip is created in a field initializer, not in components, so it needs its
			// own Dispose call.
			if (disposing)
				tooltips.Dispose();
			base.Dispose(disposing);
		}
		#endregion


		#region Properties.
		/// <summary>
		/// Exposed so derived dialogs can register tips on their own controls with the same delay.
		/// </summary>
		public System.Windows.Forms.ToolTip ToolTips => tooltips;
		//
		public int ControlBarWidth => defaultGroup.Width + layoutGapSmall + dotnet45Gap;
		//
		public string CustomizedDialogTitle
		{
			// Only stored here; nothing in this class applies it to Text.
			get { return this.customizedDialogTitle; }
			set { this.customizedDialogTitle = value; }
		}
		#endregion


		#region Dialog events
		/// <summary>
		/// Category and Description only affect how the designer's property grid lists the event.
		/// </summary>
		[Category("CyBaseDialog")]
		[Description("Occurs before the dialog is shown.")]
		public event CyInitDialogEventHandler InitDialog;
		[Category("CyBaseDialog")]
		[Description("Occurs before the dialog is closed.")]
		public event CyFinishDialogEventHandler FinishingDialog;
		[Category("CyBaseDialog")]
		[Description("Occurs after the dialog is closed.")]
		public event CyFinishDialogEventHandler FinishedDialog;
		//
		/// <summary>
		/// Fire initialize event.
		/// </summary>
		internal virtual void OnInitDialog(CyInitDialogEventArgs c)
		{
			// Raising is skipped when there are no subscribers; the args object is passed through
			// unchanged.
			if (InitDialog != null)
				InitDialog(this, c);
		}
		//
		/// <summary>
		/// Fire finishing closing event.
		/// </summary>
		internal virtual void OnFinishingDialog()
		{
			// Handlers may set finishDialogArgs.Cancel; CyBaseDialog_Closing reads it right after
			// this call to decide whether to cancel the close.
			if (FinishingDialog != null)
				FinishingDialog(this, finishDialogArgs);
		}
		//
		/// <summary>
		/// Fire finished closing event.
		/// </summary>
		internal virtual void OnFinishedDialog()
		{
			// Only reached from CyBaseDialog_Closed for modeless dialogs; modal callers get no
			// FinishedDialog from this class.
			if (FinishedDialog != null)
				FinishedDialog(this, finishDialogArgs);
		}
		#endregion


		#region options events
		[Category("CyBaseDialog")]
		[Description("Occurs after the value of a dialog option has been changed.")]
		public event OptionsEventHandler DialogOptionChanged;
		//
		internal void OnDialogOptionChanged(OptionsEventArgs c)
		{
			// Subscribers get the same OptionsEventArgs that the options window raised.
			if (DialogOptionChanged != null)
				DialogOptionChanged(this, c);
		}
		#endregion		


		#region Dialog events
		/// <summary>
		/// Empty hook wired to Load; derived dialogs override it to initialize their own controls.
		/// </summary>
		protected virtual void CyBaseDialog_Load(object sender, EventArgs e)
		{
			//
		}
		//
		protected virtual void CyBaseDialog_Closing(object sender, CancelEventArgs e)
		{
			// Handlers run before the check, so a FinishingDialog handler can set
			// finishDialogArgs.Cancel to keep the dialog open. When finishDialogArgs is null,
			// closing is never vetoed here.
			// Mono closes a modal dialog as soon as its OK or Cancel button sets the dialog's result, before
			// the button's Click runs: the result is recorded here first, as the buttons record it.
			if (Modal && finishDialogArgs != null && (DialogResult == DialogResult.OK || DialogResult == DialogResult.Cancel))
			{
				finishDialogArgs.Cancel = false;
				finishDialogArgs.Result = DialogResult;
			}
			OnFinishingDialog();
			//
			if (finishDialogArgs != null)
			{
				//
				if (finishDialogArgs.Cancel)
					e.Cancel = true;
			}
		}
		//
		protected virtual void CyBaseDialog_Closed(object sender, EventArgs e)
		{
			// A modal dialog hands its result back to the caller of ShowDialog, so the finished
			// event is raised only when the dialog was shown modeless.
			if (!Modal)
				OnFinishedDialog();
		}
		//
		protected void optionsWindow_OptionChanged(object sender, OptionsEventArgs e)
		{
			// Relays option changes so callers can subscribe on the dialog instead of on the tool
			// window.
			OnDialogOptionChanged(e);
		}
		#endregion		


		#region Control events
		//
		protected bool CancelBtnVisible
		{
			// Write-only; hides or shows Cancel, and the next relocation leaves the bar positions
			// unchanged because Cancel's Y still seeds y1.
			set { btnCancel.Visible = value; }
		}
		//
		private void btnOk_Click(object c, EventArgs e)
		{
			// Records the outcome before closing, so FinishingDialog handlers fired during Closing
			// already see Result = OK and Cancel = false.
			if (finishDialogArgs != null)
			{
				finishDialogArgs.Cancel      = false;
				finishDialogArgs.Result      = DialogResult.OK;
			}
			//
			if (!Modal)
				Close();
		}
		//
		private void btnCancel_Click(object c, EventArgs e)
		{
			// Mirrors btnOk_Click with Result = Cancel; the same explicit Close applies to
			// modeless dialogs.
			if (finishDialogArgs != null)
			{
				finishDialogArgs.Cancel      = false;
				finishDialogArgs.Result      = DialogResult.Cancel;
			}
			//
			if (!Modal)
				Close();
		}
		//
		private void btnHelp_Click(object c, EventArgs e)
		{
			//
			// HTML help calls.
			string topic = HelpPage;
			//
            if (topic == null)
                topic = "";
            //
			switch (HelpType)
			{
				//
				case DialogHelpType.HtmlPage:
					//
					if (string.IsNullOrEmpty(topic))
						Help.ShowHelp(this, HelpFile, HelpNavigator.TableOfContents);
					else
						Help.ShowHelp(this, HelpFile, topic); break;
				//
				case DialogHelpType.Index:
					//
					Help.ShowHelp(this, HelpFile, HelpNavigator.Index); break;
				//
				case DialogHelpType.Search:
					//
					Help.ShowHelp(this, HelpFile, HelpNavigator.Find, topic); break;
				//
				case DialogHelpType.Content:
				// Content and any unlisted help type fall back to the table of contents; HtmlPage
				// with an empty or null HelpPage also ends there, while Search passes the topic to
				// the Find navigator.
				default:
					//
					Help.ShowHelp(this, HelpFile, HelpNavigator.TableOfContents); break;
			}
		}
		//
		private void CyBaseDialog_Activated(object c, EventArgs e)
		{
			// Runs OnFirstActivated only on the first Activated event of this instance; later
			// activations are ignored because the flag is cleared.
			if (firstActivation)
			{
				OnFirstActivated();
				firstActivation = false;
			}
		}
		//
		protected override void OnShown(EventArgs e)
		{
			// Focusing is done once the form is shown, since a control on a form that is not yet
			// visible cannot take focus.
			base.OnShown(e);
			ActivateInitiallyFocusedControl();
		}
		//
		private void CyBaseDialog_VisibleChanged(object c, EventArgs e)
		{
			//
			if (this.Visible)
			{
				//
				OnUpdateDialog(new CyDialogUpdateEventArgs());
				//
				OnPostUpdate();
				//
				if (!this.DesignMode)
					CenterToScreen();
			}
		}
		#endregion		


		#region Event handlers
		/// <summary>
		/// Empty hook called right after OnUpdateDialog each time the form becomes visible.
		/// </summary>
		internal virtual void OnPostUpdate()
		{
			//
		}
		//
		internal virtual void OnDialogInitialized()
		{
			//
		}
		//
		internal virtual void OnFirstActivated()
		{
			//
		}
		//
		internal virtual void OnUpdateDialog(CyDialogUpdateEventArgs c)
		{
			// UI first, then state: OnUpdateUI re-stacks buttons and recomputes
			// minimumDialogHeight before OnStateRefresh enables context buttons such as Apply.
			OnUpdateUI(c);
			OnStateRefresh();
		}

		/// <summary>
		/// Shows the function buttons the dialog's current data supports.
		/// </summary>
		internal virtual void OnUpdateUI(CyDialogUpdateEventArgs e)
		{
			// Base behaviour only re-lays out the buttons; overrides can change visibilities first
			// and then call the base method.
			UpdateDynamicFunctionButtonsVisibility(e);
		}

		/// <summary>
		/// Must run after any change to button visibility, because hidden buttons are skipped and
		/// the stacks close up around them.
		/// </summary>
		internal virtual void UpdateDynamicFunctionButtonsVisibility(CyDialogUpdateEventArgs e)
		{
			// Also recomputes minimumDialogHeight, which AdaptDialogHeight relies on.
			RelocateDynamicButtons();
		}

		/// <summary>
		/// Enables the buttons that depend on the state of the data (Apply).
		/// </summary>
		internal virtual void UpdateContextButtonsStatus()
		{
		}

		/// <summary>
		/// Delegates to AdaptDialogHeight; overrides can first change minimumDialogHeight.
		/// </summary>
		internal virtual void AdaptMinimumDialogHeight()
		{
			// Call after RelocateDynamicButtons so the minimum reflects the current buttons.
			AdaptDialogHeight();
		}

		/// <summary>
		/// Makes the dialog at least as high as its buttons need.
		/// </summary>
		internal virtual void AdaptDialogHeight()
		{
			// Only ever grows the form; a form already taller than minimumDialogHeight (default
			// 100) keeps its height.
			if (Height < minimumDialogHeight)
				Height = minimumDialogHeight;
		}

		/// <summary>
		/// Uses the field that derived dialogs set; when it is null, nothing happens.
		/// </summary>
		internal virtual void ActivateInitiallyFocusedControl()
		{
			// Delegates to the static helper so derived code can focus other controls the same
			// way.
			ActivateInitiallyFocusedControl(initiallyFocusedControl);
		}
		//
		internal virtual void OnStateRefresh()
		{
			// Base refresh only updates context buttons; the base UpdateContextButtonsStatus is
			// empty, so Apply stays disabled unless overridden.
			UpdateContextButtonsStatus();
		}
		#endregion		

		         
		#region GUI Helpers
		/// <summary>
		/// Gives focus and then selects the content, so typing replaces the old value;
		/// NumericEditor is tested first and uses its own SelectText, and other control types just
		/// get focus.
		/// </summary>
		internal protected static void ActivateInitiallyFocusedControl(Control control)
		{
			//
			if (control == null || control.Focused)
				return;
			//
			control.Focus();
			//
			if (control is NumericEditor nenu)
				nenu.SelectText();
			else if (control is TextBox)
				((TextBox)control).SelectAll();
			else if (control is UltraTextEditor)
				((UltraTextEditor)control).SelectAll();
		}
		//
		internal protected static void ActivateControlInCollection(Control.ControlCollection controls)
		{
			//
			foreach (Control control in controls)
			{
				//
				bool done = false;
				//
				if (control.Controls.Count > 0)
				{
					//
					foreach (Control subcontrol in control.Controls)
					{
						// A control can refuse focus even when it passes these checks, so success
						// is judged by Focused afterwards and the search goes on otherwise.
						if (!subcontrol.TabStop || !subcontrol.Enabled)
							continue;
						//
						if (!subcontrol.Focused)
						{
							subcontrol.Focus();
							//
							if (subcontrol.Focused)
								done = true;
						}
						//
						if (done)
							break;
					}
				}
				//
				if (done)
					break;
				//
				if (control.TabStop && control.Enabled)
				{
					//
					if (!control.Focused)
						control.Focus();
					//
					if (control.Focused)
						break;
				}
			}
		}
		//
		internal protected static System.Windows.Forms.Control GetFocusedControl(Control parentControl)
		{
			// parentControl must not be null; only its Controls collection is searched.
			return FindFocusedControl(parentControl.Controls);
		}
		//
		private static System.Windows.Forms.Control FindFocusedControl(Control.ControlCollection c)
		{
			// Descends only into GroupBox children, and a focused control inside a group wins over
			// the group box itself; other containers are checked only as themselves.
			foreach (Control control in c)
			{
				//
				if (control is GroupBox)
				{
					// Recursion returns the first focused descendant found, or null, in which case
					// the group box itself is checked next.
					Control retValue = FindFocusedControl(((GroupBox)control).Controls);
					if (retValue != null)
						return retValue;
				}
				//
				if (control.Focused)
					return control;
			}
			//
			return null;
		}
		//
		protected void RelocateDynamicButtons()
		{
			//
			int x = btnOk.Location.X;
			int h = btnOk.Size.Height;
			int y = btnOk.Location.Y;
			// Top stack start: one gap below Cancel.
			int y1 = btnCancel.Location.Y + h + y;
			// Bottom stack start: one margin plus one button above the bar's bottom edge; a bar
			// 400 high gives 400 - 8 - 24 = 368.
			int y2 = defaultGroup.Size.Height - y - h;
			//
			// Buttons from top to bottom:
			if (btnApply != null && btnApply.Visible)
			{
				// BoundsSpecified.Location means only x and y are applied; the form's Width and
				// Height passed here are ignored.
				btnApply.SetBounds(x, y1, Width, Height, BoundsSpecified.Location);
				y1 += h + y;
			}
			//
			if (btnDefault != null && btnDefault.Visible)
			{
				btnDefault.SetBounds(x, y1, Width, Height, BoundsSpecified.Location);
				y1 += h + y;
			}
			//
			if (btnHelp != null && btnHelp.Visible)
			{
				btnHelp.SetBounds(x, y1, Width, Height, BoundsSpecified.Location);
				y1 += h + y;
			}
			//
			if (btnHtmlHelp != null && btnHtmlHelp.Visible)
			{
				btnHtmlHelp.SetBounds(x, y1, Width, Height, BoundsSpecified.Location);
				y1 += h + y;
			}
			//
			// Minimum dialog height:
			minimumDialogHeight = y1 + h + y + y + y + y;
			//
			// Buttons from bottom to top:
			if (picSizable != null && picSizable.Visible)
			{
				// Bottom items stack upward in the same order as CreateDynamicButtons: resize
				// picture, save, open, new, preview, options.
				picSizable.SetBounds(x, y2, Width, Height, BoundsSpecified.Location);
				//
				y2 -= h + y;
				// Each visible bottom item adds one pitch to the minimum height, so the two stacks
				// cannot overlap once AdaptDialogHeight is applied.
				minimumDialogHeight += h + y;
			}
			//
			if (btnPresetSave != null && btnPresetSave.Visible)
			{
				btnPresetSave.SetBounds(x, y2, Width, Height, BoundsSpecified.Location);
				//
				y2 -= h + y;
				minimumDialogHeight += h + y;
			}
			//
			if (btnPresetOpen != null && btnPresetOpen.Visible)
			{
				btnPresetOpen.SetBounds(x, y2, Width, Height, BoundsSpecified.Location);
				//
				y2 -= h + y;
				minimumDialogHeight += h + y;
			}
			//
			if (btnPresetNew != null && btnPresetNew.Visible)
			{
				btnPresetNew.SetBounds(x, y2, Width, Height, BoundsSpecified.Location);
				//
				y2 -= h + y;
				minimumDialogHeight += h + y;
			}
			//
			if (btnPreview3D != null && btnPreview3D.Visible)
			{
				btnPreview3D.SetBounds(x, y2, Width, Height, BoundsSpecified.Location);
				//
				y2 -= h + y;
				minimumDialogHeight += h + y;
			}
			//
			if (btnOptions != null && btnOptions.Visible)
			{
				btnOptions.SetBounds(x, y2, Width, Height, BoundsSpecified.Location);
				//
				y2 -= h + y;
				minimumDialogHeight += h + y;
			}
		}
		#endregion		

		
		#region Visual Studio .Net: Windows Forms Designer support methods
		/// <summary>
		/// Creates only the buttons whose flags are set and adds them to defaultGroup, using the
		/// same stacking rules as RelocateDynamicButtons; unlike relocation, the minimum height
		/// here is just the top stack end plus one pitch per bottom item, with no extra margin.
		/// </summary>
		private void CreateDynamicButtons(DialogCreateFlags c)
		{
			//
			int tab = 3;
			//
			int x = btnOk.Location.X;
			int h = btnOk.Size.Height;
			int y = btnOk.Location.Y;
			int y1 = btnCancel.Location.Y + h + y;
			int y2 = defaultGroup.Size.Height - y - h;

			//
			//------------------
			// Buttons from top to bottom:
			//------------------
			//
			if ((c & DialogCreateFlags.ApplyButton) != 0)
			{
				#region btnApply.
				// Every dynamic button shares the same gradient appearance, a 24×16 image loaded
				// by key from ResourceHelper, and a 32×24 size; magenta pixels in the image are
				// drawn transparent.
				btnApply = new UltraButton();
				//
				Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
				appearance9.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
				appearance9.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
				appearance9.BackGradientAlignment = GradientAlignment.Element;
				appearance9.BackGradientStyle = GradientStyle.VerticalBump;
				appearance9.Image = ResourceHelper.LoadBitmap("btnApply");
				appearance9.ImageHAlign = HAlign.Center;
				appearance9.ImageVAlign = VAlign.Middle;
				btnApply.Appearance = appearance9;
				//
				btnApply.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2013;
				// Starts disabled; UpdateContextButtonsStatus is the hook meant to enable it when
				// the data allows.
				btnApply.Enabled = false;
				btnApply.ImageSize = new Size(24, 16);
				btnApply.ImageTransparentColor = Color.Magenta;
				//
				btnApply.Location = new Point(x, y1);
				btnApply.Name = "btnApply";
				btnApply.Size = new Size(32, 24);
				btnApply.UseOsThemes = DefaultableBoolean.False;
				// The post-increment hands each created button the next tab index, so skipped
				// flags leave no gaps.
				btnApply.TabIndex = tab++;
				//
				tooltips.SetToolTip(btnApply, ResourceHelper.GetString("tipApply"));
				// Added to defaultGroup rather than the form, so positions are relative to the
				// side bar.
				defaultGroup.Controls.Add(this.btnApply);
				//
				y1 += h + y;
				#endregion
			}
			//
			if ((c & DialogCreateFlags.DefaultButton) != 0)
			{
				#region btnDefault.
				btnDefault = new UltraButton();
				//
				Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
				appearance13.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
				appearance13.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
				appearance13.BackGradientAlignment = GradientAlignment.Element;
				appearance13.BackGradientStyle = GradientStyle.VerticalBump;
				appearance13.Image = ResourceHelper.LoadBitmap("btnDefault");
				appearance13.ImageHAlign = HAlign.Center;
				appearance13.ImageVAlign = VAlign.Middle;
				btnDefault.Appearance = appearance13;
				//
				btnDefault.ButtonStyle = UIElementButtonStyle.Office2013;
				btnDefault.ImageSize = new Size(24, 16);
				btnDefault.ImageTransparentColor = System.Drawing.Color.Magenta;
				//
				btnDefault.Location = new Point(x, y1);
				btnDefault.Name = "btnDefault";
				btnDefault.Size = new Size(32, 24);
				btnDefault.UseOsThemes = DefaultableBoolean.False;
				btnDefault.TabIndex = tab++;
				//
				tooltips.SetToolTip(btnDefault, ResourceHelper.GetString("tipDefault"));
				defaultGroup.Controls.Add(this.btnDefault);
				//
				y1 += h + y;
				#endregion
			}
			//
			if ((c & DialogCreateFlags.HelpButton) != 0)
			{
				#region btnHelp.
				btnHelp = new UltraButton();
				//
				Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
				appearance10.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
				appearance10.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
				appearance10.BackGradientAlignment = GradientAlignment.Element;
				appearance10.BackGradientStyle = GradientStyle.VerticalBump;
				appearance10.Image = ResourceHelper.LoadBitmap("btnHelp");
				appearance10.ImageHAlign = HAlign.Center;
				appearance10.ImageVAlign = VAlign.Middle;
				btnHelp.Appearance = appearance10;
				//
				btnHelp.ButtonStyle = UIElementButtonStyle.Office2013;
				btnHelp.ImageSize = new Size(24, 16);
				btnHelp.ImageTransparentColor = System.Drawing.Color.Magenta;
				//
				btnHelp.Location = new Point(x, y1);
				btnHelp.Name = "btnHelp";
				btnHelp.Size = new Size(32, 24);
				btnHelp.UseOsThemes = DefaultableBoolean.False;
				btnHelp.TabIndex = tab++;
				// btnHelp is the only dynamic button whose Click is wired in this class; it routes
				// to btnHelp_Click, which chooses the help navigator from HelpType.
				btnHelp.Click += new System.EventHandler(btnHelp_Click);
				//
				tooltips.SetToolTip(btnHelp, ResourceHelper.GetString("tipHelp"));
				defaultGroup.Controls.Add(this.btnHelp);
				//
				y1 += h + y;
				#endregion
			}
			//
			if ((c & DialogCreateFlags.HelpButton) != 0)
			{
				#region btnHtmlHelp;
				btnHtmlHelp = new UltraButton();
				//
				Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
				appearance11.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
				appearance11.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
				appearance11.BackGradientAlignment = GradientAlignment.Element;
				appearance11.BackGradientStyle = GradientStyle.VerticalBump;
				appearance11.Image = ResourceHelper.LoadBitmap("btnHtmlHelp");
				appearance11.ImageHAlign = HAlign.Center;
				appearance11.ImageVAlign = VAlign.Middle;
				btnHtmlHelp.Appearance = appearance11;
				//
				btnHtmlHelp.ButtonStyle = UIElementButtonStyle.Office2013;
				btnHtmlHelp.ImageSize = new Size(24, 16);
				btnHtmlHelp.ImageTransparentColor = System.Drawing.Color.Magenta;
				//
				btnHtmlHelp.Location = new Point(x, y1);
				btnHtmlHelp.Name = "btnHtmlHelp";
				btnHtmlHelp.Size = new Size(32, 24);
				btnHtmlHelp.UseOsThemes = DefaultableBoolean.False;
				btnHtmlHelp.TabIndex = tab++;
				//
				tooltips.SetToolTip(btnHtmlHelp, ResourceHelper.GetString("tipHtmlHelp"));
				defaultGroup.Controls.Add(this.btnHtmlHelp);
				//
				y1 += h + y;
				#endregion
			}
			//
			// Minimum dialog height:
			minimumDialogHeight = y1;
			//
			//------------------
			// Buttons from bottom to top:
			//------------------
			//
			if ((c & DialogCreateFlags.SizableArrow) != 0)
			{
				#region picSizable.
				picSizable = new UltraPictureBox();
				//
				Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
				appearance4.BackColor  = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
				appearance4.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
				appearance4.BackGradientAlignment = GradientAlignment.Element;
				appearance4.BackGradientStyle = GradientStyle.VerticalBump;
				//
				picSizable.Anchor = ((AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Left));
				picSizable.Appearance = appearance4;
				picSizable.Image = ResourceHelper.LoadBitmap("imgSizable");
				picSizable.ImageTransparentColor = Color.Magenta;
				//
				picSizable.Location = new Point(x, y2);
				picSizable.Name = "picSizable";
				picSizable.ScaleImage = ScaleImage.Always;
				picSizable.Size = new Size(32, 24);
				picSizable.UseOsThemes = DefaultableBoolean.False;
				picSizable.TabIndex = tab++;
				defaultGroup.Controls.Add(this.picSizable);
				//
				y2 -= h + y;
				// Each bottom item adds one pitch; continuing the example, defaultCreateFlags adds
				// four items and gives 200 + 128 = 328.
				minimumDialogHeight += h + y;
				#endregion
			}
			//
			if ((c & DialogCreateFlags.PresetSaveButton) != 0)
			{
				#region btnPresetSave.
				btnPresetSave = new UltraButton();
				//
				Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
				appearance12.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
				appearance12.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
				appearance12.BackGradientAlignment = GradientAlignment.Element;
				appearance12.BackGradientStyle = GradientStyle.VerticalBump;
				appearance12.Image = ResourceHelper.LoadBitmap("btnPresetSave");
				appearance12.ImageHAlign = HAlign.Center;
				appearance12.ImageVAlign = VAlign.Middle;
				//
				btnPresetSave.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
				btnPresetSave.Appearance = appearance12;
				//
				btnPresetSave.ButtonStyle = UIElementButtonStyle.Office2013;
				btnPresetSave.ImageSize = new Size(24, 16);
				btnPresetSave.ImageTransparentColor = Color.Magenta;
				//
				btnPresetSave.Location = new Point(x, y2);
				btnPresetSave.Name = "btnPresetSave";
				btnPresetSave.Size = new Size(32, 24);
				btnPresetSave.UseOsThemes = DefaultableBoolean.False;
				btnPresetSave.TabIndex = tab++;
				//
				tooltips.SetToolTip(btnPresetSave, ResourceHelper.GetString("tipPresetSave"));
				defaultGroup.Controls.Add(this.btnPresetSave);
				//
				y2 -= h + y;
				minimumDialogHeight += h + y;
				#endregion
			}
			//
			if ((c & DialogCreateFlags.PresetOpenButton) != 0)
			{
				#region btnPresetOpen.
				btnPresetOpen = new UltraButton();
				//
				Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
				appearance7.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
				appearance7.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
				appearance7.BackGradientAlignment = GradientAlignment.Element;
				appearance7.BackGradientStyle = GradientStyle.VerticalBump;
				appearance7.Image = ResourceHelper.LoadBitmap("btnPresetOpen");
				appearance7.ImageHAlign = HAlign.Center;
				appearance7.ImageVAlign = VAlign.Middle;
				//
				btnPresetOpen.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
				btnPresetOpen.Appearance = appearance7;
				//
				btnPresetOpen.ButtonStyle = UIElementButtonStyle.Office2013;
				btnPresetOpen.ImageSize = new Size(24, 16);
				btnPresetOpen.ImageTransparentColor = Color.Magenta;
				//
				btnPresetOpen.Location = new Point(x, y2);
				btnPresetOpen.Name = "btnPresetOpen";
				btnPresetOpen.Size = new Size(32, 24);
				btnPresetOpen.UseOsThemes = DefaultableBoolean.False;
				btnPresetOpen.TabIndex = tab++;
				//
				tooltips.SetToolTip(btnPresetOpen, ResourceHelper.GetString("tipPresetOpen"));
				defaultGroup.Controls.Add(this.btnPresetOpen);
				//
				y2 -= h + y;
				minimumDialogHeight += h + y;
				#endregion
			}
			//
			if ((c & DialogCreateFlags.PresetNewButton) != 0)
			{
				#region btnPresetNew.
				btnPresetNew = new UltraButton();
				//
				Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
				appearance6.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
				appearance6.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
				appearance6.BackGradientAlignment = GradientAlignment.Element;
				appearance6.BackGradientStyle = GradientStyle.VerticalBump;
				appearance6.Image = ResourceHelper.LoadBitmap("btnPresetNew");
				appearance6.ImageHAlign = HAlign.Center;
				appearance6.ImageVAlign = VAlign.Middle;
				//
				btnPresetNew.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
				btnPresetNew.Appearance = appearance6;
				//
				btnPresetNew.ButtonStyle = UIElementButtonStyle.Office2013;
				btnPresetNew.ImageSize = new Size(24, 16);
				btnPresetNew.ImageTransparentColor = Color.Magenta;
				//
				btnPresetNew.Location = new Point(x, y2);
				btnPresetNew.Name = "btnPresetNew";
				btnPresetNew.Size = new Size(32, 24);
				btnPresetNew.UseOsThemes = DefaultableBoolean.False;
				btnPresetNew.TabIndex = tab++;
				//
				tooltips.SetToolTip(btnPresetNew, ResourceHelper.GetString("tipPresetNew"));
				defaultGroup.Controls.Add(this.btnPresetNew);
				//
				y2 -= h + y;
				minimumDialogHeight += h + y;
				#endregion
			}
			//
			if ((c & DialogCreateFlags.Preview3DButton) != 0)
			{
				#region btnPreview3D.
				btnPreview3D = new UltraButton();
				//
				Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
				appearance5.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
				appearance5.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
				appearance5.BackGradientAlignment = GradientAlignment.Element;
				appearance5.BackGradientStyle = GradientStyle.VerticalBump;
				appearance5.Image = ResourceHelper.LoadBitmap("btnPreview3D");
				appearance5.ImageHAlign = HAlign.Center;
				appearance5.ImageVAlign = VAlign.Middle;
				//
				btnPreview3D.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
				btnPreview3D.Appearance = appearance5;
				//
				btnPreview3D.ButtonStyle = UIElementButtonStyle.Office2013;
				btnPreview3D.ImageSize = new Size(24, 16);
				btnPreview3D.ImageTransparentColor = Color.Magenta;
				//
				btnPreview3D.Location = new Point(x, y2);
				btnPreview3D.Name = "btnPreview3D";
				btnPreview3D.Size = new Size(32, 24);
				btnPreview3D.UseOsThemes = DefaultableBoolean.False;
				btnPreview3D.TabIndex = tab++;
				//
				tooltips.SetToolTip(btnPreview3D, ResourceHelper.GetString("tipPreview3D"));
				defaultGroup.Controls.Add(this.btnPreview3D);
				//
				y2 -= h + y;
				minimumDialogHeight += h + y;
				#endregion
			}
			//
			if ((c & DialogCreateFlags.OptionsButton) != 0)
			{
				#region btnOptions.
				// Only allCreateFlags among the presets includes OptionsButton, so by default the
				// options button is absent.
				btnOptions = new UltraButton();
				//
				Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
				appearance8.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
				appearance8.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
				appearance8.BackGradientAlignment = GradientAlignment.Element;
				appearance8.BackGradientStyle = GradientStyle.VerticalBump;
				appearance8.Image = ResourceHelper.LoadBitmap("btnOptions");
				appearance8.ImageHAlign = HAlign.Center;
				appearance8.ImageVAlign = VAlign.Middle;
				//
				btnOptions.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
				btnOptions.Appearance = appearance8;
				//
				btnOptions.ButtonStyle = UIElementButtonStyle.Office2013;
				btnOptions.ImageSize = new Size(24, 16);
				btnOptions.ImageTransparentColor = Color.Magenta;
				//
				btnOptions.Location = new Point(x, y2);
				btnOptions.Name = "btnOptions";
				btnOptions.Size = new Size(32, 24);
				btnOptions.UseOsThemes = DefaultableBoolean.False;
				btnOptions.TabIndex = tab++;
				//
				tooltips.SetToolTip(btnOptions, ResourceHelper.GetString("tipOptions"));
				defaultGroup.Controls.Add(this.btnOptions);
				//
				y2 -= h + y;
				// The running y2 is not stored; RelocateDynamicButtons recomputes it from
				// defaultGroup's current height.
				minimumDialogHeight += h + y;
				#endregion
			}
		}
		//
		private void InitializeComponent()
		{
			ResourceManager resources = new ResourceManager(typeof(CyBaseDialog));
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
			this.defaultGroup = new UltraGroupBox();
			this.btnOk = new UltraButton();
			this.btnCancel = new UltraButton();
			((ISupportInitialize)(this.defaultGroup)).BeginInit();
			this.defaultGroup.SuspendLayout();
			this.SuspendLayout();
			//
			// defaultGroup
			//
			this.defaultGroup.AccessibleDescription = resources.GetString("defaultGroup.AccessibleDescription");
			this.defaultGroup.AccessibleName = resources.GetString("defaultGroup.AccessibleName");
			this.defaultGroup.Anchor = ((AnchorStyles)(resources.GetObject("defaultGroup.Anchor")));
			appearance1.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
			appearance1.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
			appearance1.BackGradientAlignment = GradientAlignment.Form;
			appearance1.BackGradientStyle = GradientStyle.VerticalBump;
			this.defaultGroup.Appearance = appearance1;
			this.defaultGroup.BackgroundImage = ((Image)(resources.GetObject("defaultGroup.BackgroundImage")));
			this.defaultGroup.BorderStyle = GroupBoxBorderStyle.None;
			this.defaultGroup.Controls.Add(this.btnOk);
			this.defaultGroup.Controls.Add(this.btnCancel);
			this.defaultGroup.Dock = ((DockStyle)(resources.GetObject("defaultGroup.Dock")));
			this.defaultGroup.Enabled = ((bool)(resources.GetObject("defaultGroup.Enabled")));
			this.defaultGroup.Font = ((Font)(resources.GetObject("defaultGroup.Font")));
			this.defaultGroup.ImeMode = ((ImeMode)(resources.GetObject("defaultGroup.ImeMode")));
			this.defaultGroup.Location = ((Point)(resources.GetObject("defaultGroup.Location")));
			this.defaultGroup.Name = "defaultGroup";
			this.defaultGroup.RightToLeft = ((RightToLeft)(resources.GetObject("defaultGroup.RightToLeft")));
			this.defaultGroup.Size = ((Size)(resources.GetObject("defaultGroup.Size")));
			this.defaultGroup.UseOsThemes = DefaultableBoolean.False;
			this.defaultGroup.TabIndex = ((int)(resources.GetObject("defaultGroup.TabIndex")));
			this.defaultGroup.Text = resources.GetString("defaultGroup.Text");
			this.defaultGroup.Visible = ((bool)(resources.GetObject("defaultGroup.Visible")));
			//
			// btnOk
			//
			this.btnOk.AccessibleDescription = resources.GetString("btnOk.AccessibleDescription");
			this.btnOk.AccessibleName = resources.GetString("btnOk.AccessibleName");
			this.btnOk.Anchor = ((AnchorStyles)(resources.GetObject("btnOk.Anchor")));
			appearance2.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
			appearance2.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
			appearance2.BackGradientAlignment = GradientAlignment.Element;
			appearance2.BackGradientStyle = GradientStyle.VerticalBump;
			appearance2.Image = resources.GetObject("appearance2.Image");
			appearance2.ImageHAlign = HAlign.Center;
			appearance2.ImageVAlign = VAlign.Middle;
			this.btnOk.Appearance = appearance2;
			this.btnOk.AutoSize = ((bool)(resources.GetObject("btnOk.AutoSize")));
			this.btnOk.BackgroundImage = ((Image)(resources.GetObject("btnOk.BackgroundImage")));
			this.btnOk.ButtonStyle = UIElementButtonStyle.Office2013;
			this.btnOk.DialogResult = DialogResult.OK;
			this.btnOk.Dock = ((DockStyle)(resources.GetObject("btnOk.Dock")));
			this.btnOk.Enabled = ((bool)(resources.GetObject("btnOk.Enabled")));
			this.btnOk.Font = ((Font)(resources.GetObject("btnOk.Font")));
			this.btnOk.UseHotTracking = DefaultableBoolean.True;
			this.btnOk.ImageSize = new Size(24, 16);
			this.btnOk.ImageTransparentColor = Color.Magenta;
			this.btnOk.ImeMode = ((ImeMode)(resources.GetObject("btnOk.ImeMode")));
			this.btnOk.Location = ((Point)(resources.GetObject("btnOk.Location")));
			this.btnOk.Name = "btnOk";
			this.btnOk.RightToLeft = ((RightToLeft)(resources.GetObject("btnOk.RightToLeft")));
			this.btnOk.Size = ((Size)(resources.GetObject("btnOk.Size")));
			this.btnOk.UseOsThemes = DefaultableBoolean.False;
			this.btnOk.TabIndex = ((int)(resources.GetObject("btnOk.TabIndex")));
			this.btnOk.Text = resources.GetString("btnOk.Text");
			this.btnOk.Visible = ((bool)(resources.GetObject("btnOk.Visible")));
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			//
			// btnCancel
			//
			this.btnCancel.AccessibleDescription = resources.GetString("btnCancel.AccessibleDescription");
			this.btnCancel.AccessibleName = resources.GetString("btnCancel.AccessibleName");
			this.btnCancel.Anchor = ((AnchorStyles)(resources.GetObject("btnCancel.Anchor")));
			appearance3.BackColor = Color.FromArgb(((byte)(228)), ((byte)(238)), ((byte)(248)));
			appearance3.BackColor2 = Color.FromArgb(((byte)(140)), ((byte)(170)), ((byte)(200)));
			appearance3.BackGradientAlignment = GradientAlignment.Element;
			appearance3.BackGradientStyle = GradientStyle.VerticalBump;
			appearance3.Image = resources.GetObject("appearance3.Image");
			appearance3.ImageHAlign = HAlign.Center;
			appearance3.ImageVAlign = VAlign.Middle;
			this.btnCancel.Appearance = appearance3;
			this.btnCancel.AutoSize = ((bool)(resources.GetObject("btnCancel.AutoSize")));
			this.btnCancel.BackgroundImage = ((Image)(resources.GetObject("btnCancel.BackgroundImage")));
			this.btnCancel.ButtonStyle = UIElementButtonStyle.Office2013;
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Dock = ((DockStyle)(resources.GetObject("btnCancel.Dock")));
			this.btnCancel.Enabled = ((bool)(resources.GetObject("btnCancel.Enabled")));
			this.btnCancel.Font = ((Font)(resources.GetObject("btnCancel.Font")));
			this.btnCancel.UseHotTracking = DefaultableBoolean.True;
			this.btnCancel.ImageSize = new Size(24, 16);
			this.btnCancel.ImageTransparentColor = Color.Magenta;
			this.btnCancel.ImeMode = ((ImeMode)(resources.GetObject("btnCancel.ImeMode")));
			this.btnCancel.Location = ((Point)(resources.GetObject("btnCancel.Location")));
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.RightToLeft = ((RightToLeft)(resources.GetObject("btnCancel.RightToLeft")));
			this.btnCancel.Size = ((Size)(resources.GetObject("btnCancel.Size")));
			this.btnCancel.UseOsThemes = DefaultableBoolean.False;
			this.btnCancel.TabIndex = ((int)(resources.GetObject("btnCancel.TabIndex")));
			this.btnCancel.Text = resources.GetString("btnCancel.Text");
			this.btnCancel.Visible = ((bool)(resources.GetObject("btnCancel.Visible")));
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			//
			// CyBaseDialog
			//
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((Image)(resources.GetObject("$this.BackgroundImage")));
			this.ClientSize = ((Size)(resources.GetObject("$this.ClientSize")));
			this.Controls.Add(this.defaultGroup);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((Font)(resources.GetObject("$this.Font")));
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((Point)(resources.GetObject("$this.Location")));
			this.MaximizeBox = false;
			this.MaximumSize = ((Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimizeBox = false;
			this.MinimumSize = ((Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "CyBaseDialog";
			this.RightToLeft = ((RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.ShowInTaskbar = false;
			this.StartPosition = ((FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.Activated += new System.EventHandler(this.CyBaseDialog_Activated);
			this.Closed += new System.EventHandler(this.CyBaseDialog_Closed);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.CyBaseDialog_Closing);
			this.Load += new System.EventHandler(this.CyBaseDialog_Load);
			this.VisibleChanged += new System.EventHandler(this.CyBaseDialog_VisibleChanged);
			((ISupportInitialize)(this.defaultGroup)).EndInit();
			this.defaultGroup.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion


		#region ICyDialogHelpProvider Members
		/// <summary>
		/// The selected page of a page dialog can supply its own help file; otherwise the global
		/// help path is used.
		/// </summary>
		public string HelpFile
		{
			// Evaluated on each read, so the result follows whichever page is selected when Help
			// is clicked.
			get
			{
				// The cast below cannot fail, because the type check comes first; PageContainer is
				// read without a null check.
				if (this is CyPageDialog)
				{
					// No selected node, no page, or a page that is not a help provider all fall
					// through to the global path.
					CyPageNode pageNode = (this as CyPageDialog).PageContainer.SelectedPageNode;
					//
					if (pageNode != null)
					{
						//
						CyDialogPage page = pageNode.DialogPage;
						//
						if (page != null && page is ICyDialogHelpProvider)
							return ((ICyDialogHelpProvider)page).HelpFile;
					}
				}
				// Fallback for plain dialogs and for pages without their own help.
				return GlobalConfig.HelpFilePath;
			}
		}
		//
		public virtual string HelpPage
		{
			// Base dialogs have no topic, so HtmlPage help opens the table of contents unless a
			// derived dialog overrides this.
			get { return ""; }
		}
		//
		public virtual DialogHelpType HelpType
		{
			// Returns the protected helpType field, which keeps the enum's default value until a
			// derived dialog assigns it.
			get { return helpType; }
		}
		//
		/// <summary>
		/// Shows or hides the Ok button, allowing the user to customize the button appearance.
		/// </summary>
		public bool ShowOkButton
		{
			// Write-only; hiding OK leaves the Enter key mapped through AcceptButton to btnOk.
			set { btnOk.Visible = value; }
		}
		#endregion
	}
}
