/*
 * A bitmap button that paints one of four state images and reports presses through its own
 * MouseClick event, together with the time held, measured with timeGetTime. A left press records
 * the start time and captures the mouse. In normal mode the release fires one MouseClick; in
 * continuous mode intervalTimer fires MouseClick repeatedly until release. ActionDone follows
 * every left release, and ProcessingDialogKey passes dialog keys out to listeners.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

using Torvolio.PrilaZo.Win32;
using System.Security.Permissions;

namespace Torvolio.WelneRel.Controls
{
    public class WalkthroughButton : UserControl
    {
        public class MouseClickEventArgs : EventArgs
        {
            /// <summary>
            /// Milliseconds since the press, or since the previous repeat in continuous mode.
            /// </summary>
            int deltaTime;

            public MouseClickEventArgs(int deltaTime)
            {
                this.deltaTime = deltaTime;
            }

            public int DeltaTime
            {
                get { return this.deltaTime; }
            }
        }

        public delegate void MouseClickEventHandler(object sender, MouseClickEventArgs e);
        /// <summary>
        /// In continuous mode this is raised only from the timer; otherwise it is raised on a left
        /// release inside the button.
        /// </summary>
        public event MouseClickEventHandler MouseClick;

        /// <summary>
        /// Raised on every left release while enabled, whether or not the pointer is still over the
        /// button.
        /// </summary>
        public event EventHandler ActionDone;
        public event KeyEventHandler ProcessingDialogKey;

        private Bitmap normalImage, hoverImage, downImage, disabledImage;

        private bool hover;

        /// <summary>
        /// Time of the press or of the last repeat, in timeGetTime milliseconds; it is 0 when no
        /// press is active.
        /// </summary>
        private uint lastMouseClickTime;

        private System.ComponentModel.Container components = null;
        /// <summary>
        /// A one-shot timer (AutoReset false) whose Elapsed runs on the UI thread through
        /// SynchronizingObject. Repeats are chained by restarting it in the handler.
        /// </summary>
        private System.Timers.Timer intervalTimer;

        [Category("State Images"),
        Description("This bitmap is displayed in normal, unpressed state.")]
        public Bitmap NormalImage
        {
            get { return normalImage; }
            set { normalImage = value; }
        }

        [Category("State Images"),
        Description("This bitmap is displayed in hovered state.")]
        public Bitmap HoverImage
        {
            get { return hoverImage; }
            set { hoverImage = value; }
        }

        [Category("State Images"),
        Description("This bitmap is displayed when the button is down.")]
        public Bitmap DownImage
        {
            get { return downImage; }
            set { downImage = value; }
        }

        [Category("State Images"),
        Description("This bitmap is displayed when the button is disabled.")]
        public Bitmap DisabledImage
        {
            get { return disabledImage; }
            set { disabledImage = value; }
        }

        [Category("Misc"),
        Description("This control keeps sending MouseClick events while the button is pressed.")]
        public bool ContinousEvents
        {
            get { return continousEvents; }
            set { continousEvents = value; }
        }

        [Category("Misc"),
        Description("Interval of the continuos MouseClick events in milliseconds.")]
        public int EventInterval
        {
            get { return interval; }
            // Also updates the timer. The field default of 100 matches System.Timers.Timer's
            // default interval, so the two agree until this is first set.
            set
            {
                interval = value;
                intervalTimer.Interval = value;
            }
        }

        private bool continousEvents;
        private int interval = 100;

        /// <summary>
        /// Keeps OnIntervalTimerElapsed from running again while a MouseClick handler is still
        /// executing.
        /// </summary>
        private bool waitingForLastEvent;

        public WalkthroughButton()
        {
            InitializeComponent();
            // The control is painted entirely in OnPaint and double-buffered, so swapping state
            // images does not flicker.
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
            this.UpdateStyles();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            if (disposing && (intervalTimer != null))
                intervalTimer.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Forwards the key to listeners and returns false without calling the base, so parent
        /// dialog-key handling is not reached from here and the key goes on to the normal key
        /// events.
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            if (ProcessingDialogKey != null)
                ProcessingDialogKey(this, new KeyEventArgs(keyData));
            return false;
        }

        private void InitializeComponent()
        {
            this.intervalTimer = new System.Timers.Timer();
            ((ISupportInitialize)(this.intervalTimer)).BeginInit();
            this.SuspendLayout();
            // 
            // intervalTimer
            // 
            this.intervalTimer.AutoReset = false;
            this.intervalTimer.SynchronizingObject = this;
            this.intervalTimer.Elapsed += new System.Timers.ElapsedEventHandler(this.OnIntervalTimerElapsed);
            // 
            // WalkthroughButton
            // 
            this.Name = "WalkthroughButton";
            this.Size = new Size(32, 32);
            this.MouseDown += new MouseEventHandler(this.OnMouseDown);
            this.MouseMove += new MouseEventHandler(this.OnMouseMove);
            this.MouseEnter += new EventHandler(this.OnMouseEnter);
            this.Paint += new PaintEventHandler(this.OnPaint);
            this.MouseLeave += new EventHandler(this.OnMouseLeave);
            this.MouseUp += new MouseEventHandler(this.OnMouseUp);
            this.EnabledChanged += new EventHandler(this.OnEnabledChanged);
            ((ISupportInitialize)(this.intervalTimer)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Disabled takes priority. The down image shows only while the pointer is over the button
        /// and the left button is held; a missing bitmap leaves the control unpainted.
        /// </summary>
        private void OnPaint(object sender, PaintEventArgs e)
        {
            Bitmap img = null;
            if (!base.Enabled)
                img = disabledImage;
            else if (hover && (Control.MouseButtons == MouseButtons.Left))
                img = downImage;
            else if (hover)
                img = hoverImage;
            else
                img = normalImage;
            if (img!=null)
                e.Graphics.DrawImageUnscaled(img, 0, 0);
        }

        private void OnMouseDown(object sender, MouseEventArgs e)
        {
            if (!Enabled)
                return;
            if (e.Button == MouseButtons.Left)
            {
                Invalidate();
                // The timer only starts when there is a listener, and the first repeat comes after
                // one EventInterval.
                if ((MouseClick != null) && continousEvents)
                    intervalTimer.Enabled = true;
                lastMouseClickTime = WinMMAPI.timeGetTime();
                // Capture keeps the mouse-up arriving here when released outside, and tells the
                // timer handler that the press is still active.
                Capture = true;
            }
        }

        private void OnMouseUp(object sender, MouseEventArgs e)
        {
            if (!Enabled)
                return;
            if (e.Button == MouseButtons.Left)
            {
                // Unsigned subtraction survives timeGetTime wrap-around: a press at 4294967000 and
                // a release at 200 give 496 ms.
                uint newTime = WinMMAPI.timeGetTime();

                // In normal mode a release outside the client area is not a click.
                if ((MouseClick != null) && (this.ClientRectangle.Contains(e.X, e.Y)) && (!continousEvents))
                    MouseClick(this, new MouseClickEventArgs((int)(newTime - lastMouseClickTime)));

                Invalidate();
                if ((MouseClick != null) && continousEvents)
                    intervalTimer.Enabled = false;

                lastMouseClickTime = 0;

                if (ActionDone != null)
                    ActionDone(this, new EventArgs());
                Capture = false;
            }
        }

        private void OnMouseEnter(object sender, EventArgs e)
        {
            if (!Enabled)
                return;
            hover = true;
            Invalidate();
        }

        private void OnMouseLeave(object sender, EventArgs e)
        {
            // There is no Enabled check here, so hover is cleared even when the button is
            // disabled.
            hover = false;
            Invalidate();
        }

        private void OnMouseMove(object sender, MouseEventArgs e)
        {
            if (!Enabled)
                return;
        }

        private void OnEnabledChanged(object sender, EventArgs e)
        {
            Invalidate();
        }

        private void OnIntervalTimerElapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            if ((MouseClick != null) && continousEvents && (!waitingForLastEvent))
            {
                waitingForLastEvent = true;
                uint newTime = WinMMAPI.timeGetTime();
                MouseClick(this, new MouseClickEventArgs((int)(newTime - lastMouseClickTime)));
                // The next repeat measures from this one rather than from the press.
                lastMouseClickTime = newTime;

                // Restarts only while the mouse is still captured, which ends when OnMouseUp
                // releases it.
                if (Capture)
                    intervalTimer.Start();

                waitingForLastEvent = false;
            }
        }
    }
}
