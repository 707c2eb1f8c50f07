using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo.Threading;

namespace Torvolio.CyGUI
{
	/// <summary>
	/// This a dialog to display the progress of long-running tasks
	/// </summary>
	public class CyProgressDialog : Form
	{
		#region Private Members

		private Button btnAbort;
		private ProgressBar pbSubProgress;
		private ProgressBar pbOverallProgress;
		private Label lblOverallProgress;
		private Label lblSubProgress;
		private PathLabel pathSubProgress;
		private System.ComponentModel.IContainer components;
		private SharedProgressData m_Data;

		readonly ThreadSink m_Sink;
		readonly bool m_IsThreaded;

		/// <summary>
		/// Starts with both bars shown; HideControls sizes the form from this and m_IsThreaded.
		/// </summary>
		bool m_TwoBars = true;

		bool m_TwoText;

		/// <summary>
		/// Client height as designed, with all controls visible; the basis for every height in
		/// HideControls.
		/// </summary>
		int m_UnthreadedHeight;
		int m_BoxHeight;
		int m_CancelHeight;

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="CyProgressDialog"/> class.
		/// </summary>
		public CyProgressDialog()
		{
			// CalcHeights must run before HideControls, because it measures the designer layout
			// while every control is still in place.
			InitializeComponent();
			CalcHeights();
			HideControls();
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="CyProgressDialog"/> class with a threadsink instance.
		/// </summary>
		/// <param name="threadSink">The thread sink.</param>
		public CyProgressDialog(ThreadSink threadSink)
		{
			InitializeComponent();
			CalcHeights();
			m_Sink = threadSink;
			m_IsThreaded = true;
			HideControls();
		}

		#endregion

		#region Events And Delegates

		#region Delegates

		#endregion

		#region Event Handlers

		#endregion

		#endregion

		#region Disposes resources

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) components.Dispose();
			base.Dispose(disposing);
		}

		#endregion

		#region Interface Implementations

		#endregion

		#region Public Members

		/// <summary>
		/// Updates the overall progress.
		/// </summary>
		/// <param name="resetSub">resetSub</param>
		/// <returns>The new overall progress value.</returns>
		public int UpdateOverallProgress(bool resetSub)
		{
			// Pumps messages so the dialog repaints while the caller blocks the UI thread.
			Application.DoEvents();
			// While the overall bar is hidden, overall steps are shown as sub-bar steps.
			if (!pbOverallProgress.Visible)
				UpdateProgress();
			if (resetSub)
				pbSubProgress.Value = 0;
			// Increments and returns the new value, capped at Maximum. For example, Value 9 with
			// Maximum 10 returns 10, and further calls keep returning 10.
			return pbOverallProgress.Value < pbOverallProgress.Maximum ? pbOverallProgress.Value += 1 : pbOverallProgress.Value;
		}

		/// <summary>
		/// Update Progress Async 
		/// </summary>
		public void UpdateAsyncProgress()
		{
			if (m_Data != null)
			{
				// Values are assigned unchecked; values outside a bar's range make ProgressBar
				// throw.
				pbSubProgress.Value = m_Data.CurrentProgress;
				pbOverallProgress.Value = m_Data.OverallProgress;
			}
		}

		/// <summary>
		/// Updates the progress.
		/// </summary>
		/// <returns>The new sub progress value.</returns>
		public int UpdateProgress()
		{
			Application.DoEvents();
			return pbSubProgress.Value < SubMaximum ? pbSubProgress.Value += 1 : SubMaximum;
		}

		///<summary>
		///    Displays the window.
		///</summary>
		public void Show(IWin32Window owner)
		{
			// Owner is set only when owner is a Form; any other IWin32Window leaves it null.
			Owner = owner as Form;
			Show();
		}

		/// <summary>
		/// Show AbortButton.
		/// </summary>
		public void SetCancelButtonVisible()
		{
			// The height grows only on the first call, so repeated calls do not keep enlarging the
			// form.
			if (!btnAbort.Visible)
			{
				Height += m_CancelHeight;
				btnAbort.Visible = true;
			}
		}

