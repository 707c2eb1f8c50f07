/*
 * Shows the running log of a calculation that runs on a BackgroundWorker, which starts shortly
 * after the form loads. Load wires up the worker and a 500 ms timer that fires once; the tick
 * starts the worker. DoWork then builds a PsiFemCalcRunner and hands it this form, the view, the
 * element and the worker. Progress reports and the public Write/Writeln helpers add text both to
 * the list box and to protocolLines, so protocolLines keeps the full log while layout may trim the
 * list box. On completion a message reports error, cancellation or success, and only success
 * closes the form with OK.
 */
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Mesh;
using Brivelin.PlugIns.PsiTherm.Resources;
using Infragistics.Win.Misc;
using DraraLio;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Application = System.Windows.Forms.Application;

namespace Brivelin.PlugIns.PsiTherm.Forms
{
	public class PsiThermCalcProtocol : Form
	{
		/// <summary>
		/// When set, each layout pass drops the older half of the list box entries, while
		/// protocolLines keeps them all.
		/// </summary>
		private bool bShInteraktiv = false;

		/// <summary>
		/// Sets btnStart visibility on layout; it is reached through ButtonContinueShow.
		/// </summary>
		private bool bRenewContinueButton = false;

		/// <summary>
		/// Sets btnContinue visibility on layout; it is reached through ButtonBreakShow.
		/// </summary>
		private bool bRenewBreakOffButton = false;

		private IView Doc;

		private PsiDetailElement parentElement;

		internal PsiFemCalcRunner CalculatePsiThermResults;

		private BackgroundWorker workerAccess;

		private DoWorkEventArgs e_HP;

		private IContainer components = null;

		private List<string> protocolLines = new List<string>();

		private ListBox lstProtocol;

		private UltraButton btnStart;

		private UltraButton btnContinue;

		private Timer timer1;

		public PsiThermCalcProtocol()
		{
			this.InitializeComponent();
			this.lstProtocol.ScrollAlwaysVisible = false;
			this.StartPosition = FormStartPosition.CenterParent;
		}

		public PsiThermCalcProtocol(PsiDetailElement parentDetail, IView currentView)
			: this()
		{
			this.parentElement = parentDetail;
			this.Doc = currentView;
		}

		public BackgroundWorker Worker
		{
			get
			{
				return this.workerAccess;
			}
		}

		/// <summary>
		/// Any exception from RunCalculation is passed on, so RunWorkerCompleted then sees it as
		/// its error; the result flag is discarded.
		/// </summary>
		private void WorkerAccess_DoWork(object sender, DoWorkEventArgs e)
		{
			try
			{
				bool result = this.RunCalculation(e, sender as BackgroundWorker);
			}
			catch
			{
				throw;
			}
		}

		/// <summary>
		/// Only the two descriptions the calculation sends its protocol text with (new line, append
		/// to the last line) are logged; every other report is ignored.
		/// </summary>
		private void WorkerAccess_ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			Mesh2DEventArgs mesh2DEventArg = e.UserState as Mesh2DEventArgs;
			if (mesh2DEventArg != null)
			{
				string description = mesh2DEventArg.description;
				if (description == A.ZT.L(45289))
				{
					this.Writeln(mesh2DEventArg.data as string, false);
					return;
				}
				else if (description != A.ZT.L(45304))
				{
					return;
				}
				this.Write(mesh2DEventArg.data as string, false);
			}
		}

		/// <summary>
		/// Logs only multiples of 100 above 1. For example, 200 gives a line made of a newline,
		/// "200" and the hint text, while 150 and 0 log nothing. If data is not an int, the cast
		/// throws and the empty catch swallows it.
		/// </summary>
		private void WriteMeFemProgress(MeFemEventArgs meFemEventArg)
		{
			try
			{
				string str = ResourceHelper.GetString("ElementStrings_Hints_14");
				int innerProperty = (int)meFemEventArg.data;
				if (innerProperty % 100 == 0 && innerProperty > 1)
				{
					string str1 = "\n" + innerProperty.ToString() + str;
					this.Writeln(str1, true);
				}
			}
			catch
			{
			}
		}

