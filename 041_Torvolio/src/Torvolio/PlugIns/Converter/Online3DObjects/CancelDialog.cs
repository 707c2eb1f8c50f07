/*
 * Shows a saved web page in a modal Object3DWebDialog and brings up this cancel dialog only when
 * loading runs long. OpenWebDialog picks the saved link whose WebId equals StartId and shows the
 * web dialog. LoadCompleted starts a 15-second timer whose tick shows this dialog, and
 * RenderCompleted stops the timer and hides it. Each TickElapsed passes a pending Cancel click on
 * as AbortRendering. When the web dialog closes, Filename gets its SavePath if it inserted, else
 * null, and this dialog closes.
 */
using System;
using System.ComponentModel;
using System.Threading;
using System.Windows.Forms;
using Torvolio.PrilaZo.IO;

namespace Torvolio.PlugIns.Converter.Online3DObjects
{
    public partial class CancelDialog : Form
    {
        #region Fields
        private Thread thrRedirect;
        private System.Windows.Forms.Timer timer;
        /// <summary>
        /// Set by the Cancel button; form_OnInsertBegin hands it to the web dialog on its next
        /// TickElapsed and clears it.
        /// </summary>
        private bool CancelRedirect;
        private bool closeRaised;
        #endregion

        #region Constructors
        public CancelDialog()
        {
            InitializeComponent();
            // CancelDialog_FormClosed is also wired in InitializeComponent; closeRaised keeps
            // CloseRequested to a single raise per dialog, including dispose.
            FormClosed += CancelDialog_FormClosed;
            base.Closing += CancelDialog_Closing;
            base.Disposed += (s, e) =>
                {
                    if (thrRedirect != null && thrRedirect.IsAlive)
                    {
                        try
                        {
                            thrRedirect.Abort();
                        }
                        catch
                        {}
                    }

                    if (timer != null) { timer.Stop(); timer.Dispose(); }

                    if (!closeRaised && CloseRequested != null) { closeRaised = true; CloseRequested(null, null); }
                };
        }

        void CancelDialog_Closing(object sender, CancelEventArgs e)
        {
            
        }
        #endregion

        #region Properties
        /// <summary>
        /// Compared with each saved link's WebId to choose the page OpenWebDialog opens.
        /// </summary>
        public Guid StartId { get; set; }
        #endregion

        #region Methods
        private void btnCancel_Click(object sender, EventArgs e)
        {
            try
            {
                // Only records the request; rendering is aborted later, on the web dialog's next
                // TickElapsed.
                CancelRedirect = true;
            }
            catch { }
        }

        internal void Run()
        {
            OpenWebDialog();
        }

        internal void OpenWebDialog()
        {
            //
            // Target object
            //
            
            PathListItem target = null;
            // The first saved link with a matching WebId wins; if none matches, nothing is shown
            // and this dialog is not closed.
            foreach (PathListItem item in Converter.Web3DSettings.SavedLinks)
            {
                if (item.WebId == StartId)
                {
                    target = item;
                    break;
                }
            }
            
            if(target != null)
            {
                
                Object3DWebDialog form = null;
                try
                {
                    form = new Object3DWebDialog();
                    form.LoadCompleted += form_OnRenderingBegin;
                    form.RenderCompleted += form_OnRenderingEnd;
                    form.TickElapsed += new EventHandler(form_OnInsertBegin);
                    form.Closed += new EventHandler(form_Closed);
                    form.InitializeBrowser(target.Path);
                    // Blocks until the web dialog closes; the handlers subscribed above run during
                    // this call.
                    form.ShowDialog();
                    if (form.Insert)
                    {
                        this.Filename = form.Insert ? form.SavePath : null;
                    }
                    return;
                }
                catch (Exception)
                {
                    // Any failure while building or showing the web dialog is swallowed; the
                    // finally block still disposes it and closes this dialog.
                    return;
                }
                finally
                {
                    if (form != null) { form.Dispose(); }
                    Close();
                }
            }

        }

        void form_Closed(object sender, EventArgs e)
        {
            var owner = sender as Object3DWebDialog;
            if (timer != null) { timer.Stop(); }
            // Filename is the web dialog's SavePath only when it ended with Insert set; any other
            // close leaves null.
            Filename = owner != null && owner.Insert ? owner.SavePath : null;
        }

        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);
        }

        internal string Filename { get; set; }

        void form_OnInsertBegin(object sender, EventArgs e)
        {
            var owner = sender as Object3DWebDialog;
            if (owner != null)
            {
                // Example: a Cancel click sets the flag. The next tick sets AbortRendering true
                // and hides this dialog, and the tick after that sets it back to false because the
                // flag was cleared.
                owner.AbortRendering = CancelRedirect;
            }
            if (CancelRedirect)
            {
                Hide();
            }
            CancelRedirect = false;
        }

        void form_OnRenderingEnd(object sender, EventArgs e)
        {
            try
            {
                // The timer exists only after LoadCompleted; if RenderCompleted comes first, the
                // exception is caught and Hide is skipped too.
                timer.Stop();
                Hide();
            }
            catch
            { }
        }

        void form_OnRenderingBegin(object sender, EventArgs e)
        {
            // The timer is reused, and its Tick handler is removed before being added again, so
            // only one handler runs.
            if (timer == null) { timer = new System.Windows.Forms.Timer(); }
            // With 15000 ms, a page that renders within 15 seconds never shows the cancel dialog;
            // one taking 20 seconds shows it at 15 and hides it at 20.
            timer.Interval = 15000;
            timer.Tick -= timer_Tick;
            timer.Tick += new EventHandler(timer_Tick);
            timer.Start();
        }

        void timer_Tick(object sender, EventArgs e)
        {
            Application.DoEvents();
            Show();
            // Stopping here makes the timer fire once until the next LoadCompleted restarts it.
            timer.Stop();
        }
        #endregion

        #region EventHandler
        void CancelDialog_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (!closeRaised && CloseRequested != null) { closeRaised = true; CloseRequested(null, null); }
        }

        void CancelDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
        }
        #endregion

        #region Events
        internal EventHandler ActionCompleted;
        internal EventHandler CloseRequested;
        #endregion

    }
}
