/*
 * A Windows Forms user control that hosts a set of WalkthroughButton children for moving and
 * rotating an attached view, and re-raises their clicks as its own movement events. Each of the
 * ten movement buttons maps to one MovementEventHandler event, which receives the click's
 * DeltaTime. Their ActionDone events are merged into the panel's single ActionDone. Every button's
 * ProcessingDialogKey is forwarded through the panel's event of the same name. The two hide
 * buttons and the mini button switch the minimized state through setMinimized, which resizes the
 * panel, swaps which buttons are visible and raises MinimizeChanged.
 */
namespace Torvolio.WelneRel.Controls
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	public class WalkthroughPanel : System.Windows.Forms.UserControl
	{
		private Torvolio.WelneRel.Controls.WalkthroughButton btnRotateViewDown;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnHidePanelLeft;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnHidePanelRight;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnRotateViewUp;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnMoveViewUp;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnMoveViewForward;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnMoveViewBack;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnMoveViewLeft;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnMoveViewDown;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnMoveViewRight;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnRotateViewRight;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnRotateViewLeft;
		private Torvolio.WelneRel.Controls.WalkthroughButton btnMiniPanel;
		private System.Windows.Forms.ToolTip tipButtons;
		private System.ComponentModel.IContainer components;
		private bool blnMinimized;

		/// <summary>
		/// Handlers get the DeltaTime from the button's MouseClickEventArgs unchanged as
		/// elapsedTime, and the panel, not the button, as sender.
		/// </summary>
		public delegate void MovementEventHandler(object sender, int elapsedTime);

		/// <summary>
		/// Current minimize state of this panel.
	/// </summary>
		[Description("Current minimize state of this panel.")]
		[Category("State")]
		public bool Minimized
		{
			get {return this.blnMinimized;}
			// Goes through setMinimized, so assigning the current value changes nothing and raises
			// no MinimizeChanged.
			set {this.setMinimized(value);}
		}

		/// <summary>
		/// Update interval in milliseconds of the continous events.
	/// </summary>
		[Description("Update interval in milliseconds of the continous events.")]
		[Category("State")]
		public int UpdateInterval
		{
			// Reads only btnRotateViewLeft, because the setter writes the same value to all ten
			// movement buttons. The hide and mini buttons are not touched: after UpdateInterval =
			// 50 the ten movement buttons use 50, while those three keep the 100 set in
			// InitializeComponent.
			get {return this.btnRotateViewLeft.EventInterval;}
			set 
			{
				this.btnRotateViewLeft.EventInterval = value;
				this.btnRotateViewRight.EventInterval = value;
				this.btnRotateViewUp.EventInterval = value;
				this.btnRotateViewDown.EventInterval = value;
				this.btnMoveViewLeft.EventInterval = value;
				this.btnMoveViewRight.EventInterval = value;
				this.btnMoveViewUp.EventInterval = value;
				this.btnMoveViewDown.EventInterval = value;
				this.btnMoveViewForward.EventInterval = value;
				this.btnMoveViewBack.EventInterval = value;
			}
		}

		public event System.EventHandler MinimizeChanged;
		public event System.EventHandler ActionDone;
		/// <summary>
		/// The attached view should be rotated to the left.
/// </summary>
		[Description("The attached view should be rotated to the left.")]
		[Category("Movement")]
		public event MovementEventHandler RotateViewLeft;
		/// <summary>
		/// The attached view should be rotated to the right.
/// </summary>
		[Description("The attached view should be rotated to the right.")]
		[Category("Movement")]
		public event MovementEventHandler RotateViewRight;
		/// <summary>
		/// The attached view should be rotated up.
/// </summary>
		[Description("The attached view should be rotated up.")]
		[Category("Movement")]
		public event MovementEventHandler RotateViewUp;
		/// <summary>
		/// The attached view should be rotated down.
/// </summary>
		[Description("The attached view should be rotated down.")]
		[Category("Movement")]
		public event MovementEventHandler RotateViewDown;
		/// <summary>
		/// The attached view should be moved to the left.
/// </summary>
		[Description("The attached view should be moved to the left.")]
		[Category("Movement")]
		public event MovementEventHandler MoveViewLeft;
		/// <summary>
		/// The attached view should be moved to the right.
/// </summary>
		[Description("The attached view should be moved to the right.")]
		[Category("Movement")]
		public event MovementEventHandler MoveViewRight;
		/// <summary>
		/// The attached view should be moved up.
/// </summary>
		[Description("The attached view should be moved up.")]
		[Category("Movement")]
		public event MovementEventHandler MoveViewUp;
		/// <summary>
		/// The attached view should be moved down.
/// </summary>
		[Description("The attached view should be moved down.")]
		[Category("Movement")]
		public event MovementEventHandler MoveViewDown;
		/// <summary>
		/// The attached view should be moved forward.
/// </summary>
		[Description("The attached view should be moved forward.")]
		[Category("Movement")]
		public event MovementEventHandler MoveViewForward;
		/// <summary>
		/// The attached view should be moved backwards.
/// </summary>
		[Description("The attached view should be moved backwards.")]
		[Category("Movement")]
		public event MovementEventHandler MoveViewBack;
		/// <summary>
		/// Raised both for dialog keys reaching the panel itself (sender is the panel) and for
		/// those forwarded from any child button (sender is that button).
		/// </summary>
		public event System.Windows.Forms.KeyEventHandler ProcessingDialogKey;

		public WalkthroughPanel()
		{
			//
			// Required for Windows.Forms Class Composition Designer support
		//
		InitializeComponent();

		// UserPaint with AllPaintingInWmPaint and DoubleBuffer makes the control paint itself
		// off-screen during WM_PAINT. UpdateStyles applies the changed style bits to the window.
		this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
		this.UpdateStyles();
		}

		/// <summary>
		/// Clean up any resources being used.
	/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// components owns tipButtons, so disposing the container also disposes the
				// tooltip.
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Does not call the base method and always returns false. The panel therefore does no Tab
		/// or arrow-key focus handling of its own, and the key stays unhandled after subscribers
		/// have seen it.
		/// </summary>
		protected override bool ProcessDialogKey(Keys keyData)
		{
			if (this.ProcessingDialogKey != null)
			{
				this.ProcessingDialogKey(this, new KeyEventArgs(keyData));
			}
			return false;
		}

/// <summary>
		/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Torvolio.WelneRel.Controls.WalkthroughPanel));
			this.btnRotateViewDown = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnHidePanelLeft = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnHidePanelRight = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnRotateViewUp = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnMoveViewUp = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnMoveViewForward = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnMoveViewBack = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnMoveViewLeft = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnMoveViewDown = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnMoveViewRight = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnRotateViewRight = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnRotateViewLeft = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.btnMiniPanel = new Torvolio.WelneRel.Controls.WalkthroughButton();
			this.tipButtons = new System.Windows.Forms.ToolTip(this.components);
			this.SuspendLayout();
			// 
			// btnRotateViewDown
			// 
			this.btnRotateViewDown.AccessibleDescription = resources.GetString("btnRotateViewDown.AccessibleDescription");
			this.btnRotateViewDown.AccessibleName = resources.GetString("btnRotateViewDown.AccessibleName");
			this.btnRotateViewDown.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnRotateViewDown.Anchor")));
			this.btnRotateViewDown.AutoScroll = ((bool)(resources.GetObject("btnRotateViewDown.AutoScroll")));
			this.btnRotateViewDown.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnRotateViewDown.AutoScrollMargin")));
			this.btnRotateViewDown.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnRotateViewDown.AutoScrollMinSize")));
			this.btnRotateViewDown.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnRotateViewDown.BackgroundImage")));
			this.btnRotateViewDown.ContinousEvents = true;
			this.btnRotateViewDown.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewDown.DisabledImage")));
			this.btnRotateViewDown.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnRotateViewDown.Dock")));
			this.btnRotateViewDown.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewDown.DownImage")));
			this.btnRotateViewDown.Enabled = ((bool)(resources.GetObject("btnRotateViewDown.Enabled")));
			this.btnRotateViewDown.EventInterval = 100;
			this.btnRotateViewDown.Font = ((System.Drawing.Font)(resources.GetObject("btnRotateViewDown.Font")));
			this.btnRotateViewDown.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewDown.HoverImage")));
			this.btnRotateViewDown.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnRotateViewDown.ImeMode")));
			this.btnRotateViewDown.Location = ((System.Drawing.Point)(resources.GetObject("btnRotateViewDown.Location")));
			this.btnRotateViewDown.Name = "btnRotateViewDown";
			this.btnRotateViewDown.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewDown.NormalImage")));
			this.btnRotateViewDown.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnRotateViewDown.RightToLeft")));
			this.btnRotateViewDown.Size = ((System.Drawing.Size)(resources.GetObject("btnRotateViewDown.Size")));
			this.btnRotateViewDown.TabIndex = ((int)(resources.GetObject("btnRotateViewDown.TabIndex")));
			this.btnRotateViewDown.TabStop = false;
			this.tipButtons.SetToolTip(this.btnRotateViewDown, resources.GetString("btnRotateViewDown.ToolTip"));
			this.btnRotateViewDown.Visible = ((bool)(resources.GetObject("btnRotateViewDown.Visible")));
			this.btnRotateViewDown.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnRotateViewDown_MouseClick);
			this.btnRotateViewDown.ActionDone += new System.EventHandler(this.fireAction);
			this.btnRotateViewDown.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnHidePanelLeft
			// 
			this.btnHidePanelLeft.AccessibleDescription = resources.GetString("btnHidePanelLeft.AccessibleDescription");
			this.btnHidePanelLeft.AccessibleName = resources.GetString("btnHidePanelLeft.AccessibleName");
			this.btnHidePanelLeft.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnHidePanelLeft.Anchor")));
			this.btnHidePanelLeft.AutoScroll = ((bool)(resources.GetObject("btnHidePanelLeft.AutoScroll")));
			this.btnHidePanelLeft.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnHidePanelLeft.AutoScrollMargin")));
			this.btnHidePanelLeft.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnHidePanelLeft.AutoScrollMinSize")));
			this.btnHidePanelLeft.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnHidePanelLeft.BackgroundImage")));
			this.btnHidePanelLeft.ContinousEvents = false;
			this.btnHidePanelLeft.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnHidePanelLeft.DisabledImage")));
			this.btnHidePanelLeft.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnHidePanelLeft.Dock")));
			this.btnHidePanelLeft.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnHidePanelLeft.DownImage")));
			this.btnHidePanelLeft.Enabled = ((bool)(resources.GetObject("btnHidePanelLeft.Enabled")));
			this.btnHidePanelLeft.EventInterval = 100;
			this.btnHidePanelLeft.Font = ((System.Drawing.Font)(resources.GetObject("btnHidePanelLeft.Font")));
			this.btnHidePanelLeft.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnHidePanelLeft.HoverImage")));
			this.btnHidePanelLeft.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnHidePanelLeft.ImeMode")));
			this.btnHidePanelLeft.Location = ((System.Drawing.Point)(resources.GetObject("btnHidePanelLeft.Location")));
			this.btnHidePanelLeft.Name = "btnHidePanelLeft";
			this.btnHidePanelLeft.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnHidePanelLeft.NormalImage")));
			this.btnHidePanelLeft.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnHidePanelLeft.RightToLeft")));
			this.btnHidePanelLeft.Size = ((System.Drawing.Size)(resources.GetObject("btnHidePanelLeft.Size")));
			this.btnHidePanelLeft.TabIndex = ((int)(resources.GetObject("btnHidePanelLeft.TabIndex")));
			this.btnHidePanelLeft.TabStop = false;
			this.tipButtons.SetToolTip(this.btnHidePanelLeft, resources.GetString("btnHidePanelLeft.ToolTip"));
			this.btnHidePanelLeft.Visible = ((bool)(resources.GetObject("btnHidePanelLeft.Visible")));
			this.btnHidePanelLeft.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnHidePanel_MouseClick);
			this.btnHidePanelLeft.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnHidePanelRight
			// 
			this.btnHidePanelRight.AccessibleDescription = resources.GetString("btnHidePanelRight.AccessibleDescription");
			this.btnHidePanelRight.AccessibleName = resources.GetString("btnHidePanelRight.AccessibleName");
			this.btnHidePanelRight.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnHidePanelRight.Anchor")));
			this.btnHidePanelRight.AutoScroll = ((bool)(resources.GetObject("btnHidePanelRight.AutoScroll")));
			this.btnHidePanelRight.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnHidePanelRight.AutoScrollMargin")));
			this.btnHidePanelRight.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnHidePanelRight.AutoScrollMinSize")));
			this.btnHidePanelRight.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnHidePanelRight.BackgroundImage")));
			this.btnHidePanelRight.ContinousEvents = false;
			this.btnHidePanelRight.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnHidePanelRight.DisabledImage")));
			this.btnHidePanelRight.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnHidePanelRight.Dock")));
			this.btnHidePanelRight.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnHidePanelRight.DownImage")));
			this.btnHidePanelRight.Enabled = ((bool)(resources.GetObject("btnHidePanelRight.Enabled")));
			this.btnHidePanelRight.EventInterval = 100;
			this.btnHidePanelRight.Font = ((System.Drawing.Font)(resources.GetObject("btnHidePanelRight.Font")));
			this.btnHidePanelRight.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnHidePanelRight.HoverImage")));
			this.btnHidePanelRight.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnHidePanelRight.ImeMode")));
			this.btnHidePanelRight.Location = ((System.Drawing.Point)(resources.GetObject("btnHidePanelRight.Location")));
			this.btnHidePanelRight.Name = "btnHidePanelRight";
			this.btnHidePanelRight.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnHidePanelRight.NormalImage")));
			this.btnHidePanelRight.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnHidePanelRight.RightToLeft")));
			this.btnHidePanelRight.Size = ((System.Drawing.Size)(resources.GetObject("btnHidePanelRight.Size")));
			this.btnHidePanelRight.TabIndex = ((int)(resources.GetObject("btnHidePanelRight.TabIndex")));
			this.btnHidePanelRight.TabStop = false;
			this.tipButtons.SetToolTip(this.btnHidePanelRight, resources.GetString("btnHidePanelRight.ToolTip"));
			this.btnHidePanelRight.Visible = ((bool)(resources.GetObject("btnHidePanelRight.Visible")));
			this.btnHidePanelRight.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnHidePanel_MouseClick);
			this.btnHidePanelRight.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnRotateViewUp
			// 
			this.btnRotateViewUp.AccessibleDescription = resources.GetString("btnRotateViewUp.AccessibleDescription");
			this.btnRotateViewUp.AccessibleName = resources.GetString("btnRotateViewUp.AccessibleName");
			this.btnRotateViewUp.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnRotateViewUp.Anchor")));
			this.btnRotateViewUp.AutoScroll = ((bool)(resources.GetObject("btnRotateViewUp.AutoScroll")));
			this.btnRotateViewUp.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnRotateViewUp.AutoScrollMargin")));
			this.btnRotateViewUp.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnRotateViewUp.AutoScrollMinSize")));
			this.btnRotateViewUp.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnRotateViewUp.BackgroundImage")));
			this.btnRotateViewUp.ContinousEvents = true;
			this.btnRotateViewUp.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewUp.DisabledImage")));
			this.btnRotateViewUp.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnRotateViewUp.Dock")));
			this.btnRotateViewUp.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewUp.DownImage")));
			this.btnRotateViewUp.Enabled = ((bool)(resources.GetObject("btnRotateViewUp.Enabled")));
			this.btnRotateViewUp.EventInterval = 100;
			this.btnRotateViewUp.Font = ((System.Drawing.Font)(resources.GetObject("btnRotateViewUp.Font")));
			this.btnRotateViewUp.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewUp.HoverImage")));
			this.btnRotateViewUp.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnRotateViewUp.ImeMode")));
			this.btnRotateViewUp.Location = ((System.Drawing.Point)(resources.GetObject("btnRotateViewUp.Location")));
			this.btnRotateViewUp.Name = "btnRotateViewUp";
			this.btnRotateViewUp.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewUp.NormalImage")));
			this.btnRotateViewUp.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnRotateViewUp.RightToLeft")));
			this.btnRotateViewUp.Size = ((System.Drawing.Size)(resources.GetObject("btnRotateViewUp.Size")));
			this.btnRotateViewUp.TabIndex = ((int)(resources.GetObject("btnRotateViewUp.TabIndex")));
			this.btnRotateViewUp.TabStop = false;
			this.tipButtons.SetToolTip(this.btnRotateViewUp, resources.GetString("btnRotateViewUp.ToolTip"));
			this.btnRotateViewUp.Visible = ((bool)(resources.GetObject("btnRotateViewUp.Visible")));
			this.btnRotateViewUp.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnRotateViewUp_MouseClick);
			this.btnRotateViewUp.ActionDone += new System.EventHandler(this.fireAction);
			this.btnRotateViewUp.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnMoveViewUp
			// 
			this.btnMoveViewUp.AccessibleDescription = resources.GetString("btnMoveViewUp.AccessibleDescription");
			this.btnMoveViewUp.AccessibleName = resources.GetString("btnMoveViewUp.AccessibleName");
			this.btnMoveViewUp.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnMoveViewUp.Anchor")));
			this.btnMoveViewUp.AutoScroll = ((bool)(resources.GetObject("btnMoveViewUp.AutoScroll")));
			this.btnMoveViewUp.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnMoveViewUp.AutoScrollMargin")));
			this.btnMoveViewUp.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnMoveViewUp.AutoScrollMinSize")));
			this.btnMoveViewUp.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnMoveViewUp.BackgroundImage")));
			this.btnMoveViewUp.ContinousEvents = true;
			this.btnMoveViewUp.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewUp.DisabledImage")));
			this.btnMoveViewUp.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnMoveViewUp.Dock")));
			this.btnMoveViewUp.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewUp.DownImage")));
			this.btnMoveViewUp.Enabled = ((bool)(resources.GetObject("btnMoveViewUp.Enabled")));
			this.btnMoveViewUp.EventInterval = 100;
			this.btnMoveViewUp.Font = ((System.Drawing.Font)(resources.GetObject("btnMoveViewUp.Font")));
			this.btnMoveViewUp.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewUp.HoverImage")));
			this.btnMoveViewUp.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnMoveViewUp.ImeMode")));
			this.btnMoveViewUp.Location = ((System.Drawing.Point)(resources.GetObject("btnMoveViewUp.Location")));
			this.btnMoveViewUp.Name = "btnMoveViewUp";
			this.btnMoveViewUp.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewUp.NormalImage")));
			this.btnMoveViewUp.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnMoveViewUp.RightToLeft")));
			this.btnMoveViewUp.Size = ((System.Drawing.Size)(resources.GetObject("btnMoveViewUp.Size")));
			this.btnMoveViewUp.TabIndex = ((int)(resources.GetObject("btnMoveViewUp.TabIndex")));
			this.btnMoveViewUp.TabStop = false;
			this.tipButtons.SetToolTip(this.btnMoveViewUp, resources.GetString("btnMoveViewUp.ToolTip"));
			this.btnMoveViewUp.Visible = ((bool)(resources.GetObject("btnMoveViewUp.Visible")));
			this.btnMoveViewUp.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnMoveViewUp_MouseClick);
			this.btnMoveViewUp.ActionDone += new System.EventHandler(this.fireAction);
			this.btnMoveViewUp.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnMoveViewForward
			// 
			this.btnMoveViewForward.AccessibleDescription = resources.GetString("btnMoveViewForward.AccessibleDescription");
			this.btnMoveViewForward.AccessibleName = resources.GetString("btnMoveViewForward.AccessibleName");
			this.btnMoveViewForward.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnMoveViewForward.Anchor")));
			this.btnMoveViewForward.AutoScroll = ((bool)(resources.GetObject("btnMoveViewForward.AutoScroll")));
			this.btnMoveViewForward.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnMoveViewForward.AutoScrollMargin")));
			this.btnMoveViewForward.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnMoveViewForward.AutoScrollMinSize")));
			this.btnMoveViewForward.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnMoveViewForward.BackgroundImage")));
			this.btnMoveViewForward.ContinousEvents = true;
			this.btnMoveViewForward.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewForward.DisabledImage")));
			this.btnMoveViewForward.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnMoveViewForward.Dock")));
			this.btnMoveViewForward.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewForward.DownImage")));
			this.btnMoveViewForward.Enabled = ((bool)(resources.GetObject("btnMoveViewForward.Enabled")));
			this.btnMoveViewForward.EventInterval = 100;
			this.btnMoveViewForward.Font = ((System.Drawing.Font)(resources.GetObject("btnMoveViewForward.Font")));
			this.btnMoveViewForward.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewForward.HoverImage")));
			this.btnMoveViewForward.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnMoveViewForward.ImeMode")));
			this.btnMoveViewForward.Location = ((System.Drawing.Point)(resources.GetObject("btnMoveViewForward.Location")));
			this.btnMoveViewForward.Name = "btnMoveViewForward";
			this.btnMoveViewForward.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewForward.NormalImage")));
			this.btnMoveViewForward.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnMoveViewForward.RightToLeft")));
			this.btnMoveViewForward.Size = ((System.Drawing.Size)(resources.GetObject("btnMoveViewForward.Size")));
			this.btnMoveViewForward.TabIndex = ((int)(resources.GetObject("btnMoveViewForward.TabIndex")));
			this.btnMoveViewForward.TabStop = false;
			this.tipButtons.SetToolTip(this.btnMoveViewForward, resources.GetString("btnMoveViewForward.ToolTip"));
			this.btnMoveViewForward.Visible = ((bool)(resources.GetObject("btnMoveViewForward.Visible")));
			this.btnMoveViewForward.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnMoveViewForward_MouseClick);
			this.btnMoveViewForward.ActionDone += new System.EventHandler(this.fireAction);
			this.btnMoveViewForward.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnMoveViewBack
			// 
			this.btnMoveViewBack.AccessibleDescription = resources.GetString("btnMoveViewBack.AccessibleDescription");
			this.btnMoveViewBack.AccessibleName = resources.GetString("btnMoveViewBack.AccessibleName");
			this.btnMoveViewBack.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnMoveViewBack.Anchor")));
			this.btnMoveViewBack.AutoScroll = ((bool)(resources.GetObject("btnMoveViewBack.AutoScroll")));
			this.btnMoveViewBack.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnMoveViewBack.AutoScrollMargin")));
			this.btnMoveViewBack.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnMoveViewBack.AutoScrollMinSize")));
			this.btnMoveViewBack.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnMoveViewBack.BackgroundImage")));
			this.btnMoveViewBack.ContinousEvents = true;
			this.btnMoveViewBack.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewBack.DisabledImage")));
			this.btnMoveViewBack.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnMoveViewBack.Dock")));
			this.btnMoveViewBack.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewBack.DownImage")));
			this.btnMoveViewBack.Enabled = ((bool)(resources.GetObject("btnMoveViewBack.Enabled")));
			this.btnMoveViewBack.EventInterval = 100;
			this.btnMoveViewBack.Font = ((System.Drawing.Font)(resources.GetObject("btnMoveViewBack.Font")));
			this.btnMoveViewBack.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewBack.HoverImage")));
			this.btnMoveViewBack.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnMoveViewBack.ImeMode")));
			this.btnMoveViewBack.Location = ((System.Drawing.Point)(resources.GetObject("btnMoveViewBack.Location")));
			this.btnMoveViewBack.Name = "btnMoveViewBack";
			this.btnMoveViewBack.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewBack.NormalImage")));
			this.btnMoveViewBack.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnMoveViewBack.RightToLeft")));
			this.btnMoveViewBack.Size = ((System.Drawing.Size)(resources.GetObject("btnMoveViewBack.Size")));
			this.btnMoveViewBack.TabIndex = ((int)(resources.GetObject("btnMoveViewBack.TabIndex")));
			this.btnMoveViewBack.TabStop = false;
			this.tipButtons.SetToolTip(this.btnMoveViewBack, resources.GetString("btnMoveViewBack.ToolTip"));
			this.btnMoveViewBack.Visible = ((bool)(resources.GetObject("btnMoveViewBack.Visible")));
			this.btnMoveViewBack.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnMoveViewBack_MouseClick);
			this.btnMoveViewBack.ActionDone += new System.EventHandler(this.fireAction);
			this.btnMoveViewBack.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnMoveViewLeft
			// 
			this.btnMoveViewLeft.AccessibleDescription = resources.GetString("btnMoveViewLeft.AccessibleDescription");
			this.btnMoveViewLeft.AccessibleName = resources.GetString("btnMoveViewLeft.AccessibleName");
			this.btnMoveViewLeft.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnMoveViewLeft.Anchor")));
			this.btnMoveViewLeft.AutoScroll = ((bool)(resources.GetObject("btnMoveViewLeft.AutoScroll")));
			this.btnMoveViewLeft.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnMoveViewLeft.AutoScrollMargin")));
			this.btnMoveViewLeft.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnMoveViewLeft.AutoScrollMinSize")));
			this.btnMoveViewLeft.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnMoveViewLeft.BackgroundImage")));
			this.btnMoveViewLeft.ContinousEvents = true;
			this.btnMoveViewLeft.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewLeft.DisabledImage")));
			this.btnMoveViewLeft.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnMoveViewLeft.Dock")));
			this.btnMoveViewLeft.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewLeft.DownImage")));
			this.btnMoveViewLeft.Enabled = ((bool)(resources.GetObject("btnMoveViewLeft.Enabled")));
			this.btnMoveViewLeft.EventInterval = 100;
			this.btnMoveViewLeft.Font = ((System.Drawing.Font)(resources.GetObject("btnMoveViewLeft.Font")));
			this.btnMoveViewLeft.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewLeft.HoverImage")));
			this.btnMoveViewLeft.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnMoveViewLeft.ImeMode")));
			this.btnMoveViewLeft.Location = ((System.Drawing.Point)(resources.GetObject("btnMoveViewLeft.Location")));
			this.btnMoveViewLeft.Name = "btnMoveViewLeft";
			this.btnMoveViewLeft.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewLeft.NormalImage")));
			this.btnMoveViewLeft.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnMoveViewLeft.RightToLeft")));
			this.btnMoveViewLeft.Size = ((System.Drawing.Size)(resources.GetObject("btnMoveViewLeft.Size")));
			this.btnMoveViewLeft.TabIndex = ((int)(resources.GetObject("btnMoveViewLeft.TabIndex")));
			this.btnMoveViewLeft.TabStop = false;
			this.tipButtons.SetToolTip(this.btnMoveViewLeft, resources.GetString("btnMoveViewLeft.ToolTip"));
			this.btnMoveViewLeft.Visible = ((bool)(resources.GetObject("btnMoveViewLeft.Visible")));
			this.btnMoveViewLeft.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnMoveViewLeft_MouseClick);
			this.btnMoveViewLeft.ActionDone += new System.EventHandler(this.fireAction);
			this.btnMoveViewLeft.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnMoveViewDown
			// 
			this.btnMoveViewDown.AccessibleDescription = resources.GetString("btnMoveViewDown.AccessibleDescription");
			this.btnMoveViewDown.AccessibleName = resources.GetString("btnMoveViewDown.AccessibleName");
			this.btnMoveViewDown.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnMoveViewDown.Anchor")));
			this.btnMoveViewDown.AutoScroll = ((bool)(resources.GetObject("btnMoveViewDown.AutoScroll")));
			this.btnMoveViewDown.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnMoveViewDown.AutoScrollMargin")));
			this.btnMoveViewDown.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnMoveViewDown.AutoScrollMinSize")));
			this.btnMoveViewDown.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnMoveViewDown.BackgroundImage")));
			this.btnMoveViewDown.ContinousEvents = true;
			this.btnMoveViewDown.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewDown.DisabledImage")));
			this.btnMoveViewDown.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnMoveViewDown.Dock")));
			this.btnMoveViewDown.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewDown.DownImage")));
			this.btnMoveViewDown.Enabled = ((bool)(resources.GetObject("btnMoveViewDown.Enabled")));
			this.btnMoveViewDown.EventInterval = 100;
			this.btnMoveViewDown.Font = ((System.Drawing.Font)(resources.GetObject("btnMoveViewDown.Font")));
			this.btnMoveViewDown.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewDown.HoverImage")));
			this.btnMoveViewDown.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnMoveViewDown.ImeMode")));
			this.btnMoveViewDown.Location = ((System.Drawing.Point)(resources.GetObject("btnMoveViewDown.Location")));
			this.btnMoveViewDown.Name = "btnMoveViewDown";
			this.btnMoveViewDown.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewDown.NormalImage")));
			this.btnMoveViewDown.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnMoveViewDown.RightToLeft")));
			this.btnMoveViewDown.Size = ((System.Drawing.Size)(resources.GetObject("btnMoveViewDown.Size")));
			this.btnMoveViewDown.TabIndex = ((int)(resources.GetObject("btnMoveViewDown.TabIndex")));
			this.btnMoveViewDown.TabStop = false;
			this.tipButtons.SetToolTip(this.btnMoveViewDown, resources.GetString("btnMoveViewDown.ToolTip"));
			this.btnMoveViewDown.Visible = ((bool)(resources.GetObject("btnMoveViewDown.Visible")));
			this.btnMoveViewDown.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnMoveViewDown_MouseClick);
			this.btnMoveViewDown.ActionDone += new System.EventHandler(this.fireAction);
			this.btnMoveViewDown.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnMoveViewRight
			// 
			this.btnMoveViewRight.AccessibleDescription = resources.GetString("btnMoveViewRight.AccessibleDescription");
			this.btnMoveViewRight.AccessibleName = resources.GetString("btnMoveViewRight.AccessibleName");
			this.btnMoveViewRight.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnMoveViewRight.Anchor")));
			this.btnMoveViewRight.AutoScroll = ((bool)(resources.GetObject("btnMoveViewRight.AutoScroll")));
			this.btnMoveViewRight.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnMoveViewRight.AutoScrollMargin")));
			this.btnMoveViewRight.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnMoveViewRight.AutoScrollMinSize")));
			this.btnMoveViewRight.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnMoveViewRight.BackgroundImage")));
			this.btnMoveViewRight.ContinousEvents = true;
			this.btnMoveViewRight.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewRight.DisabledImage")));
			this.btnMoveViewRight.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnMoveViewRight.Dock")));
			this.btnMoveViewRight.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewRight.DownImage")));
			this.btnMoveViewRight.Enabled = ((bool)(resources.GetObject("btnMoveViewRight.Enabled")));
			this.btnMoveViewRight.EventInterval = 100;
			this.btnMoveViewRight.Font = ((System.Drawing.Font)(resources.GetObject("btnMoveViewRight.Font")));
			this.btnMoveViewRight.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewRight.HoverImage")));
			this.btnMoveViewRight.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnMoveViewRight.ImeMode")));
			this.btnMoveViewRight.Location = ((System.Drawing.Point)(resources.GetObject("btnMoveViewRight.Location")));
			this.btnMoveViewRight.Name = "btnMoveViewRight";
			this.btnMoveViewRight.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMoveViewRight.NormalImage")));
			this.btnMoveViewRight.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnMoveViewRight.RightToLeft")));
			this.btnMoveViewRight.Size = ((System.Drawing.Size)(resources.GetObject("btnMoveViewRight.Size")));
			this.btnMoveViewRight.TabIndex = ((int)(resources.GetObject("btnMoveViewRight.TabIndex")));
			this.btnMoveViewRight.TabStop = false;
			this.tipButtons.SetToolTip(this.btnMoveViewRight, resources.GetString("btnMoveViewRight.ToolTip"));
			this.btnMoveViewRight.Visible = ((bool)(resources.GetObject("btnMoveViewRight.Visible")));
			this.btnMoveViewRight.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnMoveViewRight_MouseClick);
			this.btnMoveViewRight.ActionDone += new System.EventHandler(this.fireAction);
			this.btnMoveViewRight.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnRotateViewRight
			// 
			this.btnRotateViewRight.AccessibleDescription = resources.GetString("btnRotateViewRight.AccessibleDescription");
			this.btnRotateViewRight.AccessibleName = resources.GetString("btnRotateViewRight.AccessibleName");
			this.btnRotateViewRight.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnRotateViewRight.Anchor")));
			this.btnRotateViewRight.AutoScroll = ((bool)(resources.GetObject("btnRotateViewRight.AutoScroll")));
			this.btnRotateViewRight.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnRotateViewRight.AutoScrollMargin")));
			this.btnRotateViewRight.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnRotateViewRight.AutoScrollMinSize")));
			this.btnRotateViewRight.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnRotateViewRight.BackgroundImage")));
			this.btnRotateViewRight.ContinousEvents = true;
			this.btnRotateViewRight.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewRight.DisabledImage")));
			this.btnRotateViewRight.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnRotateViewRight.Dock")));
			this.btnRotateViewRight.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewRight.DownImage")));
			this.btnRotateViewRight.Enabled = ((bool)(resources.GetObject("btnRotateViewRight.Enabled")));
			this.btnRotateViewRight.EventInterval = 100;
			this.btnRotateViewRight.Font = ((System.Drawing.Font)(resources.GetObject("btnRotateViewRight.Font")));
			this.btnRotateViewRight.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewRight.HoverImage")));
			this.btnRotateViewRight.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnRotateViewRight.ImeMode")));
			this.btnRotateViewRight.Location = ((System.Drawing.Point)(resources.GetObject("btnRotateViewRight.Location")));
			this.btnRotateViewRight.Name = "btnRotateViewRight";
			this.btnRotateViewRight.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewRight.NormalImage")));
			this.btnRotateViewRight.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnRotateViewRight.RightToLeft")));
			this.btnRotateViewRight.Size = ((System.Drawing.Size)(resources.GetObject("btnRotateViewRight.Size")));
			this.btnRotateViewRight.TabIndex = ((int)(resources.GetObject("btnRotateViewRight.TabIndex")));
			this.btnRotateViewRight.TabStop = false;
			this.tipButtons.SetToolTip(this.btnRotateViewRight, resources.GetString("btnRotateViewRight.ToolTip"));
			this.btnRotateViewRight.Visible = ((bool)(resources.GetObject("btnRotateViewRight.Visible")));
			this.btnRotateViewRight.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnRotateViewRight_MouseClick);
			this.btnRotateViewRight.ActionDone += new System.EventHandler(this.fireAction);
			this.btnRotateViewRight.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnRotateViewLeft
			// 
			this.btnRotateViewLeft.AccessibleDescription = resources.GetString("btnRotateViewLeft.AccessibleDescription");
			this.btnRotateViewLeft.AccessibleName = resources.GetString("btnRotateViewLeft.AccessibleName");
			this.btnRotateViewLeft.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnRotateViewLeft.Anchor")));
			this.btnRotateViewLeft.AutoScroll = ((bool)(resources.GetObject("btnRotateViewLeft.AutoScroll")));
			this.btnRotateViewLeft.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnRotateViewLeft.AutoScrollMargin")));
			this.btnRotateViewLeft.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnRotateViewLeft.AutoScrollMinSize")));
			this.btnRotateViewLeft.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnRotateViewLeft.BackgroundImage")));
			this.btnRotateViewLeft.ContinousEvents = true;
			this.btnRotateViewLeft.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewLeft.DisabledImage")));
			this.btnRotateViewLeft.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnRotateViewLeft.Dock")));
			this.btnRotateViewLeft.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewLeft.DownImage")));
			this.btnRotateViewLeft.Enabled = ((bool)(resources.GetObject("btnRotateViewLeft.Enabled")));
			this.btnRotateViewLeft.EventInterval = 100;
			this.btnRotateViewLeft.Font = ((System.Drawing.Font)(resources.GetObject("btnRotateViewLeft.Font")));
			this.btnRotateViewLeft.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewLeft.HoverImage")));
			this.btnRotateViewLeft.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnRotateViewLeft.ImeMode")));
			this.btnRotateViewLeft.Location = ((System.Drawing.Point)(resources.GetObject("btnRotateViewLeft.Location")));
			this.btnRotateViewLeft.Name = "btnRotateViewLeft";
			this.btnRotateViewLeft.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnRotateViewLeft.NormalImage")));
			this.btnRotateViewLeft.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnRotateViewLeft.RightToLeft")));
			this.btnRotateViewLeft.Size = ((System.Drawing.Size)(resources.GetObject("btnRotateViewLeft.Size")));
			this.btnRotateViewLeft.TabIndex = ((int)(resources.GetObject("btnRotateViewLeft.TabIndex")));
			this.btnRotateViewLeft.TabStop = false;
			this.tipButtons.SetToolTip(this.btnRotateViewLeft, resources.GetString("btnRotateViewLeft.ToolTip"));
			this.btnRotateViewLeft.Visible = ((bool)(resources.GetObject("btnRotateViewLeft.Visible")));
			this.btnRotateViewLeft.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnRotateViewLeft_MouseClick);
			this.btnRotateViewLeft.ActionDone += new System.EventHandler(this.fireAction);
			this.btnRotateViewLeft.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// btnMiniPanel
			// 
			this.btnMiniPanel.AccessibleDescription = resources.GetString("btnMiniPanel.AccessibleDescription");
			this.btnMiniPanel.AccessibleName = resources.GetString("btnMiniPanel.AccessibleName");
			this.btnMiniPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnMiniPanel.Anchor")));
			this.btnMiniPanel.AutoScroll = ((bool)(resources.GetObject("btnMiniPanel.AutoScroll")));
			this.btnMiniPanel.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnMiniPanel.AutoScrollMargin")));
			this.btnMiniPanel.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnMiniPanel.AutoScrollMinSize")));
			this.btnMiniPanel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnMiniPanel.BackgroundImage")));
			this.btnMiniPanel.ContinousEvents = false;
			this.btnMiniPanel.DisabledImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMiniPanel.DisabledImage")));
			this.btnMiniPanel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnMiniPanel.Dock")));
			this.btnMiniPanel.DownImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMiniPanel.DownImage")));
			this.btnMiniPanel.Enabled = ((bool)(resources.GetObject("btnMiniPanel.Enabled")));
			this.btnMiniPanel.EventInterval = 100;
			this.btnMiniPanel.Font = ((System.Drawing.Font)(resources.GetObject("btnMiniPanel.Font")));
			this.btnMiniPanel.HoverImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMiniPanel.HoverImage")));
			this.btnMiniPanel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnMiniPanel.ImeMode")));
			this.btnMiniPanel.Location = ((System.Drawing.Point)(resources.GetObject("btnMiniPanel.Location")));
			this.btnMiniPanel.Name = "btnMiniPanel";
			this.btnMiniPanel.NormalImage = ((System.Drawing.Bitmap)(resources.GetObject("btnMiniPanel.NormalImage")));
			this.btnMiniPanel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnMiniPanel.RightToLeft")));
			this.btnMiniPanel.Size = ((System.Drawing.Size)(resources.GetObject("btnMiniPanel.Size")));
			this.btnMiniPanel.TabIndex = ((int)(resources.GetObject("btnMiniPanel.TabIndex")));
			this.tipButtons.SetToolTip(this.btnMiniPanel, resources.GetString("btnMiniPanel.ToolTip"));
			this.btnMiniPanel.Visible = ((bool)(resources.GetObject("btnMiniPanel.Visible")));
			this.btnMiniPanel.MouseClick += new Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventHandler(this.btnMiniPanel_MouseClick);
			this.btnMiniPanel.ProcessingDialogKey += new System.Windows.Forms.KeyEventHandler(this.keyProcessingDialogKey);
			// 
			// tipButtons
			// 
			this.tipButtons.ShowAlways = true;
			// 
			// WalkthroughPanel
			// 
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.Controls.Add(this.btnMiniPanel);
			this.Controls.Add(this.btnRotateViewLeft);
			this.Controls.Add(this.btnRotateViewRight);
			this.Controls.Add(this.btnMoveViewRight);
			this.Controls.Add(this.btnMoveViewDown);
			this.Controls.Add(this.btnMoveViewLeft);
			this.Controls.Add(this.btnMoveViewBack);
			this.Controls.Add(this.btnMoveViewForward);
			this.Controls.Add(this.btnMoveViewUp);
			this.Controls.Add(this.btnRotateViewUp);
			this.Controls.Add(this.btnHidePanelRight);
			this.Controls.Add(this.btnHidePanelLeft);
			this.Controls.Add(this.btnRotateViewDown);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.Name = "WalkthroughPanel";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
			this.tipButtons.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.ResumeLayout(false);

		}

		/// <summary>
		/// The early return keeps repeated assignments from resizing again or raising a duplicate
		/// MinimizeChanged. Only Height changes: it becomes the mini button's height when minimized
		/// and the hide button's height when expanded, while Width stays as it is.
		/// </summary>
		private void setMinimized(bool blnNewValue)
		{
			if (this.blnMinimized == blnNewValue) return;
			
			this.blnMinimized = blnNewValue;
			if (this.blnMinimized)
			{
				this.Height = this.btnMiniPanel.Height;
			}else{
				this.Height = this.btnHidePanelLeft.Height;
			}

			// Exactly one group is shown at a time: the mini button only when minimized, and the
			// other twelve buttons only when expanded.
			this.btnMiniPanel.Visible = this.blnMinimized;
			this.btnRotateViewLeft.Visible = !this.blnMinimized;
			this.btnRotateViewRight.Visible = !this.blnMinimized;
			this.btnMoveViewRight.Visible = !this.blnMinimized;
			this.btnMoveViewDown.Visible = !this.blnMinimized;
			this.btnMoveViewLeft.Visible = !this.blnMinimized;
			this.btnMoveViewBack.Visible = !this.blnMinimized;
			this.btnMoveViewForward.Visible = !this.blnMinimized;
			this.btnMoveViewUp.Visible = !this.blnMinimized;
			this.btnRotateViewUp.Visible = !this.blnMinimized;
			this.btnHidePanelRight.Visible = !this.blnMinimized;
			this.btnHidePanelLeft.Visible = !this.blnMinimized;
			this.btnRotateViewDown.Visible = !this.blnMinimized;

			// Raised after the height and visibility updates, so handlers already see the new
			// layout.
			if (this.MinimizeChanged != null)
			{
				this.MinimizeChanged(this, new EventArgs());
			}
		}

		#region EventHandlers
		// mini panel
		private void btnHidePanel_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			// Shared by btnHidePanelLeft and btnHidePanelRight, so either one collapses the panel.
			this.setMinimized(true);
		}
		private void btnMiniPanel_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			this.setMinimized(false);
		}

		// move and rotate stuff
		private void btnRotateViewDown_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			// With no subscriber the click is dropped. For a continuous-event button this handler
			// runs on each repeat, and each call forwards that repeat's DeltaTime.
			if (this.RotateViewDown != null)
			{
				this.RotateViewDown(this, e.DeltaTime);
			}
		}

		private void btnRotateViewUp_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			if (this.RotateViewUp != null)
			{
				this.RotateViewUp(this, e.DeltaTime);
			}
		}

		private void btnMoveViewUp_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			if (this.MoveViewUp != null)
			{
				this.MoveViewUp(this, e.DeltaTime);
			}
		}

		private void btnMoveViewDown_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			if (this.MoveViewDown != null)
			{
				this.MoveViewDown(this, e.DeltaTime);
			}
		}

		private void btnMoveViewForward_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			if (this.MoveViewForward != null)
			{
				this.MoveViewForward(this, e.DeltaTime);
			}
		}

		private void btnMoveViewBack_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			if (this.MoveViewBack != null)
			{
				this.MoveViewBack(this, e.DeltaTime);
			}
		}

		private void btnMoveViewLeft_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			if (this.MoveViewLeft != null)
			{
				this.MoveViewLeft(this, e.DeltaTime);
			}
		}

		private void btnMoveViewRight_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			if (this.MoveViewRight != null)
			{
				this.MoveViewRight(this, e.DeltaTime);
			}
		}

		private void btnRotateViewLeft_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			if (this.RotateViewLeft != null)
			{
				this.RotateViewLeft(this, e.DeltaTime);
			}
		}

		private void btnRotateViewRight_MouseClick(object c, Torvolio.WelneRel.Controls.WalkthroughButton.MouseClickEventArgs e)
		{
			if (this.RotateViewRight != null)
			{
				this.RotateViewRight(this, e.DeltaTime);
			}
		}

		/// <summary>
		/// Receives ActionDone from the ten movement buttons only. Sender and arguments are
		/// replaced with the panel and a fresh EventArgs, so subscribers cannot tell which button
		/// finished.
		/// </summary>
		private void fireAction(object c, EventArgs e)
		{
			if (this.ActionDone != null)
			{
				this.ActionDone(this, new EventArgs());
			}
		}

		/// <summary>
		/// Unlike fireAction, this passes on the originating button as sender and the same
		/// KeyEventArgs instance. A subscriber that sets Handled or SuppressKeyPress therefore
		/// changes the object the button holds.
		/// </summary>
		private void keyProcessingDialogKey(object c, KeyEventArgs e)
		{
			if (this.ProcessingDialogKey != null)
			{
				this.ProcessingDialogKey(c, e);
			}	
		}
		#endregion
	}
}