		private void WorkerAccess_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			// The error is the exception rethrown from DoWork. After an error or a cancel the form
			// stays open, with btnStart enabled so the user can close it.
			if (e.Error != null)
			{
				DialogResult dialogResult = MessageBox.Show(Strings.strFEMCalc87 + e.Error.Message);
			}
			else
			{
				if (e.Cancelled)
				{
					DialogResult dialogResult1 = MessageBox.Show(Strings.strFEMCalc88);
				}
				else
				{
					DialogResult dialogResult2 = MessageBox.Show(Strings.strFEMCalc89);
					base.DialogResult = DialogResult.OK;
					base.Close();
				}
			}
			this.btnContinue.Enabled = false;
			this.btnStart.Enabled = true;
		}

		private bool RunCalculation(DoWorkEventArgs e, BackgroundWorker worker)
		{
			this.e_HP = e;
			try
			{
				this.CalculatePsiThermResults = new PsiFemCalcRunner(this, this.Doc, this.parentElement, worker, e);
				if (this.CalculatePsiThermResults != null)
				{
					if (!this.CalculatePsiThermResults.NewCalcPsiProceed())
					{
						return false;
					}
					return true;
				}
				else
				{
					return false;
				}
			}
			catch
			{
				throw;
			}
		}

		private void PsiThermCalcProtocol_Load(object sender, EventArgs e)
		{
			// Without a parent element no worker is created, so no calculation runs.
			if (this.parentElement != null)
			{
				this.btnContinue.Enabled = true;
				this.btnStart.Enabled = false;
				this.workerAccess = new BackgroundWorker()
				{
					WorkerReportsProgress = true,
					WorkerSupportsCancellation = true
				};
				this.workerAccess.DoWork += new DoWorkEventHandler(this.WorkerAccess_DoWork);
				this.workerAccess.ProgressChanged += new ProgressChangedEventHandler(this.WorkerAccess_ProgressChanged);
				this.workerAccess.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this.WorkerAccess_RunWorkerCompleted);
				// The tick comes only after Load returns, and it stops the timer, so the worker is
				// started exactly once.
				this.timer1.Interval = 500;
				this.timer1.Start();
			}
		}

		private void timer1_Tick(object sender, EventArgs e)
		{
			this.timer1.Stop();
			this.workerAccess.RunWorkerAsync();
		}

		private void PsiThermCalcProtocol_Layout(object sender, LayoutEventArgs e)
		{
			this.btnContinue.Visible = this.bRenewBreakOffButton;
			this.btnStart.Visible = this.bRenewContinueButton;
			if (this.bShInteraktiv)
			{
				// Removes the first count/2 items: 7 entries lose 3 and keep 4. With 2 or fewer
				// entries nothing is removed.
				int count = this.lstProtocol.Items.Count;
				if (count > 2)
				{
					int removeCount = count / 2;
					for (int i = 0; i < removeCount; i++)
					{
						this.lstProtocol.Items.RemoveAt(0);
					}
				}
			}
		}

		/// <summary>
		/// Wired to btnStart. It disposes the worker first, and DialogResult is set after Close.
		/// </summary>
		private void btOK_Click(object sender, EventArgs e)
		{
			if (this.workerAccess != null)
			{
				this.workerAccess.Dispose();
			}
			base.Close();
			base.DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Wired to btnContinue. CancelAsync only requests cancellation, and the form closes with
		/// Abort whether or not the worker has stopped. With no worker the click does nothing.
		/// </summary>
		private void btAbbruch_Click(object sender, EventArgs e)
		{
			if (this.workerAccess != null)
			{
				if (this.workerAccess != null)
				{
					this.workerAccess.CancelAsync();
				}
				base.Close();
				base.DialogResult = DialogResult.Abort;
			}
		}

		/// <summary>
		/// Reads the list box rather than protocolLines, so entries trimmed during interactive
		/// layout are missing; non-string items are skipped.
		/// </summary>
		public List<string> GetProtoLines()
		{
			List<string> strs = new List<string>();
			for (int i = 0; i < this.lstProtocol.Items.Count; i++)
			{
				string item = this.lstProtocol.Items[i] as string;
				if (item != null)
				{
					strs.Add(item);
				}
			}
			return strs;
		}

		/// <summary>
		/// Adds the line to both the list box and protocolLines. With doEvents set it pumps pending
		/// messages, so the new line can paint while the caller keeps the UI thread busy.
		/// </summary>
		public void Writeln(string s, bool doEvents = true)
		{
			this.lstProtocol.Items.Add(s);
			this.protocolLines.Add(s);
			if (doEvents)
			{
				Application.DoEvents();
			}
		}

		/// <summary>
		/// Logs the resource string found for strKey and pumps messages the same way Writeln does.
		/// </summary>
		public void ResWrLn(string s, string strKey, bool doEvents = true)
		{
			string str = ResourceHelper.GetString(strKey);
			this.lstProtocol.Items.Add(str);
			this.protocolLines.Add(str);
			if (doEvents)
			{
				Application.DoEvents();
			}
		}

		public void ResWrLn(string s, string strKey, string strAdd1, bool doEvents = true)
		{
			string str = ResourceHelper.GetString(strKey) + strAdd1;
			this.lstProtocol.Items.Add(str);
			this.protocolLines.Add(str);
			if (doEvents)
			{
				Application.DoEvents();
			}
		}

		/// <summary>
		/// Appends to the last entry of each list separately, because trimming can make their
		/// lengths differ; an empty list gets nothing.
		/// </summary>
		public void Write(string s, bool doEvents = true)
		{
			int count = this.lstProtocol.Items.Count - 1;
			if (count >= 0)
			{
				object item = this.lstProtocol.Items[count];
				this.lstProtocol.Items[count] = string.Concat((item != null ? item.ToString() : null), s);
			}
			count = this.protocolLines.Count - 1;
			if (count >= 0)
			{
				List<string> strs = this.protocolLines;
				strs[count] = string.Concat(strs[count], s);
			}
			if (doEvents)
			{
				Application.DoEvents();
			}
		}

		public void ResWr(string comment, string strKey)
		{
			this.Write(ResourceHelper.GetString(strKey), true);
		}

		/// <summary>
		/// Rebuilds the list box from the full protocolLines and selects the last line, which
		/// scrolls it into view.
		/// </summary>
		public void FillListView()
		{
			this.lstProtocol.Items.Clear();
			this.lstProtocol.ScrollAlwaysVisible = true;
			foreach (string line in this.protocolLines)
			{
				this.lstProtocol.Items.Add(line);
			}
			int count = this.lstProtocol.Items.Count - 1;
			this.lstProtocol.SelectedIndex = count;
		}

		/// <summary>
		/// Sets btnStart.Enabled; btnStart is the button wired to btOK_Click.
		/// </summary>
		public void EnableButtonContinue(bool enable)
		{
			this.btnStart.Enabled = enable;
		}

		/// <summary>
		/// Returns the live list, so callers see lines added later, and any change they make alters
		/// the log.
		/// </summary>
		public List<string> Lines
		{
			get
			{
				return this.protocolLines;
			}
		}

		public bool ButtonContinueShow
		{
			get
			{
				return this.bRenewContinueButton;
			}
			set
			{
				this.bRenewContinueButton = value;
			}
		}

		public bool ButtonBreakShow
		{
			get
			{
				return this.bRenewBreakOffButton;
			}
			set
			{
				this.bRenewBreakOffButton = value;
			}
		}

		public bool ShowInteractiv
		{
			get
			{
				return this.bShInteraktiv;
			}
			set
			{
				this.bShInteraktiv = value;
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (this.components != null)
				{
					this.components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new Container();
			System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(PsiThermCalcProtocol));
			Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
			this.lstProtocol = new ListBox();
			this.btnStart = new UltraButton();
			this.btnContinue = new UltraButton();
			this.timer1 = new Timer(this.components);
			base.SuspendLayout();
			// 
			// lstProtocol
			// 
			componentResourceManager.ApplyResources(this.lstProtocol, "lstProtocol");
			this.lstProtocol.FormattingEnabled = true;
			this.lstProtocol.Name = "lstProtocol";
			componentResourceManager.ApplyResources(this.btnStart, "btnStart");
			this.btnStart.Name = "btnStart";
			this.btnStart.Click += new EventHandler(this.btOK_Click);
			appearance.AlphaLevel = 74;
			appearance.BackColor = System.Drawing.Color.Blue;
			appearance.ForegroundAlpha = Infragistics.Win.Alpha.Opaque;
			this.btnContinue.Appearance = appearance;
			componentResourceManager.ApplyResources(this.btnContinue, "btnContinue");
			this.btnContinue.Name = "btnContinue";
			this.btnContinue.Click += new EventHandler(this.btAbbruch_Click);
			this.timer1.Tick += new EventHandler(this.timer1_Tick);
			componentResourceManager.ApplyResources(this, "$this");
			base.AutoScaleMode = AutoScaleMode.Font;
			base.Controls.Add(this.btnContinue);
			base.Controls.Add(this.btnStart);
			base.Controls.Add(this.lstProtocol);
			base.FormBorderStyle = FormBorderStyle.FixedToolWindow;
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			this.Name = "PsiThermCalcProtocol";
			base.Load += new EventHandler(this.PsiThermCalcProtocol_Load);
			base.Layout += new LayoutEventHandler(this.PsiThermCalcProtocol_Layout);
			base.ResumeLayout(false);
		}
	}
}
