/*
 * Shows a dialog that lists update components from UpdateManager.UpdateInformation, filtered by a
 * DialogScenario. Depending on the scenario, the user either ticks new components to download,
 * watches running download jobs, or picks a finished download to install. OnInitDialog fills the
 * list and starts the one-second timer for the status and install views. Each timer tick copies
 * job progress into the items and, once every listed item is installable, switches the dialog to
 * the install view. Tooltip images are downloaded one at a time through a single WebClient, with a
 * queue for the rest, and are kept in temp files that are deleted when the list is rebuilt or the
 * dialog is disposed.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Net;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Bits;
using Torvolio.PrilaZo.Update;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolTip;

namespace Torvolio.CyCore.Update
{
	public class CommonInfoDialog : CyDialog
	{
		#region public enum DialogScenario
		/// <summary>
		/// The scenario chooses which categories and statuses are listed, the title and hint texts,
		/// whether items show checkboxes, and whether the progress timer runs.
		/// </summary>
		public enum DialogScenario
		{
			NewUpdatesAvailable = 0,
			NewAddOnsAvailable = 1,
			NewPlugInsAvailable = 2,
			ShowUpdateStatus = 3,
			NewDownloadsInstallable = 4,
			// no dialog of its own: the update tray shows the downloads in progress as ShowUpdateStatus
			OldDownloadsInstallable = 5
		}
		#endregion


		#region private Fields
		private Label lblDesc;
		private CommonInfoListBox infoListBox;
		private Label lblHint;
		private UltraToolTipManager ttManager;
		private CyLinkLabel lnkMoreInfo;
		private ContextMenuStrip contextMenu;
		private ToolStripMenuItem toolMenuSuspend;
		private ToolStripMenuItem toolMenuResume;
		private ToolStripMenuItem toolMenuRemove;
		private Timer updateTimer;

		private IContainer components;

		/// <summary>
		/// Index of the item whose tooltip is showing, or -1 when none is. Resetting it to -1 lets
		/// the same item show its tooltip again after the mouse leaves or clicks.
		/// </summary>
		private Int32 lastToolTipItemIndex = -1;
		private readonly WebClient webClient;

		private DialogScenario dialogScenario;

		/// <summary>
		/// Items whose tooltip URL is waiting because the WebClient was busy.
		/// OnToolTipDownloadCompleted starts the next one each time a download finishes.
		/// </summary>
		private readonly List<CommonInfoListBoxItem> pendingToolTipRequests;
		/// <summary>
		/// Stays null unless OK was pressed in the install view and an installable item was
		/// confirmed.
		/// </summary>
		private String installNowId = null;

		/// <summary>
		/// Set by a right-click in the status view and read by the suspend, resume and remove menu
		/// handlers. Both stay null when the click did not hit a job that can be changed.
		/// </summary>
		private CommonInfoListBoxItem contextMenuItem;
		private BitsJob contextMenuJob;
		#endregion

		#region Constructor
		public CommonInfoDialog() : this(DialogScenario.NewUpdatesAvailable)
		{
		}

		/// <summary>
		/// InitializeComponent has to run first, because InitDialogController writes to the labels,
		/// list box and timer it creates. The list is not filled here; OnInitDialog fills it.
		/// </summary>
		public CommonInfoDialog(DialogScenario dialogScenario)
			: base(DialogCreateFlags.HidePlaces)
		{
			pendingToolTipRequests = new List<CommonInfoListBoxItem>();
			InitializeComponent();

			this.dialogScenario = dialogScenario;
			InitDialogController();
			this.initiallyFocusedControl = infoListBox;

			webClient = new WebClient();
			webClient.DownloadFileCompleted += this.OnToolTipDownloadCompleted;
		}
		#endregion

		#region Destructor
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing)
				{
					// Unhooking first means no completion callback can touch items or files once
					// their tooltip resources are released.
					webClient.DownloadFileCompleted -= OnToolTipDownloadCompleted;
					ReleaseToolTipResources();
					webClient.Dispose();
				}
				if (disposing && (components != null))
					components.Dispose();
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
		#endregion

		#region Events
		protected override void OnInitDialog(Object sender, CyInitDialogEventArgs e)
		{
			base.OnInitDialog(sender, e);

			// Selecting index 0 raises OnSelectedIndexChanged, which sets the more-info link and,
			// in the install view, the hint text for that item.
			infoListBox.Items.Clear();
			FillInfoListBox();
			if (infoListBox.Items.Count > 0)
			{
				infoListBox.SelectedIndex = 0;
			}

			// The checkbox scenarios of new components keep the timer off, as set up in
			// InitDialogController; the status and download views follow the jobs.
			if ((dialogScenario != DialogScenario.NewUpdatesAvailable) &&
				(dialogScenario != DialogScenario.NewAddOnsAvailable) &&
				(dialogScenario != DialogScenario.NewPlugInsAvailable))
			{
				updateTimer.Start();
			}
		}

		protected override void OnFinishingDialog(Object sender, CyFinishDialogEventArgs e)
		{
			// Only OK changes update state. Other results skip straight to stopping the tooltip
			// download.
			if (e.Result == DialogResult.OK)
			{
				this.installNowId = null;
				if (this.dialogScenario == DialogScenario.NewDownloadsInstallable)
				{
					UpdateInfo installNowInfo = null;
					CommonInfoListBoxItem selectedItem = infoListBox.SelectedItem as CommonInfoListBoxItem;
					if (selectedItem != null)
					{
						// Choosing the item to install: the selected item is used when it is
						// installable; otherwise the first installable item in list order is used;
						// otherwise nothing is installed.
						UpdateInfo selectedInfo = selectedItem.CommonInfo as UpdateInfo;
						if ((selectedInfo != null) && selectedInfo.Status.DownloadInstallable)
						{
							installNowInfo = selectedInfo;
						}
					}
					if (installNowInfo == null)
					{
						foreach (CommonInfoListBoxItem item in infoListBox.Items)
						{
							if (item == null) continue;
							UpdateInfo info = item.CommonInfo as UpdateInfo;
							if ((info != null) && info.Status.DownloadInstallable)
							{
								installNowInfo = info;
								break;
							}
						}
					}

					if (installNowInfo != null)
					{
						this.installNowId = installNowInfo.UniqueStatusID;
						UpdateStatusType previousStatus = installNowInfo.Status.UpdateStatus;
						// The status is set before the user confirms the exit and restored when the
						// user declines. Cancelling keeps the dialog open with the timer still running.
						installNowInfo.Status.UpdateStatus = UpdateStatusType.InstallationRequested;

						if (installNowInfo.ShutDownAppToInstall)
						{
							if (MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString("msgWarningApplicationExit"),
								ResourceHelper.GetString("strUpdateManager"), MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.Cancel)
							{
								installNowInfo.Status.UpdateStatus = previousStatus;
								this.installNowId = null;
								e.Cancel = true;
								return;
							}
						}
					}

					// Reached whether or not an item was found. The caller reads InstallNowId
					// after the dialog closes.
					updateTimer.Stop();
				}
				else
				{
					updateTimer.Stop();
					// This only marks items in the three new-component views. In the status view
					// nothing is marked, but the status is still written and confirmed downloads
					// are still started.
					SetRequestedStatusForSelectedItems();
					// Saves the DownloadRequested flags just set and starts the download of the
					// confirmed components.
					UpdateManager.WriteUpdateStatus();
					UpdateManager.DownloadConfirmedComponents();
				}
			}

			if (!e.Cancel)
			{
				try
				{
					// The handler is removed before CancelAsync, so the cancelled transfer does
					// not start a queued request or load an image. A WebException here is ignored;
					// anything else is logged.
					webClient.DownloadFileCompleted -= OnToolTipDownloadCompleted;
					if (webClient.IsBusy)
					{
						webClient.CancelAsync();
					}
				}
				catch (WebException)
				{
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
			}
		}

		/// <summary>
		/// Unique status ID of the update chosen for installation in the install view, or null when
		/// there is none.
		/// </summary>
		public String InstallNowId
		{
			get
			{
				return installNowId;
			}
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Sets initial GUI elements depending on Dialog scenario
		/// </summary>
		private void InitDialogController()
		{
			// Resets to the defaults used by the new-component views (checkboxes on, timer off, no
			// link) before the switch changes them. The timer tick also calls this method again
			// after changing the scenario.
			lnkMoreInfo.SetLink(String.Empty);
			lnkMoreInfo.Enabled = false;
			infoListBox.ShowCheckBoxes = true;
			updateTimer.Enabled = false;

			switch (this.dialogScenario)
			{
				case DialogScenario.NewUpdatesAvailable:
					this.Text = ResourceHelper.GetString("strNewUpdatesAvailableTitle");
					lblDesc.Text = ResourceHelper.GetString("strNewComponentsAvailableText");
					lblHint.Text = ResourceHelper.GetString("strNewComponentsAvailableHint");
					break;

				case DialogScenario.NewAddOnsAvailable:
					this.Text = ResourceHelper.GetString("strNewAddOnsAvailableTitle");
					lblDesc.Text = ResourceHelper.GetString("strNewComponentsAvailableText");
					lblHint.Text = ResourceHelper.GetString("strNewComponentsAvailableHint");
					break;

				case DialogScenario.NewPlugInsAvailable:
					this.Text = ResourceHelper.GetString("strNewPlugInsAvailableTitle");
					lblDesc.Text = ResourceHelper.GetString("strNewComponentsAvailableText");
					lblHint.Text = ResourceHelper.GetString("strNewComponentsAvailableHint");
					break;

				case DialogScenario.ShowUpdateStatus:
					this.Text = ResourceHelper.GetString("strShowUpdateStatusTitle");
					lblDesc.Text = ResourceHelper.GetString("strShowUpdateStatusText");
					lblHint.Text = ResourceHelper.GetString("strShowUpdateStatusHint");
					infoListBox.ShowCheckBoxes = false;
					updateTimer.Enabled = true;
					break;

				case DialogScenario.NewDownloadsInstallable:
					this.Text = ResourceHelper.GetString("strNewDownloadsInstallableTitle");
					lblDesc.Text = ResourceHelper.GetString("strNewComponentsAvailableText");
					lblHint.Text = ResourceHelper.GetString("strNewDownloadsInstallableHint");
					infoListBox.ShowCheckBoxes = false;
					break;
			}
		}

		private void FillInfoListBox()
		{
			// Each new-component view keeps a single category type: Core, AddOns or PlugIns. The
			// status and install views go through every category.
			foreach (UpdateCategory category in UpdateManager.UpdateInformation.Categories)
			{
				if (this.dialogScenario == DialogScenario.NewUpdatesAvailable && category.CategoryType != UpdateCategoryType.Core)
					continue;
				if (this.dialogScenario == DialogScenario.NewAddOnsAvailable && category.CategoryType != UpdateCategoryType.AddOns)
					continue;
				if (this.dialogScenario == DialogScenario.NewPlugInsAvailable && category.CategoryType != UpdateCategoryType.PlugIns)
					continue;

				foreach (UpdateInfo info in category.Infos)
				{
					// In the new-components view, a Core entry is listed only when it updates a
					// component that is already installed.
					if ((category.CategoryType == UpdateCategoryType.Core) &&
						(this.dialogScenario != DialogScenario.ShowUpdateStatus) &&
						(this.dialogScenario != DialogScenario.NewDownloadsInstallable) &&
						(!info.IsUpdateOfInstalledComponent))
					{
						continue;
					}

					if (this.dialogScenario == DialogScenario.NewUpdatesAvailable ||
						this.dialogScenario == DialogScenario.NewAddOnsAvailable ||
						this.dialogScenario == DialogScenario.NewPlugInsAvailable)
					{
						if (info.Status.UpdateStatus != UpdateStatusType.None)
							continue;
					}

					switch (this.dialogScenario)
					{
						case DialogScenario.NewUpdatesAvailable:
						case DialogScenario.NewAddOnsAvailable:
						case DialogScenario.NewPlugInsAvailable:
							if (info.Status.UpdateStatus != UpdateStatusType.None)
								continue;
							break;
						case DialogScenario.ShowUpdateStatus:
							if (!info.Status.UpdateStatusAvailable)
								continue;
							break;
						case DialogScenario.NewDownloadsInstallable:
							if (!info.Status.DownloadInstallable)
								continue;
							break;
					}

					// Items start ticked, so confirming without changes requests every listed
					// component.
					var item = new CommonInfoListBoxItem(info);
					item.ItemChecked = true;

					try
					{
						if (!String.IsNullOrEmpty(item.CommonInfo.ToolTipURL))
						{
							// Path.GetTempFileName creates an empty file right away. It is deleted
							// by DeleteToolTipFile when the list is rebuilt or disposed.
							item.ToolTipFile = Path.GetTempFileName();
							// A WebClient runs only one transfer at a time, so further URLs are
							// queued while one is running.
							if (webClient.IsBusy)
							{
								pendingToolTipRequests.Add(item);
							}
							else
							{
								webClient.DownloadFileAsync(new Uri(item.CommonInfo.ToolTipURL, UriKind.Absolute), item.ToolTipFile, item);
							}
						}

						if (dialogScenario == DialogScenario.ShowUpdateStatus)
						{
							BitsJob job = UpdateManager.GetDownloadJob(info.UniqueStatusID);
							if (job != null)
							{
								item.SuspendedDownload = (job.State == JobState.Suspended);
							}
						}
					}
					catch (Exception ex)
					{
						// When a tooltip or job lookup fails, the error is logged and the item is
						// still added, just without that data.
						Logging.Log(this, ex);
					}

					infoListBox.Items.Add(item);
				}
			}
		}

		private void SetRequestedStatusForSelectedItems()
		{
			if ((this.dialogScenario == DialogScenario.NewUpdatesAvailable) ||
				(this.dialogScenario == DialogScenario.NewAddOnsAvailable) ||
				(this.dialogScenario == DialogScenario.NewPlugInsAvailable))
			{
				foreach (CommonInfoListBoxItem item in infoListBox.Items)
				{
					if (item == null) continue;
					UpdateInfo info = item.CommonInfo as UpdateInfo;
					if (info == null) continue;

					// Only ticked items that have no status yet become DownloadRequested. Items
					// that already have a status are left as they are.
					if (info.Status.UpdateStatus == UpdateStatusType.None && item.ItemChecked)
					{
						info.Status.UpdateStatus = UpdateStatusType.DownloadRequested;
					}
				}
			}
		}

		private void HideCurrentToolTip()
		{
			ttManager.HideToolTip();

			// Disabling the tooltip for the form stops it from reappearing until
			// OnMouseHoverInfoListBox enables it for another item.
			ttManager.GetUltraToolTip(this).Enabled = DefaultableBoolean.False;
			lastToolTipItemIndex = -1;
		}

		private void ReleaseToolTipResources()
		{
			// The queue is cleared first so that no completion callback starts a download into a
			// file that is about to be deleted.
			pendingToolTipRequests.Clear();
			foreach (CommonInfoListBoxItem item in infoListBox.Items)
			{
				if (item == null) continue;
				if (item.ToolTipImage != null)
				{
					// Image.FromFile keeps its file locked until the image is disposed, so
					// disposal has to come before DeleteToolTipFile.
					item.ToolTipImage.Dispose();
					item.ToolTipImage = null;
				}
				DeleteToolTipFile(item);
			}
		}

		private static void DeleteToolTipFile(CommonInfoListBoxItem item)
		{
			// Delete failures are ignored because the file is only a temporary tooltip image.
			if (String.IsNullOrEmpty(item.ToolTipFile))
				return;
			try
			{
				File.Delete(item.ToolTipFile);
			}
			catch (IOException)
			{
			}
			catch (UnauthorizedAccessException)
			{
			}
		}

		/// <summary>
		/// Returns true only when every listed UpdateInfo is DownloadInstallable, and false as soon
		/// as one is not. Items holding other info types are skipped, and an empty list yields
		/// true. For example, with three items where one is still downloading, the result is false.
		/// </summary>
		private Boolean AllInstallableUpdateInfosInstallableJobsFinished()
		{
			foreach (CommonInfoListBoxItem item in infoListBox.Items)
			{
				if (item == null) continue;
				UpdateInfo info = item.CommonInfo as UpdateInfo;
				if (info == null)
					continue;

				if (!info.Status.DownloadInstallable)
				{
					return false;
				}
			}
			return true;
		}
		#endregion

		#region UI Events
		private void OnSelectedIndexChanged(Object sender, EventArgs e)
		{
			CommonInfoListBoxItem selectedItem = infoListBox.SelectedItem as CommonInfoListBoxItem;
			if (selectedItem == null)
				return;
			UpdateInfo selectedInfo =selectedItem.CommonInfo as UpdateInfo;

			// In the install view, the hint tells whether installing the selected item needs the
			// application to shut down.
			if ((this.dialogScenario == DialogScenario.NewDownloadsInstallable) && (selectedInfo !=null))
			{
				if (selectedInfo.ShutDownAppToInstall)
				{
					lblHint.Text = ResourceHelper.GetString("strNewDownloadsInstallableHint");
				}
				else
				{
					lblHint.Text = ResourceHelper.GetString("strNewDownloadsInstallableHintNoShutDown");
				}
			}

			if (String.IsNullOrEmpty(selectedItem.CommonInfo.MoreInfoURL))
			{
				lnkMoreInfo.SetLink(String.Empty);
				lnkMoreInfo.Enabled = false;
				return;
			}

			lnkMoreInfo.SetLink(selectedItem.CommonInfo.MoreInfoURL);
			lnkMoreInfo.Enabled = true;
		}

		private void OnToolTipDownloadCompleted(Object sender, AsyncCompletedEventArgs e)
		{
			// The error is logged but the queue below still moves on, so one failed URL does not
			// hold up the others.
			if (e.Error != null)
			{
				Logging.Log(this, e.Error);
			}

			var item = e.UserState as CommonInfoListBoxItem;
			if ((item != null) && !infoListBox.Items.Contains(item))
			{
				// The list was rebuilt while this download ran, so its file is no longer used.
				DeleteToolTipFile(item);
				item = null;
			}
			// Cancelled or failed downloads leave ToolTipImage null, and hovering over that item
			// then shows nothing.
			if ((item != null) && (e.Error == null))
			{
				try
				{
					if (File.Exists(item.ToolTipFile))
					{
						item.ToolTipImage = Image.FromFile(item.ToolTipFile);
					}
				}
				catch (Exception)
				{
					item.ToolTipImage = null;
				}
			}

			// Pending Tooltips?
			if (pendingToolTipRequests.Count > 0)
			{
				// The most recently queued request is started first. It is removed from the queue
				// only after DownloadFileAsync accepted it.
				Int32 pendingIdx = pendingToolTipRequests.Count - 1;
				try
				{
					CommonInfoListBoxItem pendingItem = pendingToolTipRequests[pendingIdx];
					webClient.DownloadFileAsync(new Uri(pendingItem.CommonInfo.ToolTipURL, UriKind.Absolute), pendingItem.ToolTipFile, pendingItem);
					pendingToolTipRequests.RemoveAt(pendingIdx);
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
			}
		}

		private void OnMouseHoverInfoListBox(Object sender, EventArgs e)
		{
			// The cursor position is turned into list coordinates, and IndexFromPoint returns a
			// negative index when no item is under the cursor.
			Int32 currentItemIndex = infoListBox.IndexFromPoint(infoListBox.PointToClient(Cursor.Position));
			if ((currentItemIndex >= 0 && currentItemIndex < infoListBox.Items.Count) &&
				(currentItemIndex != lastToolTipItemIndex))
			{
				CommonInfoListBoxItem item = infoListBox.Items[currentItemIndex] as CommonInfoListBoxItem;
				if ((item != null) && (item.ToolTipImage != null))
				{
					// Show new Tooltips only for new items
					UltraToolTipInfo tipInfo = ttManager.GetUltraToolTip(this);
					tipInfo.Appearance.Image = item.ToolTipImage;
					tipInfo.ToolTipImage = ToolTipImage.Custom;
					tipInfo.Enabled = DefaultableBoolean.True;
					ttManager.ShowToolTip(this);
					lastToolTipItemIndex = currentItemIndex;
				}
			}
		}

		private void OnMouseLeaveInfoListBox(Object sender, EventArgs e)
		{
			HideCurrentToolTip();
		}

		private void OnMouseDownInfoListBox(Object sender, MouseEventArgs e)
		{
			HideCurrentToolTip();

			// The job menu is only offered for right-clicks in the status view. Any other click
			// just hides the tooltip.
			if ((e.Button != MouseButtons.Right) || (dialogScenario != DialogScenario.ShowUpdateStatus))
			{
				return;
			}

			// Cleared first so that an earlier right-click's item or job can't be reused when this
			// click hits nothing usable.
			contextMenuItem = null;
			contextMenuJob = null;

			Int32 itemIndex = infoListBox.IndexFromPoint(e.Location);
			if ((itemIndex < 0) || (itemIndex >= infoListBox.Items.Count))
			{
				return;
			}

			contextMenuItem = infoListBox.Items[itemIndex] as CommonInfoListBoxItem;
			if (contextMenuItem == null)
			{
				return;
			}

			UpdateInfo info = contextMenuItem.CommonInfo as UpdateInfo;
			if (info == null)
			{
				return;
			}

			contextMenuJob = UpdateManager.GetDownloadJob(info.UniqueStatusID);
			if (contextMenuJob == null)
			{
				return;
			}
			// No menu is shown for jobs that are finished, failed, cancelled or already resuming.
			if ((contextMenuJob.State == JobState.Cancelled) ||
				(contextMenuJob.State == JobState.Error) ||
				(contextMenuJob.State == JobState.Transferred) ||
				(contextMenuJob.State == JobState.Resuming) ||
				(contextMenuJob.State == JobState.TransientError))
			{
				return;
			}

			// Suspend appears only for queued jobs and Resume only for suspended ones, so a
			// transferring job shows neither.
			toolMenuSuspend.Visible = (contextMenuJob.State == JobState.Queued);
			toolMenuResume.Visible = (contextMenuJob.State == JobState.Suspended);

			contextMenu.Show(infoListBox, e.Location);
		}

		private void On_MenuSuspendClick(Object sender, EventArgs e)
		{
			if (contextMenuJob == null)
				return;

			contextMenuJob.Suspend();
			if (contextMenuItem != null)
			{
				// The flag is set right away so the owner-drawn item is repainted without waiting
				// for the timer.
				contextMenuItem.SuspendedDownload = true;
				infoListBox.Invalidate();
			}
		}

		private void On_MenuResumeClick(Object sender, EventArgs e)
		{
			if (contextMenuJob == null)
				return;

			contextMenuJob.Resume();
			if (contextMenuItem != null)
			{
				contextMenuItem.SuspendedDownload = false;
				infoListBox.Invalidate();
			}
		}

		private void On_MenuRemoveClick(Object sender, EventArgs e)
		{
			if ((contextMenuJob == null) || (contextMenuItem == null))
				return;

			UpdateInfo info = contextMenuItem.CommonInfo as UpdateInfo;
			if (info == null)
				return;

			// The status is cleared and saved before the job is cancelled. The list is then
			// rebuilt from scratch, which creates new items and new tooltip temp files. A tooltip
			// download still running for an old item deletes its own file when it completes.
			info.Status.UpdateStatus = UpdateStatusType.None;
			info.Status.DownloadProgress = 0.0;
			UpdateManager.WriteUpdateStatus();

			UpdateManager.CancelDownloadJob(contextMenuJob);
			ReleaseToolTipResources();
			infoListBox.Items.Clear();
			FillInfoListBox();
			if (infoListBox.Items.Count > 0)
			{
				infoListBox.SelectedIndex = 0;
			}
		}

		private void OnUpdateTimerTick(Object sender, EventArgs e)
		{
			// Jobs are polled once per tick, every 1000 ms. Only items with an available update
			// status and an existing job are looked at.
			for (Int32 i = 0; i < infoListBox.Items.Count; ++i)
			{
				CommonInfoListBoxItem item = infoListBox.Items[i] as CommonInfoListBoxItem;
				if (item == null)
					continue;
				
				UpdateInfo info = item.CommonInfo as UpdateInfo;		
				if ((info == null) || (!info.Status.UpdateStatusAvailable))
					continue;

				BitsJob job = UpdateManager.GetDownloadJob(info.UniqueStatusID);
				if (job == null)
					continue;

				if ((job.State == JobState.Queued) ||
					(job.State == JobState.Resuming) ||
					(job.State == JobState.Transferring))
				{
					Double oldProgress = info.Status.DownloadProgress;
					Double bytesTotal = (Double)job.Progress.BytesTotal;
					Double bytesTransferred = (Double)job.Progress.BytesTransferred;
					// Progress is a fraction between 0 and 1. For example, 250 of 1000 bytes gives
					// 0.25. While the total is not usable yet, the last progress is kept.
					if ((bytesTotal > 0) && (bytesTransferred <= bytesTotal))
					{
						info.Status.DownloadProgress = bytesTransferred / bytesTotal;
					}

					// Only that item's rectangle is repainted, and only when the progress actually
					// changed.
					if (!Util.NearEqual(oldProgress, info.Status.DownloadProgress))
					{
						Rectangle rect = infoListBox.GetItemRectangle(i);
						infoListBox.Invalidate(rect);
					}
				}
			}

			// The dialog closes by itself once nothing is left to show, for example after the last
			// item was removed from the context menu.
			if (infoListBox.Items.Count == 0)
			{
				Close();
			}
			else if (AllInstallableUpdateInfosInstallableJobsFinished())
			{
				// Switching scenarios changes the title, hint and checkboxes but keeps the current
				// items. The timer is stopped, so the switch happens only once.
				updateTimer.Stop();
				dialogScenario = DialogScenario.NewDownloadsInstallable;
				InitDialogController();
			}
		}
		#endregion

		#region Windows Forms Generated Code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			var resources = new System.ComponentModel.ComponentResourceManager(typeof(CommonInfoDialog));
			this.infoListBox = new CommonInfoListBox();
			this.lblDesc = new System.Windows.Forms.Label();
			this.lblHint = new System.Windows.Forms.Label();
			this.ttManager = new Infragistics.Win.UltraWinToolTip.UltraToolTipManager(this.components);
			this.lnkMoreInfo = new Torvolio.CyGUI.Controls.CyLinkLabel();
			this.contextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.toolMenuSuspend = new System.Windows.Forms.ToolStripMenuItem();
			this.toolMenuResume = new System.Windows.Forms.ToolStripMenuItem();
			this.toolMenuRemove = new System.Windows.Forms.ToolStripMenuItem();
			this.contextMenu.SuspendLayout();
			this.updateTimer = new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// infoListBox
			// 
			this.infoListBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.infoListBox.FormattingEnabled = true;
			resources.ApplyResources(this.infoListBox, "infoListBox");
			this.infoListBox.Name = "infoListBox";
			this.infoListBox.ShowCheckBoxes = true;
			this.infoListBox.MouseHover += new System.EventHandler(this.OnMouseHoverInfoListBox);
			this.infoListBox.SelectedIndexChanged += new System.EventHandler(this.OnSelectedIndexChanged);
			this.infoListBox.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDownInfoListBox);
			this.infoListBox.MouseLeave += new System.EventHandler(this.OnMouseLeaveInfoListBox);
			// 
			// lblDesc
			// 
			resources.ApplyResources(this.lblDesc, "lblDesc");
			this.lblDesc.Name = "lblDesc";
			// 
			// lblHint
			// 
			resources.ApplyResources(this.lblHint, "lblHint");
			this.lblHint.Name = "lblHint";
			// 
			// ttManager
			// 
			this.ttManager.ContainingControl = this;
			this.ttManager.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.WindowsVista;
			// 
			// lnkMoreInfo
			// 
			resources.ApplyResources(this.lnkMoreInfo, "lnkMoreInfo");
			this.lnkMoreInfo.Name = "lnkMoreInfo";
			this.lnkMoreInfo.TabStop = true;
			// 
			// contextMenu
			// 
			this.contextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.toolMenuSuspend,
			this.toolMenuResume,
			this.toolMenuRemove});
			this.contextMenu.Name = "contextMenu";
			resources.ApplyResources(this.contextMenu, "contextMenu");
			// 
			// toolMenuSuspend
			// 
			resources.ApplyResources(this.toolMenuSuspend, "toolMenuSuspend");
			this.toolMenuSuspend.Name = "toolMenuSuspend";
			this.toolMenuSuspend.Click += new System.EventHandler(this.On_MenuSuspendClick);
			// 
			// toolMenuResume
			// 
			resources.ApplyResources(this.toolMenuResume, "toolMenuResume");
			this.toolMenuResume.Name = "toolMenuResume";
			this.toolMenuResume.Click += new System.EventHandler(this.On_MenuResumeClick);
			// 
			// toolMenuRemove
			// 
			resources.ApplyResources(this.toolMenuRemove, "toolMenuRemove");
			this.toolMenuRemove.Name = "toolMenuRemove";
			this.toolMenuRemove.Click += new System.EventHandler(this.On_MenuRemoveClick);
			// 
			// updateTimer
			// 
			this.updateTimer.Interval = 1000;
			this.updateTimer.Tick += new System.EventHandler(this.OnUpdateTimerTick);
			// 
			// CommonInfoDialog
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.lnkMoreInfo);
			this.Controls.Add(this.lblHint);
			this.Controls.Add(this.lblDesc);
			this.Controls.Add(this.infoListBox);
			this.Name = "CommonInfoDialog";
			this.ShowInTaskbar = true;
			this.Controls.SetChildIndex(this.infoListBox, 0);
			this.Controls.SetChildIndex(this.lblDesc, 0);
			this.Controls.SetChildIndex(this.lblHint, 0);
			this.Controls.SetChildIndex(this.lnkMoreInfo, 0);
			this.contextMenu.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