		#endregion

		#region Internal Members

		#endregion

		#region Protected Members

		#endregion

		#region Private Members

		/// <summary>
		/// Called when [cancel click].
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
		void OnCancelClick(object sender, EventArgs e)
		{
			if (m_IsThreaded && m_Sink != null)
			{
				// Runs before CancelClicked and Close, so the sink has already been asked to abort
				// when handlers run.
				m_Sink.Abort(0); //Scheduled abort, do not force since its not visible during callback
			}
			if (CancelClicked != null)
				CancelClicked(sender, e);
			Close();
		}

		/// <summary>
		/// Called when [close].
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The <see cref="System.ComponentModel.CancelEventArgs"/> instance containing the event data.</param>
		void OnClose(object sender, CancelEventArgs e)
		{
			// Closing by any path also requests an abort, so a cancel click reaches Abort twice.
			if (m_Sink != null)
				m_Sink.Abort(0);
		}

		/// <summary>
		/// Shows/Hides the progress bars
		/// </summary>
		void HideControls()
		{
			lblSubProgress.Visible = m_TwoBars;
			pbSubProgress.Visible = m_TwoBars;
			btnAbort.Visible = m_IsThreaded;

			// Four layouts: subtract the sub-bar box when there is one bar, and the cancel strip
			// when unthreaded.
			if (m_TwoBars)
			{
				if (m_IsThreaded)
					ClientSize = new System.Drawing.Size(ClientSize.Width, m_UnthreadedHeight);
				else ClientSize = new System.Drawing.Size(ClientSize.Width, m_UnthreadedHeight - m_CancelHeight);
			}
			else
			{
				if (m_IsThreaded)
					ClientSize = new System.Drawing.Size(ClientSize.Width, m_UnthreadedHeight - m_BoxHeight);
				else ClientSize = new System.Drawing.Size(ClientSize.Width, m_UnthreadedHeight - m_BoxHeight - m_CancelHeight);
			}
		}

		/// <summary>
		/// Calculates heights.
		/// </summary>
		void CalcHeights()
		{
			m_UnthreadedHeight = ClientSize.Height;
			// Vertical space taken by the sub bar: the distance between the two bars' bottoms.
			m_BoxHeight = pbSubProgress.Bottom - pbOverallProgress.Bottom;
			m_CancelHeight = btnAbort.Bottom - pbSubProgress.Bottom;
		}

		#endregion

		#region Component Designer generated code

		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung.
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CyProgressDialog));
			this.btnAbort = new System.Windows.Forms.Button();
			this.lblOverallProgress = new System.Windows.Forms.Label();
			this.pbOverallProgress = new System.Windows.Forms.ProgressBar();
			this.pbSubProgress = new System.Windows.Forms.ProgressBar();
			this.lblSubProgress = new System.Windows.Forms.Label();
			this.pathSubProgress = new PathLabel();
			this.SuspendLayout();
			//
			//btnAbort
			//
			resources.ApplyResources(this.btnAbort, "btnAbort");
			this.btnAbort.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnAbort.Name = "btnAbort";
			this.btnAbort.Click += new System.EventHandler(this.OnCancelClick);
			//
			//lblOverallProgress
			//
			resources.ApplyResources(this.lblOverallProgress, "lblOverallProgress");
			this.lblOverallProgress.Name = "lblOverallProgress";
			//
			//pbOverallProgress
			//
			resources.ApplyResources(this.pbOverallProgress, "pbOverallProgress");
			this.pbOverallProgress.Name = "pbOverallProgress";
			//
			//pbSubProgress
			//
			resources.ApplyResources(this.pbSubProgress, "pbSubProgress");
			this.pbSubProgress.Name = "pbSubProgress";
			//
			//lblSubProgress
			//
			resources.ApplyResources(this.lblSubProgress, "lblSubProgress");
			this.lblSubProgress.Name = "lblSubProgress";
			//
			//pathSubProgress
			//
			resources.ApplyResources(this.pathSubProgress, "pathSubProgress");
			this.pathSubProgress.Name = "pathSubProgress";
			//
			//CyProgressDialog
			//
			resources.ApplyResources(this, "$this");
			this.ControlBox = false;
			this.Controls.Add(this.pathSubProgress);
			this.Controls.Add(this.lblSubProgress);
			this.Controls.Add(this.btnAbort);
			this.Controls.Add(this.lblOverallProgress);
			this.Controls.Add(this.pbOverallProgress);
			this.Controls.Add(this.pbSubProgress);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CyProgressDialog";
			this.ShowInTaskbar = false;
			this.Closing += new System.ComponentModel.CancelEventHandler(this.OnClose);
			this.ResumeLayout(false);
		}

		#endregion

		#region Public Properties

		///<summary>
		///    Returns or sets the maximum value of SubProgressBar.
		///</summary>
		public int SubMaximum
		{
			get
			{
				return pbSubProgress.Maximum;
			}
			set
			{
				pbSubProgress.Maximum = value;
			}
		}

		///<summary>
		///    Returns or sets the maximum value of OverallProgressBar.
		///</summary>
		public int OverallMaximum
		{
			get
			{
				return pbOverallProgress.Maximum;
			}
			set
			{
				pbOverallProgress.Maximum = value;
			}
		}

		///<summary>
		///    Returns or sets the value of subprogress bar.
		///</summary>
		public int SubValue
		{
			get
			{
				return pbSubProgress.Value;
			}
			set
			{
				try
				{
					// Values above Maximum are ignored. Negative values throw inside ProgressBar
					// and are swallowed by the catch.
					if (value <= pbSubProgress.Maximum)
						pbSubProgress.Value = value;
					Application.DoEvents();
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		///    Returns or sets the value of the overall progress bar.
		///</summary>
		public int OverallValue
		{
			get
			{
				return pbOverallProgress.Value;
			}
			set
			{
				try
				{
					if (value <= pbOverallProgress.Maximum)
						pbOverallProgress.Value = value;
					Application.DoEvents();
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// Gets or sets the overall text.
		/// </summary>
		/// <value>The overall text.</value>
		public string OverallText
		{
			get { return lblOverallProgress.Text; }
			set
			{
				try
				{
					lblOverallProgress.Text = value;
					Application.DoEvents();
				}
				catch(Exception)
				{}
			}
		}

		/// <summary>
		/// Gets or sets the sub text.
		/// </summary>
		/// <value>The sub text.</value>
		public string SubText
		{
			get { return lblSubProgress.Text; }
			set
			{
				try
				{
					// With the path label on, text goes to the PathLabel, but the getter still
					// reads lblSubProgress.
					if (m_TwoText)
					{
						pathSubProgress.Text = value;
					}
					else
					{
						lblSubProgress.Text = value;
					}
					Application.DoEvents();
				}
				catch(Exception)
				{}
			}
		}

		/// <summary>
		/// Shows both bars.
		/// </summary>
		/// <value><c>true</c> if [show both bars]; otherwise, <c>false</c>.</value>
		public bool ShowBothBars
		{
			set
			{
				// Re-runs the layout immediately, which resets Height and the abort button's
				// visibility.
				m_TwoBars = value;
				HideControls();
			}
		}

		/// <summary>
		/// Shows the sub path label.
		/// </summary>
		/// <value><c>true</c> if [show sub path label]; otherwise, <c>false</c>.</value>
		public bool ShowSubPathLabel
		{
			set
			{
				m_TwoText = value;
				// The two sub-text labels are mutually exclusive.
				lblSubProgress.Visible = !m_TwoText;
				pathSubProgress.Visible = m_TwoText;
			}
		}

		/// <summary>
		/// Sets the data.
		/// </summary>
		/// <value>The data.</value>
		public SharedProgressData Data
		{
			set
			{
				m_Data = value;
			}
		}

		#endregion

		#region Public Events

		/// <summary>
		/// Occurs when [cancel clicked].
		/// </summary>
		[Description("Occures after the user clicks on the abort button.")]
		public event EventHandler CancelClicked;
		#endregion
	}
}
